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

  ''' <summary>
  ''' The wizard's buttons as flags, so one value can name several of them. Next, Previous and
  ''' Cancel are the same buttons under their older names.
  ''' </summary>
  <Flags()>
  Public Enum WizButtonEnum
    None = 0
    NextBtn = 1
    FinishBtn = 2
    BackBtn = 4
    CancelBtn = 8
    [Next] = NextBtn
    Previous = BackBtn
    Cancel = CancelBtn
  End Enum

  Private Const WELCOME_PAGE As Integer = 0
  Private Const LICENSE_PAGE As Integer = 1
  Private Const ACCOUNT_PAGE As Integer = 2
  Private Const TIMEZONE_PAGE As Integer = 3
  Private Const IIS_PAGE As Integer = 4
  Private Const INSTALL_PAGE As Integer = 5
  Private Const COMPLETE_PAGE As Integer = 6
  Private Const MISSING_COMPONENTS_PAGE As Integer = 7
  Private Const DOTNET_PAGE As Integer = 8

  Private Const LanraLorRegistryKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor"

  'the PC clock may differ this much from the NTP server's time
  Private Const MaxClockDifferenceMinutes As Integer = 5

  Private ReadOnly PageTitles() As String = {"Welcome", "License Agreement", "Logon Account", "Time Zone",
      "Internet Information Services", "Installing LanraLor", "Installation Complete", "Missing Components", "Microsoft .NET Framework"}

  'original texts of the controls, the defaults of the language tables
  Private ReadOnly _defaultTexts As New Dictionary(Of Control, String)

  Public Property Title As String
    Get
      Return TitleLbl.Text
    End Get
    Set(ByVal value As String)
      TitleLbl.Text = value
    End Set
  End Property

  Public Property SubTitle As String
    Get
      Return SubtitleLbl.Text
    End Get
    Set(ByVal value As String)
      SubtitleLbl.Text = value
    End Set
  End Property

  ''' <summary>
  ''' The folder the LanraLor services are installed in.
  ''' </summary>
  Public ReadOnly Property InstallPath As String
    Get
      Return My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\DordaLix\LanraLor"
    End Get
  End Property

  Private Sub Wizard_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    OpenLog()
    Trace.WriteLine("LanraLor Install" & InstallVersion & " started " & DateTime.Now.ToString())

    'command line: /uninstall (the uninstall entry's option), /local:<folder>, /oem:<vendor>
    For Each arg As String In Environment.GetCommandLineArgs().Skip(1)
      If arg.Equals("/uninstall", StringComparison.OrdinalIgnoreCase) Then
        UninstallOnly = True
      ElseIf arg.StartsWith("/local:", StringComparison.OrdinalIgnoreCase) Then
        LocalInstall = True
        LocalInstallPath = arg.Substring(7).TrimEnd("\"c, "/"c)
      ElseIf arg.StartsWith("/oem:", StringComparison.OrdinalIgnoreCase) Then
        oemVendor = arg.Substring(5)
      End If
    Next
    Trace.WriteLine(String.Format("Uninstall only: {0}, local install: {1} {2}, OEM vendor: {3}", UninstallOnly, LocalInstall, LocalInstallPath, oemVendor))

    AS3CS = New LanraLor.CloudStorage.CloudStorage
    AddHandler AS3CS.DownloadProgress, AddressOf AS3CS_DownloadProgress
    AddHandler AS3CS.DownloadError, AddressOf AS3CS_DownloadError

    ReadInstalledComponents()
    InstallWin10Patch = IsWin10PatchRequired()

    For index As Integer = 0 To NumWizPages - 1
      WizPages.Add(New WizPage(PagesTC.TabPages(index), index))
    Next

    DomainNameTB.Text = Environment.MachineName
    UserNameTB.Text = Environment.UserName
    LogonStatusLbl.Text = ""

    TranslationSvcMgr = New Languages.TranslationSvc
    For Each code As String In TranslationSvcMgr.LanguageCodes
      LanguageCB.Items.Add(TranslationSvcMgr.GetLanguageName(code))
    Next
    LanguageCB.DropDownStyle = ComboBoxStyle.DropDownList
    LanguageCB.SelectedIndex = TranslationSvcMgr.LanguageCodes.IndexOf(Languages.TranslationSvc.CurrentLanguage)

    WelcomeInstallLbl.Visible = Not UninstallOnly
    WelcomeUninstallLbl.Visible = UninstallOnly

    Dim release As Object = Support.HelperFunctions.GetSoftwareRegistryKeyValue(DotNetV4VersionRegKey, DotNetReleaseRegName)
    If release Is Nothing OrElse CInt(release) < MinimumDotNetRelease Then
      Trace.WriteLine(".NET Framework 4 release " & If(release, "none") & " is below " & MinimumDotNetRelease)
      SetPage(DOTNET_PAGE)
    Else
      SetPage(WELCOME_PAGE)
    End If
  End Sub

  Private Sub OpenLog()
    Dim logFolder As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log"
    IO.Directory.CreateDirectory(logFolder)
    logFilePath = logFolder & "\Install.log"
    logFile = New IO.StreamWriter(logFilePath, True) With {.AutoFlush = True}
    Trace.Listeners.Add(New TextWriterTraceListener(logFile, "InstallLog"))
    Trace.AutoFlush = True
  End Sub

  Private Sub Wizard_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
    Trace.Listeners.Remove("InstallLog")
    logFile.Close()
  End Sub

  ''' <summary>
  ''' Finds which LanraLor products are installed (their uninstall keys) and reads the versions and
  ''' flags that SaveInstallSettings wrote.
  ''' </summary>
  Private Sub ReadInstalledComponents()
    LanraLorServicePrevInstalledVersion = FindInstalledProduct(LanraLorServiceGUID)
    IsLanraLorServicePrevInstalled = LanraLorServicePrevInstalledVersion IsNot Nothing
    LanraLorWebAppPrevInstalledVersion = FindInstalledProduct(LanraLorWebAppGUID, LanraLorWebApp64GUID)
    IsLanraLorWebAppPrevInstalled = LanraLorWebAppPrevInstalledVersion IsNot Nothing
    LanraLorWebSetupAppPrevInstalledVersion = FindInstalledProduct(LanraLorWebSetupAppGUID, LanraLorWebSetupApp64GUID)
    IsLanraLorWebSetupAppPrevInstalled = LanraLorWebSetupAppPrevInstalledVersion IsNot Nothing
    IsLanraLorIndexerPrevInstalled = FindInstalledProduct(LanraLorIndexerSvcGUID) IsNot Nothing
    IsCasaKnxSvcPrevInstalled = FindInstalledProduct(CasaKnxSvcGUID) IsNot Nothing
    IsLanraLorUpgradeSvcInstalled = FindInstalledProduct(LanraLorUpgradeSvcGUID) IsNot Nothing
    IsDevToolPrevInstalled = FindInstalledProduct(DevToolGUID) IsNot Nothing
    IsDevToolInstallationRequired = IsDevToolPrevInstalled

    DevToolInstalledVersion = ReadLanraLorValue(DevToolRegistryKeyName, Nothing)
    WebAppInstalledVersion = CInt(ReadLanraLorValue(WebAppRegistryKeyName, WebAppInstalledVersion))
    IsLanraLorXWebAppInstalled = ReadLanraLorValue(LanraLorXAppRegistryKeyName, Nothing) IsNot Nothing OrElse FindInstalledProduct(LanraLorXWebAppGUID) IsNot Nothing
    IsSqueezeBoxUninstallRequired = ReadLanraLorValue(SqueezeBoxRegistryKeyName, Nothing) IsNot Nothing
    InstalledKeypadDriver = CDbl(ReadLanraLorValue(KeypadDriverValueName, InstalledKeypadDriver))
    InstalledTriggerDriver = CDbl(ReadLanraLorValue(TriggerDriverValueName, InstalledTriggerDriver))
    IsCTPlus = CBool(ReadLanraLorValue(IsCTPlusRegistryName, IsCTPlus))
    DisableAudioRepair = CBool(ReadLanraLorValue(DisableAudioRepairRegistryName, DisableAudioRepair))
    DisableBonjour = CBool(ReadLanraLorValue(DisableBonjourRegistryName, DisableBonjour))
    RegisteredWCFwithIIS = CBool(ReadLanraLorValue("RegisteredWCFwithIIS", RegisteredWCFwithIIS))
    BonjourVersion = Support.HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Apple Inc.\Bonjour", "Version")

    IISMajorVersion = CInt(If(Support.HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\InetStp", "MajorVersion"), 0))
    IISMinorVersion = CInt(If(Support.HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\InetStp", "MinorVersion"), 0))
    IISInstalled = IISMajorVersion > 0
    Dim aspNetComponent As String = If(Support.HelperFunctions.IsWindows8OrGreater(), "ASPNET45", "ASPNET")
    IISComponentsInstalled = IISInstalled AndAlso CInt(If(Support.HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\InetStp\Components", aspNetComponent), 0)) = 1

    Trace.WriteLine(String.Format("Installed: service {0}, web app {1}, web setup {2}, indexer {3}, KNX {4}, upgrade {5}, dev tool {6}, IIS {7}.{8} (components {9})",
        IsLanraLorServicePrevInstalled, IsLanraLorWebAppPrevInstalled, IsLanraLorWebSetupAppPrevInstalled, IsLanraLorIndexerPrevInstalled,
        IsCasaKnxSvcPrevInstalled, IsLanraLorUpgradeSvcInstalled, IsDevToolPrevInstalled, IISMajorVersion, IISMinorVersion, IISComponentsInstalled))
  End Sub

  ''' <summary>
  ''' The first of the product codes whose uninstall key exists, or Nothing.
  ''' </summary>
  Private Function FindInstalledProduct(ByVal ParamArray productCodes() As String) As String
    For Each productCode As String In productCodes
      For Each uninstallKey As String In {"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\", "HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall\"}
        If Support.HelperFunctions.GetSoftwareRegistryKeyValue(uninstallKey & productCode, "DisplayName") IsNot Nothing Then Return productCode
      Next
    Next
    Return Nothing
  End Function

  Private Function ReadLanraLorValue(ByVal valueName As String, ByVal defaultValue As Object) As Object
    Return If(Support.HelperFunctions.GetSoftwareRegistryKeyValue(LanraLorRegistryKey, valueName), defaultValue)
  End Function

  ''' <summary>
  ''' Shows page index with its buttons and raises OnPageUnload for the page left and OnPageLoad for
  ''' the page shown.
  ''' </summary>
  Public Sub SetPage(ByVal index As Integer)
    RaiseEvent OnPageUnload(_pageIndex)
    _pageIndex = index
    PagesTC.SelectedTab = WizPages(index).Page
    Title = Languages.TranslationSvc.GetString("PageTitle" & index, PageTitles(index))
    SubTitle = "LanraLor Install" & InstallVersion

    Dim buttons As New Dictionary(Of Button, WizButtonEnum) From {
        {NextCMD, WizButtonEnum.NextBtn}, {PreviousCMD, WizButtonEnum.BackBtn}, {CancelCMD, WizButtonEnum.CancelBtn}, {FinishCMD, WizButtonEnum.FinishBtn}}
    For Each button As KeyValuePair(Of Button, WizButtonEnum) In buttons
      button.Key.Visible = (ButtonsDisplayed(index) And button.Value) <> 0
      button.Key.Enabled = (ButtonsEnabled(index) And button.Value) <> 0
    Next
    If index = LICENSE_PAGE Then NextCMD.Enabled = AgreementCB.Checked
    RaiseEvent OnPageLoad(index)
    Application.DoEvents()
  End Sub

  Private Sub NextCMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles NextCMD.Click
    RaiseEvent OnButtonClick(WizButtonEnum.NextBtn, _pageIndex)
    Select Case _pageIndex
      Case WELCOME_PAGE
        If UninstallOnly Then
          RunInstall()
        Else
          SetPage(LICENSE_PAGE)
        End If
      Case LICENSE_PAGE
        SetPage(ACCOUNT_PAGE)
      Case ACCOUNT_PAGE
        If IsPCClockCorrect() Then
          CheckIIS()
        Else
          TimeZoneLbl.Text = TimeZoneInfo.Local.DisplayName
          TimeLbl.Text = DateTime.Now.ToString("F")
          SetPage(TIMEZONE_PAGE)
        End If
      Case TIMEZONE_PAGE
        CheckIIS()
    End Select
  End Sub

  Private Sub PreviousCMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PreviousCMD.Click
    RaiseEvent OnButtonClick(WizButtonEnum.BackBtn, _pageIndex)
    SetPage(_pageIndex - 1)
  End Sub

  Private Sub CancelCMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelCMD.Click
    RaiseEvent OnButtonClick(WizButtonEnum.CancelBtn, _pageIndex)
    If MessageBox.Show(Languages.TranslationSvc.GetString("WIZ_CancelQuestion", "Are you sure you want to cancel the installation?"),
                       Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
      Trace.WriteLine("Installation cancelled")
      RaiseEvent OnCancel(_pageIndex)
      Close()
    End If
  End Sub

  Private Sub FinishCMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FinishCMD.Click
    RaiseEvent OnButtonClick(WizButtonEnum.FinishBtn, _pageIndex)
    RaiseEvent OnFinish(_pageIndex)
    If _pageIndex = DOTNET_PAGE Then InstallDotNet48()
    Close()
  End Sub

  Private Sub AgreementCB_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AgreementCB.CheckedChanged
    If _pageIndex = LICENSE_PAGE Then NextCMD.Enabled = AgreementCB.Checked
  End Sub

  Private Sub LanguageCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LanguageCB.SelectedIndexChanged
    If TranslationSvcMgr Is Nothing OrElse LanguageCB.SelectedIndex < 0 Then Return
    TranslationSvcMgr.SetLanguage(TranslationSvcMgr.LanguageCodes(LanguageCB.SelectedIndex))
    Trace.WriteLine("Language: " & Languages.TranslationSvc.CurrentLanguage)
    ApplyLanguage(Me)
    If WizPages.Count > 0 Then Title = Languages.TranslationSvc.GetString("PageTitle" & _pageIndex, PageTitles(_pageIndex))
  End Sub

  ''' <summary>
  ''' Re-labels the control and its children from the current language table, keyed by control name.
  ''' </summary>
  Private Sub ApplyLanguage(ByVal parent As Control)
    For Each child As Control In parent.Controls
      'the title and subtitle follow the page shown
      If (TypeOf child Is Label OrElse TypeOf child Is ButtonBase) AndAlso child IsNot TitleLbl AndAlso child IsNot SubtitleLbl Then
        If Not _defaultTexts.ContainsKey(child) Then _defaultTexts(child) = child.Text
        child.Text = Languages.TranslationSvc.GetString(child.Name, _defaultTexts(child))
      End If
      ApplyLanguage(child)
    Next
  End Sub

  Private Sub VerifyAccountCmd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles VerifyAccountCmd.Click
    If UserNameTB.Text.Trim() = "" Then
      LogonStatusLbl.Text = Languages.TranslationSvc.GetString("ACC_EnterUserName", "Please enter a user name")
    ElseIf acct.VerifyAccount(imp, DomainNameTB.Text, UserNameTB.Text, PasswordTB.Text) Then
      LogonStatusLbl.Text = Languages.TranslationSvc.GetString("ACC_AccountValid", "Account is valid")
    Else
      LogonStatusLbl.Text = Languages.TranslationSvc.GetString("ACC_AccountInvalid", "Invalid user name or password")
    End If
    Trace.WriteLine("Verify logon " & DomainNameTB.Text & "\" & UserNameTB.Text & ": " & LogonStatusLbl.Text)
  End Sub

  Private Sub ViewLogCmd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ViewLogCmd.Click
    RunCmdUsingShellExecute("notepad.exe", """" & logFilePath & """", False)
  End Sub

  ''' <summary>
  ''' True when the PC clock is within MaxClockDifferenceMinutes of the NTP server's time, or when
  ''' the server can't be reached.
  ''' </summary>
  Private Function IsPCClockCorrect() As Boolean
    Try
      Dim difference As TimeSpan = DateTime.UtcNow - NTPClient.GetNetworkTime()
      Trace.WriteLine("PC clock differs from the NTP server's time by " & difference.ToString())
      Return Math.Abs(difference.TotalMinutes) <= MaxClockDifferenceMinutes
    Catch ex As Exception
      Trace.WriteLine("Unable to get the time from the NTP server: " & ex.Message)
      Return True
    End Try
  End Function

  ''' <summary>
  ''' Installs IIS on its page when it or its components are missing, then goes on to the install.
  ''' </summary>
  Private Sub CheckIIS()
    If Not IISInstalled OrElse Not IISComponentsInstalled Then
      SetPage(IIS_PAGE)
      Dim missing As List(Of String) = InstallIIS()
      If missing.Count > 0 Then
        MissingComponentsRTB.Text = String.Join(vbCrLf, missing)
        SetPage(MISSING_COMPONENTS_PAGE)
        Return
      End If
    End If
    RunInstall()
  End Sub

  ''' <summary>
  ''' Enables this Windows version's IIS features one by one through DISM and sets the app pool;
  ''' returns the features that could not be enabled.
  ''' </summary>
  Private Function InstallIIS() As List(Of String)
    Dim features As String
    If Support.HelperFunctions.IsWindows8OrGreater() Then
      features = IIS7_5Args & ";" & DOTNET_45Args
    ElseIf Support.HelperFunctions.IsWindows7OrGreater() Then
      features = IIS7_5Args & ";" & DOTNET_40Args
    Else
      features = IIS7Args
    End If

    Dim missing As New List(Of String)
    Dim featureList() As String = features.Split(";"c)
    IISInstallPB.Maximum = featureList.Length + 1
    IISInstallPB.Value = 0
    IISInstallPB.Visible = True
    For Each feature As String In featureList
      IISInstallStatusLbl.Text = String.Format(Languages.TranslationSvc.GetString("IIS_EnablingFeature", "Enabling {0} ..."), feature)
      Application.DoEvents()
      If Not InstallFeature(New List(Of String) From {feature}) Then missing.Add(feature)
      IISInstallPB.Value += 1
    Next

    If RunCmd(Environment.SystemDirectory & "\inetsrv\appcmd.exe", SetAppPool, 120) Then
      Trace.WriteLine("Successfully set the DefaultAppPool to enable 32-bit applications")
    Else
      Trace.WriteLine("Failed to set the DefaultAppPool")
    End If
    IISInstallPB.Value = IISInstallPB.Maximum
    IISInstalled = True
    IISComponentsInstalled = missing.Count = 0
    Trace.WriteLine("IIS features not enabled: " & missing.Count)
    Return missing
  End Function

  ''' <summary>
  ''' Runs InstallApplications on the install page, then shows how it ended on the Complete page.
  ''' </summary>
  Private Sub RunInstall()
    SetPage(INSTALL_PAGE)
    InstallProgressPB.Maximum = TOTAL_NUMSTEPS * 100
    InstallProgressPB.Value = 0
    InstallApplications()
    If InstallErrors Then
      CompleteStatusLbl.Text = Languages.TranslationSvc.GetString("INS_InstallFailed", "Installation Failed")
    ElseIf InstallWarnings Then
      CompleteStatusLbl.Text = Languages.TranslationSvc.GetString("INS_InstallWarnings", "Installation Completed with Warnings")
    End If
    Trace.WriteLine("Installation ended: " & CompleteStatusLbl.Text)
    SetPage(COMPLETE_PAGE)
  End Sub

  Public Sub ProgressBarStart(ByVal processStep As ProcessStepEnum)
    ProgressBarUpdate(processStep, 0)
  End Sub

  ''' <summary>
  ''' Moves the install progress bar to percent of the given step; each step is 100 units of
  ''' TOTAL_NUMSTEPS * 100.
  ''' </summary>
  Public Sub ProgressBarUpdate(ByVal processStep As ProcessStepEnum, ByVal percent As Integer)
    InstallProgressPB.Value = Math.Min(InstallProgressPB.Maximum, CInt(processStep) * 100 + Math.Min(percent, 100))
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' The .NET page's Finish: downloads the .NET Framework 4.8 installer and runs it.
  ''' </summary>
  Private Sub InstallDotNet48()
    Dim installFolder As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
    IO.Directory.CreateDirectory(installFolder)
    Dim dotNetExe As String = DownloadSharedFile(installFolder, DotNet48FileName & ".exe", DotNet48FileName & ".md5")
    If dotNetExe IsNot Nothing AndAlso RunCmdUsingShellExecute(dotNetExe, "/q /norestart", True) Then
      Trace.WriteLine("Successfully installed .NET Framework 4.8")
    Else
      Trace.WriteLine("Failed to install .NET Framework 4.8")
    End If
  End Sub

  Private Sub AS3CS_DownloadProgress(ByVal ProgressText As String, ByVal BytesRead As Long, ByVal TotalBytes As Long)
    DownloadFileNameLbl.Text = ProgressText
    DownloadProgressLbl.Text = String.Format("{0:N0} / {1:N0} bytes", BytesRead, TotalBytes)
    Application.DoEvents()
  End Sub

  Private Sub AS3CS_DownloadError(ByVal ErrorInfo As String)
    Trace.WriteLine("Download error: " & ErrorInfo)
  End Sub

  Public Function DownloadStringFromCloud(ByVal bucket As String, ByVal key As String) As String
    If LocalInstall Then Return Nothing
    Return AS3CS.DownloadString(bucket, key)
  End Function

  ''' <summary>
  ''' Downloads key to filePath, showing the file name and progress on the install page meanwhile.
  ''' </summary>
  Public Function DownloadFileFromCloud(ByVal bucket As String, ByVal key As String, ByVal filePath As String) As Boolean
    If LocalInstall Then Return False
    Dim labels() As Label = {DownloadFileNameTitleLbl, DownloadFileNameLbl, DownloadProgressTitleLbl, DownloadProgressLbl}
    For Each lbl As Label In labels
      lbl.Visible = True
    Next
    Try
      Return AS3CS.DownloadFile(bucket, key, filePath, IO.Path.GetFileName(key))
    Finally
      For Each lbl As Label In labels
        lbl.Visible = False
      Next
    End Try
  End Function

  ''' <summary>
  ''' Writes the versions and flags that the next run reads back in ReadInstalledComponents.
  ''' </summary>
  Public Sub SaveInstallSettings()
    Try
      If UninstallOnly Then
        For Each valueName As String In {WebAppRegistryKeyName, LanraLorXAppRegistryKeyName, DevToolRegistryKeyName}
          Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, valueName, Nothing)
        Next
      Else
        If InstalledWinService Then
          Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, WebAppRegistryKeyName, WebAppVersion)
          Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, LanraLorXAppRegistryKeyName, LanraLorXAppVersion)
        End If
        If DevToolInstalledVersion IsNot Nothing Then Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, DevToolRegistryKeyName, DevToolInstalledVersion)
        Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, KeypadDriverValueName, InstalledKeypadDriver.ToString(Globalization.CultureInfo.InvariantCulture))
        Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, TriggerDriverValueName, InstalledTriggerDriver.ToString(Globalization.CultureInfo.InvariantCulture))
      End If
      Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, IsCTPlusRegistryName, IsCTPlus.ToString())
      Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, DisableAudioRepairRegistryName, DisableAudioRepair.ToString())
      Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, DisableBonjourRegistryName, DisableBonjour.ToString())
      Support.HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, "RegisteredWCFwithIIS", RegisteredWCFwithIIS.ToString())
      Trace.WriteLine("Saved install settings")
    Catch ex As Exception
      Trace.WriteLine("Failed to save install settings: " & ex.ToString())
    End Try
  End Sub

End Class
