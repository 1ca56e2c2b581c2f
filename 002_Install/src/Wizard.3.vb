#Region " Imports "

Imports Install.Support
Imports System.Configuration

Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Diagnostics
Imports System.ServiceProcess

Imports Install.LanraLor.Install.SyncTime
Imports Install.My

Imports System.Net.NetworkInformation


#End Region

Partial Public Class Wizard
    Inherits System.Windows.Forms.Form

#Region "Private Constants"

    '------------------------------------------------------------------------------------------
    ' Windows 10 Patch
    '------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------
    ' .Net Framework
    '------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------
    ' Splashtop
    '------------------------------------------------------------------------------------------
    Private Const SplashtopCommandOptions As String = " prevercheck /s /i dcode=<DEPLOYMENT_CODE>,confirm_d=0,hidewindow=1,req_perm=0"

    '------------------------------------------------------------------------------------------
    ' Team Viewer
    '------------------------------------------------------------------------------------------

#End Region

    Private Function IsAlexaEnabledInPubNubLogs() As Boolean
        Dim logFolder As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Log"
        If IO.Directory.Exists(logFolder) Then
            For Each logFileName As String In IO.Directory.GetFiles(logFolder, "PubNubRelay.log*")
                If CheckPubNubLogFile(logFileName) Then Return True
            Next
        End If

        Return False
    End Function

    Private Function CheckPubNubLogFile(ByVal logFile As String) As Boolean
        Try
            Using reader As StreamReader = IO.File.OpenText(logFile)
                While Not reader.EndOfStream
                    Dim line As String = reader.ReadLine()
                    If line.Contains("LanraLor.PubNubRelay.Core.PubNubListener - SubscribeCallback: [") Then Return True
                End While
            End Using
        Catch ex As Exception
            Trace.WriteLine("Exception parsing " + logFile + ": " + ex.ToString())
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

    Public Function IsWin10PatchRequired() As Boolean
        ' Windows 10 with Build 16299 KB4074588 
        Dim curWin10Ver As Integer = GetWindowsOSRevision()

        If curWin10Ver <> -1 Then
            If Environment.OSVersion.Version.Major = 10 AndAlso Environment.OSVersion.Version.Minor = 0 Then
                If Environment.OSVersion.Version.Build = 16299 Then
                    Return curWin10Ver < 248
                Else
                    Return False
                End If
            End If
        End If

        Return False
    End Function

    Public Function GetWindowsOSRevision() As Integer
        Dim revision As Integer
        Dim rev As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "UBR")

        If Int32.TryParse(CType(rev, String), revision) Then
            Return revision
        End If

        Return -1
    End Function

    Public Function DownloadWin10Patch() As String
        Dim installPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            Dim Dir As IO.DirectoryInfo = IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install")
            If (Dir IsNot Nothing) Then installPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install"
        Catch ex As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + ex.ToString())
        End Try

        If HelperFunctions.PlatformType = HelperFunctions.PlatformTypeEnum.x64 Then
            Return DownloadSharedFile(installPath, Win10x64PatchFileName, Win10x64PatchMD5HashFileName)
        Else
            Return DownloadSharedFile(installPath, Win10PatchFileName, Win10PatchMD5HashFileName)
        End If
    End Function

    Public Function RunWin10Patch(ByVal msuFile As String) As Boolean
        If ChangeServiceStartMode("BITS", "auto") Then
            Trace.WriteLine("Successfully updated Background Intelligent Transfer Service to start Automatically")
        Else
            Trace.WriteLine("Failed to update Background Intelligent Transfer Service")
        End If

        If ChangeServiceStartMode("TrustedInstaller", "demand") Then
            Trace.WriteLine("Successfully updated Windows Modules Installer to start on demand")
        Else
            Trace.WriteLine("Failed to update Windows Modules Installer Service")
        End If

        If ChangeServiceStartMode("wuauserv", "auto") Then
            ' The Windows update service installs the windows 10 patch 
            Trace.WriteLine("Successfully updated Windows Update Service to start Automatically")

            StartService("wuauserv", Nothing)
        Else
            Trace.WriteLine("Failed to update Windows Update Service")
        End If

        If msuFile IsNot Nothing Then
            Dim param As String = " /quiet /norestart"

            If RunCmd(Environment.SystemDirectory + "\wusa.exe", """" + msuFile + """" + param, 600) Then
                Trace.WriteLine("Successfully installed Windows 10 patch")
                Return True
            Else
                Trace.WriteLine("Failed to install Windows 10 patch")
            End If
        Else
            Trace.WriteLine("Failed to download Windows 10 patch")
        End If

        Return False
    End Function

    Public Function InstallLatestDotNetVersionRequired() As Boolean
        Try
            If Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor = 1 Then

                Dim updateRequired As Boolean = True
                Dim releaseNumObject As Object = HelperFunctions.GetSoftwareRegistryKeyValue(DotNetV4VersionRegKey, DotNetReleaseRegName)
                If (releaseNumObject IsNot Nothing) Then
                    Dim releaseNum As Long = 0
                    If (Int64.TryParse(CType(releaseNumObject, String), releaseNum)) Then
                        Return releaseNum < 394254
                    End If
                End If

                Trace.WriteLine("Update .Net Framework Required: " & updateRequired)
                Return updateRequired
            End If
        Catch ex As Exception
            Trace.WriteLine("Failed to get the .Net Framework version from the registry " + ex.ToString())
        End Try

        Return False
    End Function

    Public Function InstallLatestDotNet() As Boolean
        Dim bSuccess As Boolean
        Dim installPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            Dim Dir As IO.DirectoryInfo = IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install")
            If (Dir IsNot Nothing) Then installPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install"
        Catch ex As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + ex.ToString())
        End Try

        Dim dotNetExe As String = DownloadSharedFile(installPath, "NDP472-KB4054530-x86-x64-AllOS-ENU.exe", "NDP472-KB4054530-x86-x64-AllOS-ENU.md5")
        If dotNetExe IsNot Nothing Then
            Dim param As String = "/q /norestart"

            If RunCmdUsingShellExecute(dotNetExe, param, True) Then
                Trace.WriteLine("Successfully installed latest .Net Framework")
                Trace.WriteLine("System restart is required to complete the installation of the .Net Framework")

                InstallWarnings = True
                bSuccess = True
            Else
                Trace.WriteLine("Failed to install latest .Net Framework")
            End If
        Else
            Trace.WriteLine("Failed to download latest .Net Framework")
        End If

        Return bSuccess
    End Function

    Public Function IsSplashtopUpdateRequired() As Boolean
        Dim skipInstallStr As Object
        Dim skipInstall As Boolean = False

        skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SkipRemoteAccessInstallRegistryKeyName)
        If skipInstallStr IsNot Nothing Then skipInstall = CType(skipInstallStr, Boolean)
        Trace.WriteLine("Skip Remote Access Installation: " & skipInstall)

        If Not skipInstall Then
            skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SplashtopRegistryKeyName)
            If (skipInstallStr IsNot Nothing) Then
                splashtopInstalledVersion = CType(skipInstallStr, String)
                Trace.WriteLine("Splashtop Version Installed: " + splashtopInstalledVersion)
            Else
                Trace.WriteLine("No previous version of Splashtop installed")
            End If

            Return (splashtopInstalledVersion Is Nothing OrElse SplashtopVersion > splashtopInstalledVersion)
        End If

        Return False
    End Function

    Public Function InstallSplashtop() As Boolean
        Dim bSuccess As Boolean
        Dim splashtopExe As String = Nothing

        Dim installPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            Dim Dir As IO.DirectoryInfo = IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install")
            If (Dir IsNot Nothing) Then installPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install"
        Catch ex As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + ex.ToString())
        End Try

        splashtopExe = DownloadSharedFile(installPath, SplashtopExeFileName, SplashtopMD5HashFileName)

        If splashtopExe IsNot Nothing Then

            Trace.WriteLine("Installing Splashtop")

            If RunCmd(splashtopExe, SplashtopCommandOptions, 600) Then
                Trace.WriteLine("Successfully installed Splashtop EXE")
            Else
                Trace.WriteLine("Failed to install Splashtop EXE")
            End If

            Dim cloudName As Object = Nothing
            Dim retryCount As Integer = 0

            Do
                cloudName = HelperFunctions.GetSoftwareRegistryKeyValue(SplashtopRegistryKey, SplashtopRegistryCloudComputerName)
                If cloudName IsNot Nothing Then
                    Exit Do
                End If
                Thread.Sleep(1000)
                retryCount += 1
            Loop While retryCount <= 30

            If (cloudName IsNot Nothing) Then
                Dim macAddress As String = GetMACAddress()
                If (macAddress IsNot Nothing) Then
                    HelperFunctions.SaveSoftwareRegistryKeyValue(SplashtopRegistryKey, SplashtopRegistryCloudComputerName, macAddress)

                    HelperFunctions.StopService(SplashtopServiceName, SplashtopServiceExeName)
                    StartService(SplashtopServiceName, SplashtopServiceDisplayName)
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SplashtopRegistryKeyName, SplashtopVersion)

                    ' Setting this for backward compatibility.  In the future we will use TeamViewerMAC to replace this.
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerMACRegistryKeyName, macAddress)
                    Trace.WriteLine("Successfully installed Splashtop Remote Acess software")

                    RemoveTeamViewer()
                    bSuccess = True
                Else
                    Trace.WriteLine("Failed to determine MAC address")
                End If
            Else
                Trace.WriteLine("Failed to get value for: Splashtop\CloudComputerName")
            End If
        Else
            InstallWarnings = True
        End If

        Return bSuccess
    End Function

    Public Function RemoveTeamViewer() As Boolean
        Dim bSuccess As Boolean
        Dim installedVersion As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName)
        If installedVersion IsNot Nothing Then

            Trace.WriteLine("Uninstalling TeamViewer")

            ' Uninstall TeamViewer from the current location
            Dim unInstallCmd As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\TeamViewer\Uninstall.exe"
            If IO.File.Exists(unInstallCmd) Then

                Trace.WriteLine("Uninstall TeamViewer Command: " + unInstallCmd)

                If RunCmd(unInstallCmd, " /S", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            ' Uninstall TeamViewer from the old location (2.5 release)
            Dim uninstallTVbat As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\DordaLix\LanraLor2\TeamViewer\UninstallTV.bat"
            If IO.File.Exists(uninstallTVbat) Then
                Trace.WriteLine("Uninstalling previous version of TeamViewer: " + uninstallTVbat)
                If RunCmd("cmd.exe", "/c """ + uninstallTVbat + """", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName, Nothing)
        End If

        Return bSuccess
    End Function

    Private Function GetFormattedMACAddress(ByVal mac As String) As String
        If mac IsNot Nothing Then
            Dim macStr As StringBuilder = New StringBuilder
            For i As Integer = 0 To mac.Length - 1 Step 2
                If i <> 0 Then
                    macStr.Append("-")
                End If
                macStr.Append(mac(i))
                macStr.Append(mac(i + 1))
            Next

            Return macStr.ToString
        End If

        Return Nothing
    End Function

    Private Function GetMACAddress() As String

        Try
            Dim ip As IPAddress = GetServerIPAddress()
            If ip IsNot Nothing Then
                For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
                    For index As Integer = 0 To adapter.GetIPProperties().UnicastAddresses.Count - 1
                        If adapter.GetIPProperties().UnicastAddresses.Item(index).Address.Equals(ip) Then
                            If adapter.GetPhysicalAddress IsNot Nothing Then
                                Return GetFormattedMACAddress(adapter.GetPhysicalAddress.ToString)
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine("Unable to get MAC Address")
        End Try

        Return Nothing
    End Function

    Private Function GetServerIPAddress() As IPAddress
        Dim ips() As IPAddress = Dns.GetHostAddresses("")

        If ips IsNot Nothing Then
            For i As Integer = 0 To ips.Length() - 1
                If ips(i).AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    Return ips(i)
                End If
            Next
        End If

        Return Nothing
    End Function

    Private Function DownloadMD5File(ByVal baseFileName As String) As String
        Dim prefix As String = "applications/release5"

        If ConfigurationManager.AppSettings("DownloadAWSPreFix") IsNot Nothing Then
            prefix = ConfigurationManager.AppSettings("DownloadAWSPreFix")
        End If

        Return DownloadStringFromCloud(BucketName, prefix + "/" + baseFileName + ".md5")
    End Function

    Private Sub SaveLatestVersionInstalled(ByVal baseFileName As String)
        Try
            Dim md5Hash As Object = DownloadMD5File(baseFileName)
            If md5Hash IsNot Nothing Then
                HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", "md5_" + baseFileName, md5Hash)
            Else
                Trace.WriteLine("md5 hash for " + baseFileName + " was not available")
            End If
        Catch ex As Exception
            Trace.WriteLine("Exception saving md5 hash for " + baseFileName + " Error: " + ex.ToString())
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
            ' use release5 for test5 and live5
            prefix = "applications/release5"

            If ConfigurationManager.AppSettings("DownloadAWSPreFix") IsNot Nothing Then
                prefix = ConfigurationManager.AppSettings("DownloadAWSPreFix")
            End If
        End If

        If (LocalInstall) Then

            If (IO.File.Exists(LocalInstallPath + "\" + fileName)) Then
                Trace.WriteLine(String.Format("Found file: {0}", LocalInstallPath + "\" + fileName))
                Return LocalInstallPath + "\" + fileName
            Else
                Trace.WriteLine(String.Format("Failed to find file: {0}", LocalInstallPath + "\" + fileName))
            End If

        Else
            Dim fullPath As Object = installPath + "\" + fileName
            Dim md5Hash As String = DownloadStringFromCloud(BucketName, prefix + "/" + md5HashFileName)
            If (HelperFunctions.DidVerifyFileUsingMD5Hash(CStr(fullPath), md5Hash)) Then
                Trace.WriteLine(String.Format("File {0}: Is already downloaded", fullPath))
                Return CStr(fullPath)
            Else
                Trace.WriteLine("Downloading: " + BucketName + ":" + prefix + "/" + fileName)
                If DownloadFileFromCloud(BucketName, prefix + "/" + fileName, CStr(fullPath)) Then
                    If HelperFunctions.DidVerifyFileUsingMD5Hash(CStr(fullPath), md5Hash) Then
                        Trace.WriteLine(String.Format("Successfully downloaded file: {0}", fullPath))
                        Return CStr(fullPath)
                    Else
                        Trace.WriteLine(String.Format("Downloaded file does not match its md5 hash: {0}", fullPath))
                        Try
                            IO.File.Delete(CStr(fullPath))
                        Catch ex As Exception
                            Trace.WriteLine("Unable to delete file " + CStr(fullPath) + ": " + ex.ToString())
                        End Try
                    End If
                Else
                    Trace.WriteLine(String.Format("Failed to downloaded file: {0}", fullPath))
                End If
            End If
        End If

        Return Nothing
    End Function

    Public Function IsLanraLorServer() As Boolean
        Dim pcName As String = My.Computer.Name.ToLower
        Return pcName = "musicbox" Or pcName = "casaserver"
    End Function

    Public Function IsTeamViewerUpdateRequired() As Boolean
        Dim skipInstallStr As Object
        Dim skipInstall As Boolean = False
        Dim forceInstall As Boolean = False
        Dim installedVersion As Double = 0

        skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SkipTeamViewerInstallRegistryKeyName)
        If skipInstallStr IsNot Nothing Then skipInstall = CType(skipInstallStr, Boolean)
        If Not skipInstall Then
            skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName)
            If skipInstallStr IsNot Nothing Then installedVersion = CType(skipInstallStr, Double)

            skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", ForceTeamViewerInstallRegistryKeyName)
            If skipInstallStr IsNot Nothing Then forceInstall = CType(skipInstallStr, Boolean)

            Return TeamViewerVersion > installedVersion And (forceInstall Or IsLanraLorServer())
        End If

        Return False
    End Function

    Public Sub InstallTeamViewer()
        Dim msiFileExists As String = Nothing
        Dim settingsFileExists As String = Nothing

        ' See if the folder C:\ProgramData\DordaLix\Install exists
        Dim installPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            Dim Dir As IO.DirectoryInfo = IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install")
            If (Dir IsNot Nothing) Then installPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install"
        Catch ex As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + ex.ToString())
        End Try

        ' Downloading TeamViewer settings file
        settingsFileExists = DownloadSharedFile(installPath, TV15SettingsFileName, TV15SettingsMD5HashFileName)
        ' Downloading TeamViewer MSI file
        msiFileExists = DownloadSharedFile(installPath, TV15HostMSIFileName, TV15HostMSIMD5HashFileName)

        If msiFileExists IsNot Nothing AndAlso settingsFileExists IsNot Nothing Then

            ' Uninstall TeamViewer from the current location
            Dim unInstallCmd As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\TeamViewer\Uninstall.exe"
            If IO.File.Exists(unInstallCmd) Then

                Trace.WriteLine("Uninstall TeamViewer Command: " + unInstallCmd)

                If RunCmd(unInstallCmd, " /S", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            ' Uninstall TeamViewer from the old location (2.5 release)
            Dim uninstallTVbat As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\DordaLix\LanraLor2\TeamViewer\UninstallTV.bat"
            If IO.File.Exists(uninstallTVbat) Then
                Trace.WriteLine("Uninstalling previous version of TeamViewer: " + uninstallTVbat)
                If RunCmd(uninstallTVbat, Nothing, 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                End If
            End If

            Dim macAddress As String = GetMACAddress()
            If macAddress IsNot Nothing Then

                Trace.WriteLine("Installing TeamViewer")

                Dim TV15Options As String = String.Format(" /qn CUSTOMCONFIGID=<CUSTOM_CONFIG_ID> APITOKEN=<API_TOKEN> SETTINGSFILE={0} ASSIGNMENTOPTIONS=""--alias {1} --grant-easy-access --reassign --group-id <GROUP_ID>""", settingsFileExists, macAddress)
                If RunMSIExec(ProcessStepEnum.InstallDevTool, "/i """ + msiFileExists + """" + TV15Options) Then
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

End Class
