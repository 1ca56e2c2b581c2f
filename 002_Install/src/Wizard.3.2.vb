Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports System.Xml
Imports System.Text
Imports System.Configuration
Imports Install.Support

Partial Public Class Wizard
    Inherits System.Windows.Forms.Form

#Region "Alexa"
    Private Function IsAlexaEnabledInPubNubXml() As Boolean
        Try
            Dim pubNubRelayXML As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\PubNubRelay.xml"
            If File.Exists(pubNubRelayXML) Then
                Dim xmldoc As New XmlDocument
                xmldoc.Load(pubNubRelayXML)
                For Each xmlnp As XmlElement In xmldoc.GetElementsByTagName("AlexaDevice")
                    Return True
                Next
            End If
        Catch e As Exception
            Trace.WriteLine("Exception parsing PubNubRelay.xml file: " & e.ToString)
        End Try
        Return False
    End Function

    Private Function IsAlexaEnabledInPubNubLogs() As Boolean
        Dim pubNubRelayLogDir As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log"
        If Directory.Exists(pubNubRelayLogDir) Then
            Dim logFiles As String() = Directory.GetFiles(pubNubRelayLogDir, "PubNubRelay.log*")
            For Each logFile As String In logFiles
                If CheckPubNubLogFile(logFile) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Private Function CheckPubNubLogFile(logFile As String) As Boolean
        Dim match As Boolean
        Try
            Using sr As StreamReader = File.OpenText(logFile)
                While (Not sr.EndOfStream)
                    Dim line As String = sr.ReadLine()
                    match = line.Contains("LanraLor.PubNubRelay.Core.PubNubListener - SubscribeCallback: [")
                    If (match) Then
                        Return True
                    End If
                End While
            End Using
        Catch e As Exception
            Trace.WriteLine("Exception parsing " & logFile & ": " & e.ToString)
        End Try
        Return False
    End Function
    Public Sub ConfigurePubNubRelayService(ByVal isAlexaEnabled As Boolean)
        If (isAlexaEnabled) Then
            HelperFunctions.ChangeServicesStartMode(pubNubRelaySvcName, ServiceStartMode.Automatic)
        Else
            HelperFunctions.ChangeServicesStartMode(pubNubRelaySvcName, ServiceStartMode.Manual)
        End If
    End Sub
#End Region

#Region "Security Patches"
    Public Function IsWin10PatchRequired() As Boolean
        Dim revision As Integer = GetWindowsOSRevision()
        If (revision <> -1) Then
            If (System.Environment.OSVersion.Version.Major = 10 AndAlso
                    System.Environment.OSVersion.Version.Minor = 0) Then
                Return (System.Environment.OSVersion.Version.Build = 16299 AndAlso revision < 248)
            End If
        End If
        Return False
    End Function

    Public Function GetWindowsOSRevision() As Integer
        Dim revisionNumber As Integer
        Dim revision As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "UBR")
        If (Int32.TryParse(CStr(revision), revisionNumber)) Then
            Return revisionNumber
        End If
        Return -1
    End Function

    Public Function DownloadWin10Patch() As String
        Dim installFolder As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            If (Not Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install") Is Nothing) Then
                installFolder = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
            End If
        Catch e As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + e.ToString)
        End Try

        If (HelperFunctions.PlatformType() = HelperFunctions.PlatformTypeEnum.x64) Then
            Return DownloadSharedFile(installFolder, Win10x64PatchFileName, Win10x64PatchMD5HashFileName)
        Else
            Return DownloadSharedFile(installFolder, Win10PatchFileName, Win10PatchMD5HashFileName)
        End If
    End Function

    Public Function RunWin10Patch(ByVal msuFile As String) As Boolean
        If (ChangeServiceStartMode("BITS", "auto")) Then
            Trace.WriteLine("Successfully updated Background Intelligent Transfer Service to start Automatically")
        Else
            Trace.WriteLine("Failed to update Background Intelligent Transfer Service")
        End If

        If (ChangeServiceStartMode("TrustedInstaller", "demand")) Then
            Trace.WriteLine("Successfully updated Windows Modules Installer to start on demand")
        Else
            Trace.WriteLine("Failed to update Windows Modules Installer Service")
        End If

        If (ChangeServiceStartMode("wuauserv", "auto")) Then
            Trace.WriteLine("Successfully updated Windows Update Service to start Automatically")
            StartService("wuauserv", Nothing)
        Else
            Trace.WriteLine("Failed to update Windows Update Service")
        End If

        If (msuFile IsNot Nothing) Then
            Dim options As String = " /quiet /norestart"
            If (RunCmd(System.Environment.SystemDirectory & "\wusa.exe", """" & msuFile & """" & options, 600)) Then
                Trace.WriteLine("Successfully installed Windows 10 patch")
                Return True
            End If
            Trace.WriteLine("Failed to install Windows 10 patch")
        Else
            Trace.WriteLine("Failed to download Windows 10 patch")
        End If
        Return False
    End Function
#End Region

#Region ".Net Framework"
    Public Function InstallLatestDotNetVersionRequired() As Boolean
        Try
            'make sure we are running windows 7
            If (System.Environment.OSVersion.Version.Major = 6 AndAlso System.Environment.OSVersion.Version.Minor = 1) Then
                Dim updateDotNetFramework4 As Boolean = True
                Dim release As Object = HelperFunctions.GetSoftwareRegistryKeyValue(DotNetV4VersionRegKey, DotNetReleaseRegName)
                If release IsNot Nothing Then
                    Dim releaseVersion As Long
                    If Long.TryParse(CStr(release), releaseVersion) Then
                        Return (releaseVersion < 394254)
                    End If
                End If
                Trace.WriteLine("Update .Net Framework Required: " & updateDotNetFramework4)
                Return updateDotNetFramework4
            End If
        Catch e As Exception
            Trace.WriteLine("Failed to get the .Net Framework version from the registry " & e.ToString)
        End Try
        Return False
    End Function

    Public Function InstallLatestDotNet() As Boolean
        Dim installFolder As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            If (Not Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install") Is Nothing) Then
                installFolder = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
            End If
        Catch e As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + e.ToString)
        End Try

        Dim dotNetInstall As String = DownloadSharedFile(installFolder _
                                    , "NDP472-KB4054530-x86-x64-AllOS-ENU.exe" _
                                    , "NDP472-KB4054530-x86-x64-AllOS-ENU.md5")
        If (dotNetInstall IsNot Nothing) Then
            ' Command line option:  /q suppresses any UI during the installation so that it runs silently with no user interaction; 
            ' /norestart prevents the installer from restarting the computer       
            Dim commandSwitches As String = "/q /norestart"
            If (RunCmdUsingShellExecute(dotNetInstall, commandSwitches, True)) Then
                Trace.WriteLine("Successfully installed latest .Net Framework")
                Trace.WriteLine("System restart is required to complete the installation of the .Net Framework")
                InstallWarnings = True
                Return True
            End If
            Trace.WriteLine("Failed to install latest .Net Framework")
        Else
            Trace.WriteLine("Failed to download latest .Net Framework")
        End If
        Return False
    End Function
#End Region

#Region "Splashtop"

    Public Function IsSplashtopUpdateRequired() As Boolean
        Dim skipRemoteAccessInstall As Boolean = False

        ' Get the flag indicating if we should skip the splashtop installation, default is false
        Dim val As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SkipRemoteAccessInstallRegistryKeyName)
        If val IsNot Nothing Then
            skipRemoteAccessInstall = CBool(val)
        End If
        Trace.WriteLine("Skip Remote Access Installation: " & skipRemoteAccessInstall)

        If Not skipRemoteAccessInstall Then
            val = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SplashtopRegistryKeyName)
            If val IsNot Nothing Then
                splashtopInstalledVersion = CStr(val)
                Trace.WriteLine("Splashtop Version Installed: " & splashtopInstalledVersion)
            Else
                Trace.WriteLine("No previous version of Splashtop installed")
            End If
            If splashtopInstalledVersion Is Nothing OrElse SplashtopVersion > splashtopInstalledVersion Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function InstallSplashtop() As Boolean
        Dim splashtopFile As String = Nothing
        Dim installFolder As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            If (Not Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install") Is Nothing) Then
                installFolder = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
            End If
        Catch e As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + e.ToString)
        End Try

        splashtopFile = DownloadSharedFile(installFolder, SplashtopExeFileName, SplashtopMD5HashFileName)
        If splashtopFile IsNot Nothing Then
            Trace.WriteLine("Installing Splashtop")
            If RunCmd(splashtopFile, SplashtopCommandOptions, 600) Then
                Trace.WriteLine("Successfully installed Splashtop EXE")
            Else
                Trace.WriteLine("Failed to install Splashtop EXE")
            End If

            ' Make sure registry has been updated before we try to get the cloud id number
            Dim val As Object = Nothing
            For attempts As Integer = 0 To 30
                val = HelperFunctions.GetSoftwareRegistryKeyValue(SplashtopRegistryKey, SplashtopRegistryCloudComputerName)
                If val IsNot Nothing Then
                    Exit For
                Else
                    Thread.Sleep(1000)
                End If
            Next
            If val IsNot Nothing Then
                Dim macAddress As String = GetMACAddress()
                If macAddress IsNot Nothing Then
                    HelperFunctions.SaveSoftwareRegistryKeyValue(SplashtopRegistryKey, SplashtopRegistryCloudComputerName, macAddress)
                    HelperFunctions.StopService(SplashtopServiceName, SplashtopServiceExeName)
                    StartService(SplashtopServiceName, SplashtopServiceDisplayName)
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SplashtopRegistryKeyName, SplashtopVersion)
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerMACRegistryKeyName, macAddress)
                    Trace.WriteLine("Successfully installed Splashtop Remote Acess software")
                    RemoveTeamViewer()
                    Return True
                Else
                    Trace.WriteLine("Failed to determine MAC address")
                End If
            Else
                Trace.WriteLine("Failed to get value for: Splashtop\CloudComputerName")
            End If
        Else
            InstallWarnings = True
        End If
        Return False
    End Function
#End Region

#Region "Remove TeamViewer"
    Public Function RemoveTeamViewer() As Boolean
        'remove TeamViewer if it has been previously installed
        Dim val As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName)

        If val IsNot Nothing Then
            Trace.WriteLine("Uninstalling TeamViewer")

            Dim uninstallTVExe As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\TeamViewer\Uninstall.exe"
            If File.Exists(uninstallTVExe) Then
                Trace.WriteLine("Uninstall TeamViewer Command: " & uninstallTVExe)
                If RunCmd(uninstallTVExe, " /S", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            'remove TeamViewer non-silently (this will be the version of MivoVex <= 1.3.6 (most likely))
            Dim uninstallTVBat As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\DordaLix\LanraLor2\TeamViewer\UninstallTV.bat"
            If File.Exists(uninstallTVBat) Then
                Trace.WriteLine("Uninstalling previous version of TeamViewer: " & uninstallTVBat)
                If RunCmd("cmd.exe", "/c """ & uninstallTVBat & """", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName, Nothing)
        End If
        Return False
    End Function
#End Region

#Region "MAC Address"
    Private Function GetFormattedMACAddress(ByVal mac As String) As String
        If mac IsNot Nothing Then
            Dim formattedMac As New StringBuilder
            For i As Integer = 0 To mac.Length - 1 Step 2
                If i <> 0 Then
                    formattedMac.Append("-")
                End If
                formattedMac.Append(mac(i))
                formattedMac.Append(mac(i + 1))
            Next
            Return formattedMac.ToString
        Else
            Return Nothing
        End If
    End Function

    Private Function GetMACAddress() As String
        Try
            Dim serverIPAddress As IPAddress = GetServerIPAddress()
            If serverIPAddress IsNot Nothing Then
                For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    For i As Integer = 0 To nic.GetIPProperties().UnicastAddresses.Count - 1
                        If nic.GetIPProperties().UnicastAddresses(i).Address.Equals(serverIPAddress) Then
                            If nic.GetPhysicalAddress() IsNot Nothing Then
                                Return GetFormattedMACAddress(nic.GetPhysicalAddress().ToString)
                            End If
                        End If
                    Next
                Next
            End If
        Catch e As Exception
            Trace.WriteLine("Unable to get MAC Address")
        End Try
        Return Nothing
    End Function

    Private Function GetServerIPAddress() As IPAddress
        Dim addresses As IPAddress() = Dns.GetHostAddresses("")
        If addresses IsNot Nothing Then
            For i As Integer = 0 To addresses.Length - 1
                If addresses(i).AddressFamily = AddressFamily.InterNetwork Then
                    Return addresses(i)
                End If
            Next
        End If
        Return Nothing
    End Function
#End Region

#Region "Download"
    Private Function DownloadMD5File(ByVal baseFileName As String) As String
        Dim prefix As String = "applications/release5"
        If ConfigurationManager.AppSettings("DownloadAWSPreFix") IsNot Nothing Then
            prefix = ConfigurationManager.AppSettings("DownloadAWSPreFix")
        End If
        Return DownloadStringFromCloud(BucketName, prefix & "/" & baseFileName & ".md5")
    End Function

    Private Sub SaveLatestVersionInstalled(ByVal baseFileName As String)
        Try
            Dim md5Hash As Object = DownloadMD5File(baseFileName)
            If md5Hash IsNot Nothing Then
                HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", "md5_" & baseFileName, md5Hash)
            Else
                Trace.WriteLine("md5 hash for " & baseFileName & " was not available")
            End If
        Catch e As Exception
            Trace.WriteLine("Exception saving md5 hash for " & baseFileName & " Error: " & e.ToString)
        End Try
    End Sub

    Private Function DownloadSharedFile(ByVal installPath As String, ByVal fileName As String, ByVal md5HashFileName As String) As String
        Return DownloadFile(installPath, True, fileName, md5HashFileName)
    End Function

    Private Function DownloadAppFile(ByVal installPath As String, ByVal fileName As String, ByVal md5HashFileName As String) As String
        Return DownloadFile(installPath, False, fileName, md5HashFileName)
    End Function

    Private Function DownloadFile(ByVal installPath As String, ByVal isSharedFile As Boolean, ByVal fileName As String, ByVal md5HashFileName As String) As String
        Dim prefix As String
        If isSharedFile Then
            prefix = "applications/shared"
        Else
            prefix = "applications/release5"
            If ConfigurationManager.AppSettings("DownloadAWSPreFix") IsNot Nothing Then
                prefix = ConfigurationManager.AppSettings("DownloadAWSPreFix")
            End If
        End If

        If LocalInstall Then
            If File.Exists(LocalInstallPath & "\" & fileName) Then
                Trace.WriteLine(String.Format("Found file: {0}", LocalInstallPath & "\" & fileName))
                Return LocalInstallPath & "\" & fileName
            End If
            Trace.WriteLine(String.Format("Failed to find file: {0}", LocalInstallPath & "\" & fileName))
        Else
            Dim filePath As String = installPath & "\" & fileName
            Dim md5Hash As String = DownloadStringFromCloud(BucketName, prefix & "/" & md5HashFileName)
            If HelperFunctions.DidVerifyFileUsingMD5Hash(filePath, md5Hash) Then
                Trace.WriteLine(String.Format("File {0}: Is already downloaded", filePath))
                Return filePath
            End If
            Trace.WriteLine("Downloading: lanralor-public:" & prefix & "/" & fileName)
            If DownloadFileFromCloud(BucketName, prefix & "/" & fileName, filePath) Then
                If HelperFunctions.DidVerifyFileUsingMD5Hash(filePath, md5Hash) Then
                    Trace.WriteLine(String.Format("Successfully downloaded file: {0}", filePath))
                    Return filePath
                End If
                Trace.WriteLine(String.Format("Downloaded file {0} does not match its md5 hash", filePath))
            End If
            Trace.WriteLine(String.Format("Failed to downloaded file: {0}", filePath))
        End If
        Return Nothing
    End Function
#End Region

#Region "TeamViewer 15"

    Public Function IsLanraLorServer() As Boolean
        Dim computerName As String = My.Computer.Name.ToLower()
        Return computerName = "musicbox" Or computerName = "casaserver"
    End Function

    Public Function IsTeamViewerUpdateRequired() As Boolean
        Dim skipTeamViewerInstall As Boolean = False
        Dim forceTeamViewerInstall As Boolean = False
        Dim teamViewerVersionInstalled As Double = 0

        'skip installing and updating TeamViewer during the installation task
        Dim val As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SkipTeamViewerInstallRegistryKeyName)
        If val IsNot Nothing Then
            skipTeamViewerInstall = CBool(val)
        End If

        If Not skipTeamViewerInstall Then
            val = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName)
            If val IsNot Nothing Then
                teamViewerVersionInstalled = CDbl(val)
            End If
            'this is a registry tweak that enables all clients to install and update TeamViewer, this will force installing TeamViewer on client that is not a casaserver or musicbox
            val = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", ForceTeamViewerInstallRegistryKeyName)
            If val IsNot Nothing Then
                forceTeamViewerInstall = CBool(val)
            End If
            Return (TeamViewerVersion > teamViewerVersionInstalled) And (forceTeamViewerInstall Or IsLanraLorServer())
        End If
        Return False
    End Function

    Public Sub InstallTeamViewer()
        Dim hostMSIFile As String = Nothing
        Dim tvSettingsFile As String = Nothing

        Dim installFolder As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            If (Not Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install") Is Nothing) Then
                installFolder = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
            End If
        Catch e As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + e.ToString)
        End Try

        tvSettingsFile = DownloadSharedFile(installFolder, TV15SettingsFileName, TV15SettingsMD5HashFileName)
        hostMSIFile = DownloadSharedFile(installFolder, TV15HostMSIFileName, TV15HostMSIMD5HashFileName)
        If hostMSIFile IsNot Nothing AndAlso tvSettingsFile IsNot Nothing Then
            'uninstall TeamViewer if a previous version has been installed
            Dim uninstallTVExe As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\TeamViewer\Uninstall.exe"
            If File.Exists(uninstallTVExe) Then
                Trace.WriteLine("Uninstall TeamViewer Command: " & uninstallTVExe)
                If RunCmd(uninstallTVExe, " /S", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            'remove TeamViewer non-silently (this will be the version of MivoVex <= 1.3.6 (most likely))
            Dim uninstallTVBat As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles & "\DordaLix\LanraLor2\TeamViewer\UninstallTV.bat"
            If File.Exists(uninstallTVBat) Then
                Trace.WriteLine("Uninstalling previous version of TeamViewer: " & uninstallTVBat)
                If RunCmd(uninstallTVBat, Nothing, 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            ' get the MAC address to assign to this computer
            Dim macAddress As String = GetMACAddress()
            If macAddress IsNot Nothing Then
                Trace.WriteLine("Installing TeamViewer")

                ' Installation options:
                '                       /INSTALLLOCATION="[DIR]"         sets a different installation directory (fit to your system languages).
                '                       /qn                              installs in silently mode.
                '                       /norestart                       prevents the installer from performing a reboot at the end of the installation.
                '                       CUSTOMCONFIGID="YourID"          connects the client to your TeamViewer account (with Config ID).
                '                       ASSIGNMENTOPTIONS="--grant-easy-access"   assigns the host to your account (optional).
                '                       APITOKEN                         The API token (is available in TeamViewer Management Console → "Edit Profile")

                ' SETTINGSFILE only works for TeamViewer 15 and higher
                Dim startHostOptions As String = String.Format(" /qn CUSTOMCONFIGID=YOUR_CONFIG_ID APITOKEN=YOUR_API_TOKEN " _
                                                               & "SETTINGSFILE={0} " _
                                                               & "ASSIGNMENTOPTIONS=""--alias {1} --grant-easy-access --reassign --group-id YOUR_GROUP_ID""", tvSettingsFile, macAddress)

                If RunMSIExec(ProcessStepEnum.InstallDevTool, "/i """ & hostMSIFile & """" & startHostOptions) Then 'TeamViewer has its own messaging.
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName, Convert.ToString(TeamViewerVersion))
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerMACRegistryKeyName, macAddress)
                    Trace.WriteLine("Successfully installed TeamViewer Host")
                Else
                    Trace.WriteLine("Failed to install TeamViewer Host")
                    InstallWarnings = True
                End If
            Else
                Trace.WriteLine("Failed to determine MAC address")
            End If
        Else
            InstallWarnings = True
        End If
    End Sub
#End Region

End Class
