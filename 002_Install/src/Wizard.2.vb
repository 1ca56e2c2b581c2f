Imports Install.Support
Imports System.Management
Imports System.Threading
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Security.Principal
Imports LanraLor.Install.SyncTime
Imports LanraLor.Install

Partial Public Class Wizard
  Inherits System.Windows.Forms.Form

  'initialize vars
  Dim _pageIndex As Integer = 0
  ''' <summary>
  ''' Installed versions are kept as Double and start at 0.0, so a comparison against any positive
  ''' version reads as not installed.
  ''' </summary>
  Dim InstalledKeypadDriver As Double = 0.0
  Dim InstalledTriggerDriver As Double = 0.0
  ''' <summary>
  ''' Both service flags start True, so the indexer and KNX services are chosen unless something
  ''' clears them.
  ''' </summary>
  Public InstallIndexerSvc As Boolean = True
  Public InstallKNXSvc As Boolean = True

  Public IISInstalled As Boolean = False
  Public IISComponentsInstalled As Boolean = False
  Public InstalledWinService As Boolean = False
  Public InstallErrors As Boolean = False
  Public InstallWarnings As Boolean = False
  Public UninstallOnly As Boolean = False
  Public InstallWin10Patch As Boolean = False
  Public AbortSetup As Boolean = False

  Public IsLanraLorIndexerPrevInstalled As Boolean = False
  Public IsLanraLorServicePrevInstalled As Boolean = False
  Public IsCasaKnxSvcPrevInstalled As Boolean = False
  Public IsLanraLorUpgradeSvcInstalled As Boolean = False
  Public IsDevToolPrevInstalled As Boolean = False

  Public IsLanraLorWebAppPrevInstalled As Boolean = False

  Public IsLanraLorWebSetupAppPrevInstalled As Boolean = False

  Public Property IsCTPlus As Boolean = False
  Public Property DisableAudioRepair As Boolean = False

  Public IsSqueezeBoxUninstallRequired As Boolean = False
  Public RebootLanraLorMusicServer As Boolean = False

  ''' <summary>
  ''' Starts at 1 rather than 0, unlike the Boolean flags, which all start False.
  ''' </summary>
  Public WebAppInstalledVersion As Integer = 1

  Public IsLanraLorXWebAppInstalled As Boolean = False
  Public LanraLorXAppInstalledVersion As Integer = 1
  Public IsDevToolInstallationRequired As Boolean = False
  ''' <summary>
  ''' Identifiers are kept as braced GUID strings, so any comparison must use the same text form.
  ''' </summary>
  Public DevToolGUID As String = "{D87D2455-A452-4391-AEEE-068AD00D290C}"
  Public LanraLorUpgradeSvcGUID As String = "{BB72A9CC-B765-4050-8942-3DB6FD94D48E}"
  Public LanraLorServiceGUID As String = "{40CE65E6-52C6-4D62-B773-49277FD5F3DC}"

  Public LanraLorWebAppGUID As String = "{4486C005-566E-4DB5-964F-98A3DD09E542}"
  Public LanraLorWebApp64GUID As String = "{F2444B9C-03C4-422F-81A0-282C1978E338}"
  Public LanraLorWebSetupAppGUID As String     = "{F0EEEFCB-E8AD-4482-A52C-0831B5655CEC}"
  Public LanraLorWebSetupApp64GUID As String   = "{C97A1CA8-E449-4B59-898F-E1B4B727CA2F}"

  Public CasaKnxSvcGUID As String = "{D8E4FFDC-58DB-4D60-9173-1DA4C0C85F8E}"
  Public LanraLorIndexerSvcGUID As String = "{1D75EC85-73B8-4A1D-92C8-6AFF887105F6}"
  Public LanraLorWebApp2GUID As String = "{5C515C46-C9D5-42D1-A8BF-20E381FC9DD1}" 'not sure what this is
  Public LanraLorXWebAppGUID As String = "{6ACA07EF-0190-499B-9A97-AB1494EEAAFD}" 'LanraLorXAppInstaller

  ' new in SetupWiz2
  Public Property DisableBonjour As Boolean = True
  ''' <summary>
  ''' Starts at Native while DisableBonjour starts True, so by default no Bonjour version is in use.
  ''' </summary>
  Public ZeroConfigVersion As ZeroConfigVersionEnum = ZeroConfigVersionEnum.Native

  ''' <summary>
  ''' Both helpers are created when the form is built and live as long as it does.
  ''' </summary>
  Public imp As Impersonate = New Impersonate
  Public acct As LanraLorAccountManager = New LanraLorAccountManager

  Public RegisteredWCFwithIIS As Boolean = False 'IIS does not have proper reg keys for wcf running iis ctweb functions

  ' your really not going to like this (not thread safe...)
  Public oemTable As New Hashtable

  Public LocalInstall As Boolean = False

  ''' <summary>
  ''' Private and False at start, so only this class can turn it on.
  ''' </summary>
  Private RunSetup As Boolean = False

  ''' <summary>
  ''' Must stay declared above NTPClient. Field initializers run in textual order, so moving it
  ''' below would hand the client Nothing.
  ''' </summary>
  Private ReadOnly NTPTimeServer As String = "pool.ntp.org"
  Private ReadOnly NTPClient As NTPClient = New NTPClient(NTPTimeServer)


  ''' <summary>
  ''' One entry per wizard page, in the order given by the trailing comments, with flags combined by
  ''' Or. Both Finish pages share the same value. This array and ButtonsEnabled must keep the same
  ''' length and order, or a page gets another page's buttons.
  ''' </summary>
  Private ReadOnly ButtonsDisplayed() As WizButtonEnum = {
      WizButtonEnum.CancelBtn Or WizButtonEnum.FinishBtn,                          'welcome
      WizButtonEnum.BackBtn Or WizButtonEnum.CancelBtn Or WizButtonEnum.FinishBtn, 'Located on the internet
      WizButtonEnum.BackBtn Or WizButtonEnum.CancelBtn Or WizButtonEnum.FinishBtn, 'Located on server
      WizButtonEnum.CancelBtn Or WizButtonEnum.FinishBtn,                          'uninstall
      WizButtonEnum.CancelBtn,                                                     'Install
      WizButtonEnum.None,                                                          'Setup
      WizButtonEnum.FinishBtn,                                                     'Finish
      WizButtonEnum.FinishBtn,                                                     'Finish
      WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn                             'OEMChoice
  }

  ''' <summary>
  ''' A button can be shown but disabled. For the Located on the internet entry, ButtonsDisplayed
  ''' has Back, Cancel and Finish but this array has only Back and Cancel, so Finish shows greyed
  ''' out. The Setup entry is None in both arrays, leaving no button usable.
  ''' </summary>
  Private ReadOnly ButtonsEnabled() As WizButtonEnum = {
      WizButtonEnum.CancelBtn Or WizButtonEnum.FinishBtn,                          'welcome
      WizButtonEnum.BackBtn Or WizButtonEnum.CancelBtn,                            'Located on the internet
      WizButtonEnum.BackBtn Or WizButtonEnum.CancelBtn Or WizButtonEnum.FinishBtn, 'Located on server
      WizButtonEnum.CancelBtn Or WizButtonEnum.FinishBtn,                          'uninstall
      WizButtonEnum.CancelBtn,                                                     'Install
      WizButtonEnum.None,                                                          'Setup
      WizButtonEnum.FinishBtn,                                                     'Finish
      WizButtonEnum.FinishBtn,                                                     'Finish
      WizButtonEnum.NextBtn Or WizButtonEnum.CancelBtn                             'OEMChoice
  }

  ''' <summary>
  ''' ReadOnly fixes only the list reference. Pages can still be added or removed.
  ''' </summary>
  Private ReadOnly WizPages As New List(Of WizPage)

  ''' <summary>
  ''' Field initializers have already run when InitializeComponent is called, so the arrays, helpers
  ''' and NTP client exist before the controls are built.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      ' The components are disposed only on an explicit Dispose call, not during finalization, and
      ' only if a container was created.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      ' Runs in Finally so the base form is disposed even if disposing the components throws.
      MyBase.Dispose(disposing)
    End Try
  End Sub

End Class
