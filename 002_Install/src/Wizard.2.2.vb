Imports System.Xml
Imports System.Management
Imports LanraLor.Install.SyncTime

Partial Public Class Wizard
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form release its handle even if disposing the
        ' component container throws.
        Try
            If disposing Then
                ' The container is created only when the designer adds components, so it may
                ' be Nothing here.
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

#End Region

#Region " Variables and Constants "

    ' Toolbar / Page Navigation

    ' Installed LanraLor Keypad and Trigger drivers that are NOT getting upgraded.
    Private InstalledKeypadDriver As Double = 0
    Private InstalledTriggerDriver As Double = 0

    ' uninstall checked components before installing new components
    ' check what is installed
    ' setup only uninstalls previous LanraLor installation.

#End Region

#Region "Installed LanraLor Components"

    ' Check What is Installed

    Public IsSqueezeBoxInstallationRequired As Boolean = False

    ' really should be a TuningProperty readable from XML
    Public Property IsCTPlus As Boolean = False

    Public Property DisableAudioRepair As Boolean = False
    Public Property DisableBonjour As Boolean = True

    ' v1.0 -- 199663 SqueezeBox

    Public imp As New Impersonate
    Public acct As New Support.LanraLorAccountManager

#End Region

#Region " Wizard Pages and Buttons Code. "

    ''' <summary>
    ''' There are nine entries, one per wizard page, each combining button flags with Or. Adding
    ''' or removing a page means editing this array and ButtonsEnabled together so that
    ''' positions keep matching.
    ''' </summary>
    Private ReadOnly ButtonsDisplayed() As WizButtonEnum = { _
    WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.BackBtn Or WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.BackBtn Or WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.CancelBtn, _
    WizButtonEnum.None, _
    WizButtonEnum.FinishBtn, _
    WizButtonEnum.FinishBtn, _
    WizButtonEnum.FinishBtn Or WizButtonEnum.CancelBtn _
    }

    ''' <summary>
    ''' Entries match ButtonsDisplayed by position. The second entry leaves out NextBtn although
    ''' that page shows it, so Next is visible there but disabled. The sixth entry, None, leaves
    ''' that page with no usable button.
    ''' </summary>
    Private ReadOnly ButtonsEnabled() As WizButtonEnum = { _
    WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.BackBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.BackBtn Or WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn, _
    WizButtonEnum.CancelBtn, _
    WizButtonEnum.None, _
    WizButtonEnum.FinishBtn, _
    WizButtonEnum.FinishBtn, _
    WizButtonEnum.FinishBtn Or WizButtonEnum.CancelBtn _
    }

    ' Define Wizard Pages List to control movement

#End Region

#Region " Old Keypad Driver zeroconf support"
#End Region

End Class
