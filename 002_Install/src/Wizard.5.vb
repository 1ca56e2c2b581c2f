Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Management
Imports System.Windows.Forms.Application
Imports System.Runtime.InteropServices
Imports LanraLor.Install.SyncTime
Imports LanraLor.Forms.Controls
Imports Microsoft.Win32
Imports Microsoft.Win32.TaskScheduler
Imports MessageBox = System.Windows.Forms.MessageBox
Imports LanraLor.CloudStorage
Imports Install.InstallHelper
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Wizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

#Region "routines"

    Private Const SqueezeBoxVersion = "8.3.1"

    Public SqueezeBoxInstalledVersion As String

#Region "ZeroConfig"

#Region "CTPLus"

    Public Property IsCTPlus() As Boolean

#End Region

#Region "Disable Audio Repair"

    Public Property DisableAudioRepair() As Boolean

#End Region

#Region "Disable Bonjour"

    Public Property DisableBonjour() As Boolean

#End Region

#End Region



#Region "NTP Server"

#End Region


    ''' <summary>
    ''' The raw value 13 depends on the enum's numeric members, so renumbering WizButtonEnum
    ''' silently changes which buttons this constant selects.
    ''' </summary>
    Const NextPrevCancelBtns As Wizard.WizButtonEnum = CType(13, Wizard.WizButtonEnum)

    ' S3


    ' Windows 10 Patch File Names

    ' Dot Net V4 Install Strings

    ' installer file name for .NET V4.8


    ' SplashTop

    ' TeamViewer


#End Region

End Class
