Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports System.Math
Imports System.Threading.ThreadState
Imports System.ComponentModel
Imports System.Security.Principal

Imports Microsoft.VisualBasic.Logging
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Win32
Imports Microsoft.Win32.SafeHandles

Imports System.ServiceProcess
Imports System.Runtime.InteropServices

Imports System.ComponentModel.Design

Imports Microsoft.Win32.TaskScheduler


'#############################################################################################################

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Wizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The wizard's controls are declared WithEvents, so handlers that use a Handles clause naming
    ''' a control bind to it automatically. Renaming a control means updating every Handles clause
    ''' that names it, or that handler silently stops firing.
    ''' </summary>
    Friend WithEvents WizTBL As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SubtitleLbl As System.Windows.Forms.Label
    Friend WithEvents TitleLbl As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FinishCMD As System.Windows.Forms.Button
    Friend WithEvents CancelCMD As System.Windows.Forms.Button
    Friend WithEvents NextCMD As System.Windows.Forms.Button
    Friend WithEvents PreviousCMD As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    ''' <summary>
    ''' PagesTC is declared with the LanraLor.Forms.Controls TabControl type rather than the
    ''' standard Windows Forms TabControl. Its page switching and tab display therefore follow that
    ''' library's implementation.
    ''' </summary>
    Friend WithEvents PagesTC As LanraLor.Forms.Controls.TabControl
    Friend WithEvents TabPage11 As System.Windows.Forms.TabPage
    Friend WithEvents WelcomePNL As System.Windows.Forms.Panel
    Friend WithEvents TabPage12 As System.Windows.Forms.TabPage
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents SwLicenseLbl As System.Windows.Forms.Label
    Friend WithEvents AgreementCB As System.Windows.Forms.CheckBox
    Friend WithEvents AgreementRTB As System.Windows.Forms.RichTextBox
    Friend WithEvents TabPage14 As System.Windows.Forms.TabPage
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents VerifyAccountCmd As System.Windows.Forms.Button
    Friend WithEvents PasswordTB As System.Windows.Forms.TextBox
    Friend WithEvents UserNameTB As System.Windows.Forms.TextBox
    Friend WithEvents DomainNameTB As System.Windows.Forms.TextBox
    Friend WithEvents UserNameLbl As System.Windows.Forms.Label
    Friend WithEvents TabPage16 As System.Windows.Forms.TabPage
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents TimeZoneLbl As System.Windows.Forms.Label
    Friend WithEvents TimeLbl As System.Windows.Forms.Label
    Friend WithEvents TimeZone2 As System.Windows.Forms.Label
    Friend WithEvents TimeZoneName As System.Windows.Forms.Label
    Friend WithEvents TimeZoneDateAndTime As System.Windows.Forms.Label
    Friend WithEvents TimeZone1 As System.Windows.Forms.Label
    Friend WithEvents TabPage17 As System.Windows.Forms.TabPage
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents IISInstallPB As System.Windows.Forms.ProgressBar
    Friend WithEvents IISInstallStatusLbl As System.Windows.Forms.Label
    Friend WithEvents IISInstallLbl As System.Windows.Forms.Label
    Friend WithEvents TabPage18 As System.Windows.Forms.TabPage
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents DownloadProgressLbl As System.Windows.Forms.Label
    Friend WithEvents DownloadFileNameLbl As System.Windows.Forms.Label
    Friend WithEvents DownloadProgressTitleLbl As System.Windows.Forms.Label
    Friend WithEvents DownloadFileNameTitleLbl As System.Windows.Forms.Label
    Friend WithEvents InstallProgressPB As System.Windows.Forms.ProgressBar
    Friend WithEvents InstallStepLbl As System.Windows.Forms.Label
    Friend WithEvents TabPage19 As System.Windows.Forms.TabPage
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents ViewLogFileLbl As System.Windows.Forms.Label
    Friend WithEvents ViewLogCmd As System.Windows.Forms.Button
    Friend WithEvents CompleteStatusLbl As System.Windows.Forms.Label
    Friend WithEvents TabPage20 As System.Windows.Forms.TabPage
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents MissingComponentsRTB As System.Windows.Forms.RichTextBox
    Friend WithEvents TabPage21 As System.Windows.Forms.TabPage
    Friend WithEvents InstallNet2 As System.Windows.Forms.Label
    Friend WithEvents InstallNet1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents WelcomeLbl As System.Windows.Forms.Label
    Friend WithEvents InstallIP6Msg As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents WelcomeUninstallLbl As System.Windows.Forms.Label
    Friend WithEvents WelcomeInstallLbl As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AccountIns2 As System.Windows.Forms.Label
    Friend WithEvents AccountIns1 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents PasswordLbl As System.Windows.Forms.Label
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents ComputerNameLbl As System.Windows.Forms.Label
    Friend WithEvents Panel19 As System.Windows.Forms.Panel
    Friend WithEvents LogonStatusLbl As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel20 As System.Windows.Forms.Panel
    Friend WithEvents LanguageCB As System.Windows.Forms.ComboBox
    Friend WithEvents SelectLanguageLbl As System.Windows.Forms.Label

    ''' <summary>
    ''' Private and declared without an initialiser, so it stays Nothing until something in the
    ''' class assigns it.
    ''' </summary>
    Private TranslationSvcMgr As Languages.TranslationSvc

    '################################################################################################
    'Global Install Parameters
    '################################################################################################
    ''' <summary>
    ''' All five events are Shared, so a handler attached with AddHandler belongs to the class
    ''' rather than to one Wizard instance. It stays attached across every instance until
    ''' RemoveHandler detaches it, and it keeps its target object reachable meanwhile.
    ''' </summary>
    Public Shared Event OnButtonClick As OnButtonClickEventHandler
    Public Shared Event OnPageUnload As OnPageUnloadEventHandler
    Public Shared Event OnPageLoad As OnPageLoadEventHandler
    Public Shared Event OnFinish As OnFinishEventHandler
    Public Shared Event OnCancel As OnCancelEventHandler

    Private _pages As List(Of WizPage)

    ''' <summary>
    ''' The leading space lets this text be appended directly after another string with no separator
    ''' added, for example "Setup" &amp; InstallVersion gives "Setup v5".
    ''' </summary>
    Private Const InstallVersion As String = " v5"

    'SqueezeBox Cleanup
    Private Const SqueezeBoxRegistryKeyName As String = "SqueezeBox"
    ''' <summary>
    ''' A ServiceController looks services up by their short service name; the display name is only
    ''' what the Services console shows. The two constants are therefore not interchangeable.
    ''' </summary>
    Private Const SqueezeBoxServiceName As String = "squeezesvc"
    Private Const SqueezeBoxServiceDisplayName As String = "SqueezeBox"

    'DevTool Parameters
    Private Const DevToolVersion As String = "1.1"
    Private Const DevToolRegistryKeyName As String = "DevTool"

    ''' <summary>
    ''' WebAppVersion is a String while WebAppInstalledVersion is an Integer. Comparing them needs a
    ''' conversion: "2" converts to 2, but a non-numeric string would throw InvalidCastException.
    ''' </summary>
    Private Const WebAppVersion As String = "2"
    Private Const WebAppRegistryKeyName As String = "LanraLorWebApp"

    Private Const LanraLorXAppVersion As String = "1"
    Private Const LanraLorXAppRegistryKeyName As String = "LanraLorXApp"

    'KeypadDrive Parameters
    ''' <summary>
    ''' Driver versions are Doubles, so they compare numerically rather than as version parts. 1.10
    ''' equals 1.1 and counts as lower than 1.3, and InstalledKeypadDriver starts at 0, which is
    ''' below any positive constant.
    ''' </summary>
    Private Const KeypadDriverVersion As Double = 1.3
    Private Const KeypadDriverValueName As String = "KeypadDriverVersion"

    'TriggerDriver Parameters
    ''' <summary>
    ''' Same Double comparison as the keypad driver: InstalledTriggerDriver starts at 0.0, so it
    ''' reads as older than 1.3 until a real value is stored.
    ''' </summary>
    Private Const TriggerDriverVersion As Double = 1.3 'Backplane Serial Driver
    Private Const TriggerDriverValueName As String = "TriggerDriverVersion" 'Backplane Serial Driver

    'VCLibs Parameters
    Private Const VCLibsVersion As String = "2022"
    Private Const VCLibsVersionKeyName As String = "VCLibsVersion"

    Public IISMajorVersion As Integer
    Public IISMinorVersion As Integer
    Public WindowsSideShowVersion As String

    Public AS3CS As LanraLor.CloudStorage.CloudStorage

    ''' <summary>
    ''' String version fields start as Nothing, so code that reads one before it is assigned gets
    ''' Nothing rather than a version text.
    ''' </summary>
    Private InstalledLanraLorVersion As String     'LanraLorServiceKey & WebApp Version
    'LanraLor Upgrade Service
    ''' <summary>
    ''' These versions are Strings, and ordinal string comparison orders them character by
    ''' character: "10.0" sorts before "9.0" because '1' &lt; '9'.
    ''' </summary>
    Public LanraLorServicePrevInstalledVersion As String            'LanraLor Server Service Version
    Public LanraLorWebAppPrevInstalledVersion As String        'LanraLor WebApp 
    Public LanraLorWebSetupAppPrevInstalledVersion As String        'LanraLor WebSetupApp

    'SqueezeBox Cleanup

    Public DevToolInstalledVersion As String     'DevTool Version

    Public BonjourVersion As String

    'HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\Tcpip\Parameters 	 EnableMDNS 	Dword: 0 
    'https://msdn.microsoft.com/en-us/library/ee446662.aspx
    Public Const ZeroConfigRegistryName As String = "ZeroConfigWrapper"
    ''' <summary>
    ''' These three constants are registry value names. The matching auto-implemented properties
    ''' are declared in Wizard.Pages.vb.
    ''' </summary>
    Private Const IsCTPlusRegistryName As String = "CTPlus"
    Private Const DisableAudioRepairRegistryName As String = "DisableAudioRepair"
    Private Const DisableBonjourRegistryName As String = "DisableBonjour"

    'TOTAL_NUMSTEPS must be updated when any steps are added or removed to the script
    Private Const TOTAL_NUMSTEPS As Integer = 28
    Public oemVendor As String
    Public logFilePath As String
    ''' <summary>
    ''' StreamWriter buffers its output. Text written here reaches the file only on Flush, Close or
    ''' Dispose, or with AutoFlush set.
    ''' </summary>
    Public logFile As StreamWriter
    Public LocalInstallPath As String
    ''' <summary>
    ''' With NumWizPages = 9 and zero-based indexing, valid page indices are 0 to 8, so 7 names the
    ''' eighth page. Both constants must change together if pages are added or removed.
    ''' </summary>
    Private Const PROCESS_PAGE_INDEX As Integer = 7

    '################################################################################################
    'Page Parameters
    '################################################################################################
    Public Const NumWizPages As Integer = 9
    ''' <summary>
    ''' Combines three WizButtonEnum values with a bitwise Or so that one constant can stand for the
    ''' whole Next, Previous and Cancel set.
    ''' </summary>
    Private Const NextPrevCancelBtns As WizButtonEnum = WizButtonEnum.Next Or WizButtonEnum.Previous Or WizButtonEnum.Cancel

    'Audio Repair Task Parameters
    Private Const taskPath As String = "\LanraLor"
    ''' <summary>
    ''' taskFullPathName must always equal taskPath &amp; "\" &amp; taskName. Changing one without
    ''' the others splits the scheduled task's folder from its full path.
    ''' </summary>
    Private Const taskFullPathName As String = "\LanraLor\Audio Repair"
    Private Const taskName As String = "Audio Repair"
    ''' <summary>
    ''' The leading backslash matters when joining. Concatenating "C:\Tools" &amp; taskExePath gives
    ''' "C:\Tools\AutoIT\AudioRepairTool.exe", but Path.Combine("C:\Tools", taskExePath) returns
    ''' just "\AutoIT\AudioRepairTool.exe" because the second part is rooted.
    ''' </summary>
    Private Const taskExePath As String = "\AutoIT\AudioRepairTool.exe"

    Private Const BucketName As String = "lanralor-public"

    'PubNub Relay Service Parameters
    Private Const pubNubRelaySvcName As String = "CasaPubNubRelayService"
    ''' <summary>
    ''' The service name is the identifier used to look the service up; the description is display
    ''' text only.
    ''' </summary>
    Private Const pubNubRelaySvcDescription As String = "LanraLor Alexa/PubNub Relay"

    'Windows 10 Patch Parameters
    Private Const Win10PatchFileName As String = "windows10.0-kb4074588-x86_5fa12d42df88ac4d63f56a071c3c7a553a892a5f.msu"
    ''' <summary>
    ''' Each update package has an .md5 file with the same base name, and there are separate x86 and
    ''' x64 pairs. Changing a package name means changing its hash file name too.
    ''' </summary>
    Private Const Win10PatchMD5HashFileName As String = "windows10.0-kb4074588-x86_5fa12d42df88ac4d63f56a071c3c7a553a892a5f.md5"
    Private Const Win10x64PatchFileName As String = "windows10.0-kb4074588-x64_baac70613d5503dcd3e652ac24b7f432f3579eef.msu"
    Private Const Win10x64PatchMD5HashFileName As String = "windows10.0-kb4074588-x64_baac70613d5503dcd3e652ac24b7f432f3579eef.md5"

    '.NET Framework Parameters
    ''' <summary>
    ''' The key path starts with the full hive name, which is the form Registry.GetValue accepts. If
    ''' the key is missing, GetValue returns Nothing; if only the Release value is missing, it
    ''' returns the default passed in.
    ''' </summary>
    Private Const DotNetV4VersionRegKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Net Framework Setup\NDP\v4\Full"
    Private Const DotNetReleaseRegName As String = "Release"
    Private Const MinimumDotNetRelease As Integer = 394254
    ''' <summary>
    ''' These two file names carry no extension, so whatever builds the download or run path has to
    ''' supply one.
    ''' </summary>
    Private Const DotNet48FileName As String = "NDP48-x86-x64-ALLOS-ENU"
    Private Const LatestDotNetFileName As String = "NDP472-KB4054530-x86-x64-AllOS-ENU"

    'Splashtop Parameters
    Private Const SplashtopVersion As String = "3.4.8.4"
    Private Const SplashtopRegistryKeyName As String = "Splashtop"
    Private Const SplashtopExeFileName As String = "Splashtop.exe"
    Private Const SplashtopMD5HashFileName As String = "Splashtop.md5"
    Private Const SkipRemoteAccessInstallRegistryKeyName As String = "SkipRemoteAccessInstall"
    Private splashtopInstalledVersion As String
    ''' <summary>
    ''' The options begin with a space so they can be appended straight after the installer path to
    ''' form one command line.
    ''' </summary>
    Private Const SplashtopCommandOptions As String = " prevercheck /s /i dcode=YOUR_DEPLOYMENT_CODE,confirm_d=0,hidewindow=1,req_perm=0"
    Private Const SplashtopRegistryKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Splashtop Inc.\Splashtop Remote Server"
    Private Const SplashtopRegistryCloudComputerName As String = "CloudComputerName"
    ''' <summary>
    ''' The service name, its executable name and its display name are three distinct identifiers.
    ''' The display name includes the ® character, so any text match must include it exactly.
    ''' </summary>
    Private Const SplashtopServiceName As String = "SplashtopRemoteService"
    Private Const SplashtopServiceExeName As String = "SRService.exe"
    Private Const SplashtopServiceDisplayName As String = "Splashtop® Remote Service"

    'TeamViewer Parameters
    ''' <summary>
    ''' Stored as a Double, so a version read elsewhere must be parsed as a number before comparing;
    ''' 15 compares as greater than 14.9.
    ''' </summary>
    Private Const TeamViewerVersion As Double = 15
    Private Const SkipTeamViewerInstallRegistryKeyName As String = "SkipTeamViewerInstall"
    Private Const ForceTeamViewerInstallRegistryKeyName As String = "ForceTeamViewerInstall"
    Private Const TeamViewerRegistryKeyName As String = "TeamViewer"
    Private Const TeamViewerMACRegistryKeyName As String = "TeamViewerMAC"
    Private Const TeamViewerConfigurationID As String = "YOUR_CONFIGURATION_ID"
    ''' <summary>
    ''' Every package or settings file is paired with an .md5 file of the same stem. There are two
    ''' host package generations, one named with 15 and one without a number.
    ''' </summary>
    Private Const TV15HostMSIFileName As String = "TeamViewer15_Host.msi"
    Private Const TV15HostMSIMD5HashFileName As String = "TeamViewer15_Host.md5"
    Private Const TV15SettingsFileName As String = "TeamViewerSettings.tvopt"
    Private Const TV15SettingsMD5HashFileName As String = "TeamViewerSettings.md5"
    Private Const TV14HostMSIFileName As String = "TeamViewer_Host.msi"
    Private Const TV14HostMSIMD5HashFileName As String = "TeamViewer_Host.md5"

    'IIS Parameters
    ''' <summary>
    ''' The set arguments start with a space so they append directly after the command-line tool's
    ''' path. Adding an extension that is already in the staticContent collection is rejected as a
    ''' duplicate, and the list argument returns the section as XML so existing entries can be read
    ''' first.
    ''' </summary>
    Private Const SetJsonMimeTypeArgument As String = " set config /section:staticContent /+""[fileExtension='.json',mimeType='application/json']"""
    Private Const SetOtfMimeTypeArgument As String = " set config /section:staticContent /+""[fileExtension='.otf',mimeType='font/otf']"""
    Private Const GetIISStaticContentSectionArgument As String = " list config /section:staticContent /xml"
    ''' <summary>
    ''' Unlike the other arguments, SetAppPool has no leading space, so a separator must be added
    ''' when it is appended to the tool's path.
    ''' </summary>
    Private Const SetAppPool As String = "set apppool /apppool.name:DefaultAppPool /enable32BitAppOnWin64:true"
    ''' <summary>
    ''' All these feature lists are semicolon-separated with no spaces. The four WAS entries in
    ''' IIS7_5UnusedArgs also appear in DOTNET_40Args and IIS7Args.
    ''' </summary>
    Private Const IIS7_5UnusedArgs As String = "IIS-WindowsAuthentication;WAS-WindowsActivationService;WAS-ProcessModel;WAS-NetFxEnvironment;WAS-ConfigurationAPI"
    Private Const DOTNET_45Args As String = "IIS-ASPNET45;IIS-NetFxExtensibility45;WCF-HTTP-Activation45"
    Private Const DOTNET_40Args As String = "IIS-ASPNET;IIS-NetFxExtensibility;WAS-WindowsActivationService;WAS-ProcessModel;WAS-NetFxEnvironment;WAS-ConfigurationAPI;WCF-HTTP-Activation"
    ''' <summary>
    ''' IIS7_5Args differs from IIS7Args: it omits IIS-ASPNET, IIS-NetFxExtensibility,
    ''' IIS-LegacyScripts and the WAS entries, and it adds IIS-Performance, IIS-ASP, IIS-CGI and
    ''' NetFx3.
    ''' </summary>
    Private Const IIS7_5Args As String = "IIS-WebServerRole;IIS-WebServer;IIS-CommonHttpFeatures;IIS-StaticContent;IIS-DefaultDocument;IIS-DirectoryBrowsing;IIS-HttpErrors;IIS-ApplicationDevelopment;IIS-HealthAndDiagnostics;IIS-HttpLogging;IIS-LoggingLibraries;IIS-RequestMonitor;IIS-Security;IIS-RequestFiltering;IIS-HttpCompressionStatic;IIS-WebServerManagementTools;IIS-IIS6ManagementCompatibility;IIS-Metabase;IIS-Performance;IIS-WMICompatibility;IIS-ManagementConsole;IIS-ISAPIExtensions;IIS-ISAPIFilter;IIS-ASP;IIS-CGI;NetFx3"
    Private Const IIS7Args As String = "IIS-WebServerRole;IIS-WebServer;IIS-CommonHttpFeatures;IIS-StaticContent;IIS-DefaultDocument;IIS-DirectoryBrowsing;IIS-HttpErrors;IIS-ApplicationDevelopment;IIS-ASPNET;IIS-NetFxExtensibility;IIS-ISAPIExtensions;IIS-ISAPIFilter;IIS-HealthAndDiagnostics;IIS-HttpLogging;IIS-LoggingLibraries;IIS-RequestMonitor;IIS-Security;IIS-RequestFiltering;IIS-HttpCompressionStatic;IIS-WebServerManagementTools;IIS-IIS6ManagementCompatibility;IIS-Metabase;IIS-WMICompatibility;IIS-ManagementConsole;IIS-LegacyScripts;WAS-WindowsActivationService;WAS-ProcessModel;WAS-NetFxEnvironment;WAS-ConfigurationAPI"
End Class
