' Installer wizard steps that decide which prerequisites and remote-support tools a machine needs,
' fetch their installers, run them through Windows command-line tools and record the outcome in
' the registry. Most install steps follow one path: a check method reads registry values, then the
' install method picks a download folder, calls DownloadSharedFile, which goes through
' DownloadFile, and hands the returned path to RunCmd, RunMSIExec or RunCmdUsingShellExecute.
' DownloadFile either takes the file from LocalInstallPath when LocalInstall is set, or fetches an
' MD5 text from cloud storage and only returns a file that matches it. Shared form state includes
' InstallWarnings, which several steps set on failure, along with InstallPath and the
' installed-version values under the product's registry key that the check methods compare
' against. The remaining methods wrap sc, regsvr32, pnputil, DISM, appcmd and the ASP.NET tools,
' and they copy files and write the uninstall entry.
#Region " Imports "

Imports Install.Support
Imports System.Configuration

Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Diagnostics
Imports System.ServiceProcess

Imports Install.LanraLor.Install.SyncTime
Imports Install.My

Imports System.Net.NetworkInformation
Imports System.Xml


#End Region

Partial Public Class Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the relay XML in the shared data folder holds at least one device element.
    ''' The loop body returns on the first element it sees, so the loop acts as a "has any" test. A
    ''' missing file gives False, and so does XML that cannot be loaded; in that case the exception
    ''' is logged instead of thrown.
    ''' </summary>
    Private Function IsAlexaEnabledInPubNubXml() As Boolean
        Try
            Dim pubNubRelayXML As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\PubNubRelay.xml"
            If File.Exists(pubNubRelayXML) Then
                Dim xmldoc As New XmlDocument
                xmldoc.Load(pubNubRelayXML)
                ' GetElementsByTagName searches the whole document at any depth, so a matching
                ' element anywhere in the file counts.
                For Each alexaDevice As XmlElement In xmldoc.GetElementsByTagName("AlexaDevice")
                    Return True
                Next
            End If
        Catch e As Exception
            Trace.WriteLine("Exception parsing PubNubRelay.xml file: " & e.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Fallback check that scans every file in the shared Log folder whose name starts with the
    ''' relay log name, which includes copies with suffixes after ".log". It stops at the first file
    ''' where CheckPubNubLogFile finds the subscribe-callback line. A missing Log folder gives
    ''' False.
    ''' </summary>
    Private Function IsAlexaEnabledInPubNubLogs() As Boolean
        Dim logFolder As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Log"
        If IO.Directory.Exists(logFolder) Then
            ' GetFiles returns names in no guaranteed order, but any single matching file is
            ' enough for the result.
            For Each logFileName As String In IO.Directory.GetFiles(logFolder, "PubNubRelay.log*")
                If CheckPubNubLogFile(logFileName) Then Return True
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reads the log one line at a time, so memory use does not grow with the size of the file.
    ''' Returns True on the first line that contains the listener's subscribe-callback marker. Any
    ''' exception while opening or reading the file is logged and gives False, which lets
    ''' IsAlexaEnabledInPubNubLogs move on to the next file.
    ''' </summary>
    Private Function CheckPubNubLogFile(ByVal logFile As String) As Boolean
        Try
            Using reader As StreamReader = IO.File.OpenText(logFile)
                While Not reader.EndOfStream
                    Dim line As String = reader.ReadLine()
                    ' This is an ordinal, case-sensitive substring test that can match anywhere in
                    ' the line, so the marker text must match the log output exactly, including
                    ' the opening bracket.
                    If line.Contains("LanraLor.PubNubRelay.Core.PubNubListener - SubscribeCallback: [") Then Return True
                End While
            End Using
        Catch ex As Exception
            Trace.WriteLine("Exception parsing " + logFile + ": " + ex.ToString())
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Automatic makes the relay service start with Windows. Manual keeps it registered but leaves
    ''' it stopped until something starts it.
    ''' </summary>
    Public Sub ConfigurePubNubRelayService(ByVal isAlexaEnabled As Boolean)
        If (isAlexaEnabled) Then
            HelperFunctions.ChangeServicesStartMode(pubNubRelaySvcName, ServiceStartMode.Automatic)
        Else
            HelperFunctions.ChangeServicesStartMode(pubNubRelaySvcName, ServiceStartMode.Manual)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when Windows reports version 10.0 build 16299 and the update build
    ''' revision is below 248. For example, UBR 192 on build 16299 gives True, while UBR 248 or
    ''' higher gives False. Any other build, or an unreadable revision (-1), gives False.
    ''' </summary>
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

    ''' <summary>
    ''' Reads UBR, the update build revision, from the CurrentVersion key. CType to String turns a
    ''' numeric registry value into its digit text so TryParse can read it back. A missing value
    ''' becomes Nothing, which TryParse rejects, so the method then returns -1.
    ''' </summary>
    Public Function GetWindowsOSRevision() As Integer
        Dim revision As Integer
        Dim rev As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "UBR")

        If Int32.TryParse(CType(rev, String), revision) Then
            Return revision
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Returns the local path of the verified patch, or Nothing when it could not be fetched.
    ''' RunWin10Patch treats Nothing as a failed download.
    ''' </summary>
    Public Function DownloadWin10Patch() As String
        Dim installPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            ' CreateDirectory returns the existing folder if it is already there. Repeated runs
            ' therefore reuse the same folder, and the hash check in DownloadFile can skip a
            ' download that already matches. If the folder cannot be created, the user's temp
            ' folder from the line above is kept.
            Dim Dir As IO.DirectoryInfo = IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install")
            If (Dir IsNot Nothing) Then installPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install"
        Catch ex As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + ex.ToString())
        End Try

        ' The x64 and x86 packages are separate files with separate hash files, chosen by
        ' PlatformType.
        If HelperFunctions.PlatformType = HelperFunctions.PlatformTypeEnum.x64 Then
            Return DownloadSharedFile(installPath, Win10x64PatchFileName, Win10x64PatchMD5HashFileName)
        Else
            Return DownloadSharedFile(installPath, Win10PatchFileName, Win10PatchMD5HashFileName)
        End If
    End Function

    ''' <summary>
    ''' Sets the start modes of three services (BITS automatic, TrustedInstaller on demand, Windows
    ''' Update automatic and started), then runs wusa quietly with no restart and waits up to 600
    ''' seconds. Failures in the service steps are only logged. The result is True only when wusa
    ''' exits with 0, and a Nothing msuFile is logged as a failed download.
    ''' </summary>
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
            ' The leading space is required because param is appended straight after the closing
            ' quote of the package path.
            Dim param As String = " /quiet /norestart"

            ' Quoting the .msu path keeps a path that contains spaces as a single argument for
            ' wusa.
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

    ''' <summary>
    ''' Only Windows 6.1 (Windows 7) is considered. There, the result is True when the release value
    ''' is missing, is not a number, or is below MinimumDotNetRelease. Any other OS version gives
    ''' False, and so does a registry exception.
    ''' </summary>
    Public Function InstallLatestDotNetVersionRequired() As Boolean
        Try
            'make sure we are running windows 7
            If Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor = 1 Then

                Dim updateRequired As Boolean = True
                Dim releaseNumObject As Object = HelperFunctions.GetSoftwareRegistryKeyValue(DotNetV4VersionRegKey, DotNetReleaseRegName)
                If (releaseNumObject IsNot Nothing) Then
                    Dim releaseNum As Long = 0
                    ' The release value is converted to text and parsed as Long, so numeric and
                    ' string registry data are both accepted.
                    If (Int64.TryParse(CType(releaseNumObject, String), releaseNum)) Then
                        Return releaseNum < MinimumDotNetRelease
                    End If
                End If

                ' Reached only when the release value could not be read as a number, so an update
                ' is then assumed to be needed.
                Trace.WriteLine("Update .Net Framework Required: " & updateRequired)
                Return updateRequired
            End If
        Catch ex As Exception
            Trace.WriteLine("Failed to get the .Net Framework version from the registry " + ex.ToString())
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Downloads the offline framework installer from the shared prefix and runs it through the
    ''' shell, waiting for it to finish. Success sets InstallWarnings because a restart is still
    ''' pending. A failed download or a non-zero exit returns False without setting the flag.
    ''' </summary>
    Public Function InstallLatestDotNet() As Boolean
        Dim bSuccess As Boolean
        Dim installPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            Dim Dir As IO.DirectoryInfo = IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install")
            If (Dir IsNot Nothing) Then installPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install"
        Catch ex As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + ex.ToString())
        End Try

        ' The installer and hash file names are fixed here rather than taken from settings, and
        ' both are fetched from the shared prefix.
        Dim dotNetExe As String = DownloadSharedFile(installPath, "NDP472-KB4054530-x86-x64-AllOS-ENU.exe", "NDP472-KB4054530-x86-x64-AllOS-ENU.md5")
        If dotNetExe IsNot Nothing Then
            ' Command line option:  /q suppresses any UI during the installation so that it runs silently with no user interaction; 
            ' /norestart prevents the installer from restarting the computer       
            Dim param As String = "/q /norestart"

            ' The third argument makes RunCmdUsingShellExecute wait, so the exit code decides
            ' success.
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

    ''' <summary>
    ''' Returns False when the skip flag in the product key is set. Otherwise it loads the recorded
    ''' installed version into splashtopInstalledVersion and returns True when no version is known
    ''' or SplashtopVersion compares greater. The field is only assigned when the registry value
    ''' exists, so a value set by an earlier call is kept.
    ''' </summary>
    Public Function IsSplashtopUpdateRequired() As Boolean
        Dim skipInstallStr As Object
        Dim skipInstall As Boolean = False

        ' Get the flag indicating if we should skip the splashtop installation, default is false
        skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SkipRemoteAccessInstallRegistryKeyName)
        ' CType converts registry text such as "True" or "False", or a number, to Boolean. Text
        ' that is neither throws, and nothing in this method catches it.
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

    ''' <summary>
    ''' Downloads and runs the remote-access installer, whose own failure is only logged. It then
    ''' waits for the installer's cloud computer name to appear in the registry and overwrites it
    ''' with this machine's MAC. After that it restarts the service, records the installed version
    ''' and MAC, and removes the older remote-support tool. Returns True only when all of those
    ''' steps were reached. A failed download sets InstallWarnings, while later failures return
    ''' False without setting it.
    ''' </summary>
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

            ' Make sure registry has been updated before we try to get the cloud id number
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
                    ' The MAC address replaces the installer's cloud name. The service is stopped
                    ' and started only after this write, so it starts again with the MAC-based
                    ' name already in place.
                    HelperFunctions.SaveSoftwareRegistryKeyValue(SplashtopRegistryKey, SplashtopRegistryCloudComputerName, macAddress)

                    HelperFunctions.StopService(SplashtopServiceName, SplashtopServiceExeName)
                    StartService(SplashtopServiceName, SplashtopServiceDisplayName)
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SplashtopRegistryKeyName, SplashtopVersion)

                    ' Setting this for backward compatibility.  In the future we will use TeamViewerMAC to replace this.
                    HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerMACRegistryKeyName, macAddress)
                    Trace.WriteLine("Successfully installed Splashtop Remote Acess software")

                    ' The older tool is removed only after the new one is set up and recorded. The
                    ' result of the removal does not affect bSuccess.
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

    ''' <summary>
    ''' Acts only when a version of the older tool is recorded in the product key. It tries the
    ''' uninstaller in Program Files, then the batch file from the older product folder. Returns
    ''' True if either one exits with 0. The recorded version is overwritten with Nothing whether or
    ''' not either uninstaller succeeded.
    ''' </summary>
    Public Function RemoveTeamViewer() As Boolean
        Dim bSuccess As Boolean
        'remove TeamViewer if it has been previously installed
        Dim installedVersion As Object = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName)
        If installedVersion IsNot Nothing Then

            Trace.WriteLine("Uninstalling TeamViewer")

            'uninstall TeamViewer if a previous version has been installed
            ' Uninstall TeamViewer from the current location
            Dim unInstallCmd As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\TeamViewer\Uninstall.exe"
            If IO.File.Exists(unInstallCmd) Then

                Trace.WriteLine("Uninstall TeamViewer Command: " + unInstallCmd)

                If RunCmd(unInstallCmd, " /S", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                    bSuccess = True
                End If
            End If

            ' Uninstall TeamViewer from the old location (2.5 release)
            Dim uninstallTVbat As String = My.Computer.FileSystem.SpecialDirectories.ProgramFiles + "\DordaLix\LanraLor2\TeamViewer\UninstallTV.bat"
            If IO.File.Exists(uninstallTVbat) Then
                Trace.WriteLine("Uninstalling previous version of TeamViewer: " + uninstallTVbat)
                ' The batch file runs through cmd /c with its path quoted, so the command
                ' interpreter executes it even when the path contains spaces.
                If RunCmd("cmd.exe", "/c """ + uninstallTVbat + """", 300) Then
                    Trace.WriteLine("Previous version of TeamViewer was uninstalled")
                    bSuccess = True
                End If
            End If

            HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName, Nothing)
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Puts a dash between each pair of characters. For example, "001A2B3C4D5E" becomes
    ''' "00-1A-2B-3C-4D-5E", which matches PhysicalAddress.ToString output of uppercase hex without
    ''' separators. An empty string gives an empty result, and Nothing gives Nothing.
    ''' </summary>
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

    ''' <summary>
    ''' Finds the adapter that owns the IPv4 address returned by GetServerIPAddress by comparing it
    ''' with every unicast address of every adapter, then returns that adapter's formatted MAC.
    ''' Returns Nothing when there is no IPv4 address, when no adapter matches, or when an exception
    ''' occurs. Which adapter wins therefore depends on the order of the DNS results.
    ''' </summary>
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
        ' An empty host name makes Dns.GetHostAddresses resolve the local machine's own addresses.
        Dim ips() As IPAddress = Dns.GetHostAddresses("")

        If ips IsNot Nothing Then
            For i As Integer = 0 To ips.Length() - 1
                ' IPv6 addresses are skipped, and the first InterNetwork (IPv4) entry is returned.
                If ips(i).AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    Return ips(i)
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the key "&lt;prefix&gt;/&lt;baseFileName&gt;.md5". The prefix is the
    ''' DownloadAWSPreFix app setting when present, otherwise the default release prefix. For
    ''' example, base "Setup" with no setting gives "applications/release5/Setup.md5".
    ''' </summary>
    Private Function DownloadMD5File(ByVal baseFileName As String) As String
        Dim prefix As String = "applications/release5"

        If ConfigurationManager.AppSettings("DownloadAWSPreFix") IsNot Nothing Then
            prefix = ConfigurationManager.AppSettings("DownloadAWSPreFix")
        End If

        Return DownloadStringFromCloud(BucketName, prefix + "/" + baseFileName + ".md5")
    End Function

    ''' <summary>
    ''' Writes the downloaded hash text into a value named "md5_" followed by the base name, so
    ''' "Setup" is stored as "md5_Setup". When no hash comes back, the existing value is left
    ''' untouched. Exceptions are logged and never reach the caller.
    ''' </summary>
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

    ''' <summary>
    ''' Shared files always come from the fixed shared prefix, whatever the configuration says.
    ''' </summary>
    Private Function DownloadSharedFile(ByVal installPath As String, ByVal fileName As String, ByVal md5HashFileName As String) As String
        Return DownloadFile(installPath, True, fileName, md5HashFileName)
    End Function

    ''' <summary>
    ''' App files come from the release prefix, which the DownloadAWSPreFix setting can override.
    ''' </summary>
    Private Function DownloadAppFile(ByVal installPath As String, ByVal fileName As String, ByVal md5HashFileName As String) As String
        Return DownloadFile(installPath, False, fileName, md5HashFileName)
    End Function

    ''' <summary>
    ''' With LocalInstall set, returns the file from LocalInstallPath as it is, without a hash
    ''' check, or Nothing if it is absent. Otherwise it fetches the hash text first and reuses a
    ''' copy already in installPath when that copy matches. If not, it downloads the file and checks
    ''' it again. For example, a shared "x.exe" comes from key "applications/shared/x.exe" and is
    ''' saved as "&lt;installPath&gt;\x.exe". Every failure path returns Nothing.
    ''' </summary>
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
            Dim fullPath As String = installPath + "\" + fileName
            Dim md5Hash As String = DownloadStringFromCloud(BucketName, prefix + "/" + md5HashFileName)
            ' Checking before downloading lets a large installer left from an earlier run be
            ' reused, but only when it matches the current hash.
            If (HelperFunctions.DidVerifyFileUsingMD5Hash(fullPath, md5Hash)) Then
                Trace.WriteLine(String.Format("File {0}: Is already downloaded", fullPath))
                Return fullPath
            Else
                Trace.WriteLine("Downloading: " + BucketName + ":" + prefix + "/" + fileName)
                If DownloadFileFromCloud(BucketName, prefix + "/" + fileName, fullPath) Then
                    ' The same hash text is used before and after the download, so the new file is
                    ' checked against the hash fetched at the start of this call.
                    If HelperFunctions.DidVerifyFileUsingMD5Hash(fullPath, md5Hash) Then
                        Trace.WriteLine(String.Format("Successfully downloaded file: {0}", fullPath))
                        Return fullPath
                    Else
                        Trace.WriteLine(String.Format("Downloaded file does not match its md5 hash: {0}", fullPath))
                        Try
                            ' A file that fails the hash check is deleted. If the delete fails,
                            ' that is only logged, and Nothing is still returned.
                            IO.File.Delete(fullPath)
                        Catch ex As Exception
                            Trace.WriteLine("Unable to delete file " + fullPath + ": " + ex.ToString())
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
        ' The computer name is lowercased before comparing, so the match ignores case. Or
        ' evaluates both comparisons, which gives the same result here as OrElse.
        Dim pcName As String = My.Computer.Name.ToLower
        Return pcName = "musicbox" Or pcName = "casaserver"
    End Function

    ''' <summary>
    ''' Returns False when the skip flag is set. Otherwise it compares TeamViewerVersion with the
    ''' recorded version read as a Double, and also requires either the force flag or a matching
    ''' server name. A missing version stays 0, so any positive TeamViewerVersion counts as newer. A
    ''' machine with another name and no force flag gets False even when the tool is out of date.
    ''' </summary>
    Public Function IsTeamViewerUpdateRequired() As Boolean
        Dim skipInstallStr As Object
        Dim skipInstall As Boolean = False
        Dim forceInstall As Boolean = False
        Dim installedVersion As Double = 0

        'skip installing and updating TeamViewer during the installation task
        skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", SkipTeamViewerInstallRegistryKeyName)
        If skipInstallStr IsNot Nothing Then skipInstall = CType(skipInstallStr, Boolean)
        If Not skipInstall Then
            skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", TeamViewerRegistryKeyName)
            If skipInstallStr IsNot Nothing Then installedVersion = CType(skipInstallStr, Double)

            'this is a registry tweak that enables all clients to install and update TeamViewer, this will force installing TeamViewer on client that is not a casaserver or musicbox
            skipInstallStr = HelperFunctions.GetSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", ForceTeamViewerInstallRegistryKeyName)
            If skipInstallStr IsNot Nothing Then forceInstall = CType(skipInstallStr, Boolean)

            ' And and Or are not short-circuit operators, so IsLanraLorServer runs even when
            ' forceInstall is True. With Boolean operands the result equals AndAlso and OrElse.
            Return TeamViewerVersion > installedVersion And (forceInstall Or IsLanraLorServer())
        End If

        Return False
    End Function

    ''' <summary>
    ''' Both the settings file and the MSI must download, otherwise InstallWarnings is set and
    ''' nothing else happens. Next it runs both known uninstallers, whose results are only logged,
    ''' and reads the MAC address. It then installs the MSI with the settings file and the MAC as
    ''' the host alias. On success it records the version and MAC. A failed MSI run sets
    ''' InstallWarnings, while a missing MAC is only logged.
    ''' </summary>
    Public Sub InstallTeamViewer()
        Dim msiFile As String = Nothing
        Dim settingsFile As String = Nothing

        ' See if the folder C:\ProgramData\DordaLix\Install exists
        Dim installPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
        Try
            Dim Dir As IO.DirectoryInfo = IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install")
            If (Dir IsNot Nothing) Then installPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData + "\Install"
        Catch ex As Exception
            Trace.WriteLine("Unable to create installation folder in All Users folder: " + ex.ToString())
        End Try

        ' Downloading TeamViewer settings file
        settingsFile = DownloadSharedFile(installPath, TV15SettingsFileName, TV15SettingsMD5HashFileName)
        ' Downloading TeamViewer MSI file
        msiFile = DownloadSharedFile(installPath, TV15HostMSIFileName, TV15HostMSIMD5HashFileName)

        If msiFile IsNot Nothing AndAlso settingsFile IsNot Nothing Then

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
                Dim TV15Options As String = String.Format(" /qn CUSTOMCONFIGID=<CUSTOM_CONFIG_ID> APITOKEN=<API_TOKEN> SETTINGSFILE={0} ASSIGNMENTOPTIONS=""--alias {1} --grant-easy-access --reassign --group-id <GROUP_ID>""", settingsFile, macAddress)
                If RunMSIExec(ProcessStepEnum.InstallDevTool, "/i """ + msiFile + """" + TV15Options) Then
                    ' The version is stored as text through Convert.ToString, and
                    ' IsTeamViewerUpdateRequired reads it back with CType to Double.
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

    '------------------------------------------------------------------------------------------
    ' Running the Windows tools
    '------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Runs fileName with arguments and waits up to timeoutSeconds; True when it exits with 0.
    ''' </summary>
    Public Function RunCmd(ByVal fileName As String, ByVal arguments As String, ByVal timeoutSeconds As Integer) As Boolean
        ' Any exit code other than 0 counts as failure, including 3010, which RunMSIExec and
        ' RunDriverInstall accept.
        Return HelperFunctions.RunProcess(fileName, arguments, timeoutSeconds) = 0
    End Function

    ''' <summary>
    ''' Starts fileName through the shell; when wait is True, waits for it and tells whether it
    ''' exited with 0.
    ''' </summary>
    Public Function RunCmdUsingShellExecute(ByVal fileName As String, ByVal arguments As String, ByVal wait As Boolean) As Boolean
        Try
            Trace.WriteLine("Shell execute: " & fileName & " " & arguments)
            ' When wait is False, the method returns True as soon as the process starts. A missing
            ' file or a refused start throws, and the catch turns that into False.
            Using proc As Process = Process.Start(New ProcessStartInfo(fileName, arguments) With {.UseShellExecute = True})
                If Not wait Then Return True
                proc.WaitForExit()
                Return proc.ExitCode = 0
            End Using
        Catch ex As Exception
            Trace.WriteLine("Unable to start " & fileName & ": " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs msiexec with arguments, moving the step's progress while it runs; True on success
    ''' (3010: success, restart required).
    ''' </summary>
    Public Function RunMSIExec(ByVal processStep As ProcessStepEnum, ByVal arguments As String) As Boolean
        ' msiexec runs on a thread-pool task while this thread polls every 100 ms. Each poll adds
        ' one percent, capped at 95, so the bar reaches 95 after about 9.5 seconds and stays there
        ' until msiexec ends. The bar then jumps to 100. RunProcess is given a limit of 1800
        ' seconds.
        Dim msiexecRun As Task(Of Integer) = Task.Run(Function() HelperFunctions.RunProcess("msiexec.exe", arguments, 1800))
        Dim percent As Integer = 0
        While Not msiexecRun.Wait(100)
            percent = Math.Min(percent + 1, 95)
            ProgressBarUpdate(processStep, percent)
        End While
        ProgressBarUpdate(processStep, 100)
        ' Result is read only after the loop, when the task has finished, so it does not block at
        ' this point.
        Return msiexecRun.Result = 0 OrElse msiexecRun.Result = 3010
    End Function

    ''' <summary>
    ''' Sets a service's start mode with sc; startMode is sc's word: auto, demand or disabled.
    ''' </summary>
    Public Function ChangeServiceStartMode(ByVal serviceName As String, ByVal startMode As String) As Boolean
        ' The space after "start=" is part of sc's syntax. The service name is quoted so that
        ' names with spaces stay one argument.
        Return RunCmd("sc.exe", "config """ & serviceName & """ start= " & startMode, 60)
    End Function

    Public Sub StartService(ByVal serviceName As String, ByVal displayName As String)
        ' If(displayName, serviceName) logs the service name when the display name is Nothing,
        ' which is what RunWin10Patch passes.
        If RunCmd("sc.exe", "start """ & serviceName & """", 60) Then
            Trace.WriteLine("Started service " & If(displayName, serviceName))
        Else
            Trace.WriteLine("Failed to start service " & If(displayName, serviceName))
        End If
    End Sub

    Public Sub UnRegisterService(ByVal serviceName As String)
        ' The outcome is only logged, so callers cannot tell whether the service was removed.
        If RunCmd("sc.exe", "delete """ & serviceName & """", 60) Then
            Trace.WriteLine("Removed service " & serviceName)
        Else
            Trace.WriteLine("Failed to remove service " & serviceName)
        End If
    End Sub

    Public Sub KillProcess(ByVal processName As String)
        HelperFunctions.KillProcesses(processName)
    End Sub

    '------------------------------------------------------------------------------------------
    ' Installed files
    '------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Copies the files of sourceFolder that match pattern into destFolder, overwriting.
    ''' </summary>
    Public Sub CopyFiles(ByVal sourceFolder As String, ByVal pattern As String, ByVal destFolder As String)
        ' A missing source folder returns silently. Any copy error ends the loop at that file, so
        ' the remaining files are skipped and a single message is logged.
        If Not Directory.Exists(sourceFolder) Then Return
        Try
            Directory.CreateDirectory(destFolder)
            For Each sourceFile As String In Directory.GetFiles(sourceFolder, pattern)
                ' Only the file name is kept, so files land directly in destFolder and same-named
                ' files are overwritten.
                File.Copy(sourceFile, Path.Combine(destFolder, Path.GetFileName(sourceFile)), True)
            Next
        Catch ex As Exception
            Trace.WriteLine("Unable to copy " & sourceFolder & "\" & pattern & " to " & destFolder & ": " & ex.Message)
        End Try
    End Sub

    Public Sub CopyFile(ByVal sourceFile As String, ByVal destFile As String, ByVal overwrite As Boolean)
        ' Returns without copying when the source is missing, or when the destination exists and
        ' overwrite is False. In that second case File.Copy would otherwise throw and log an
        ' error.
        If Not File.Exists(sourceFile) OrElse (File.Exists(destFile) AndAlso Not overwrite) Then Return
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(destFile))
            File.Copy(sourceFile, destFile, overwrite)
        Catch ex As Exception
            Trace.WriteLine("Unable to copy " & sourceFile & " to " & destFile & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the control modules of the Templates folder that the shared data folder lacks; returns
    ''' how many were copied.
    ''' </summary>
    Public Function CreateControlModulesFromTemplates() As Integer
        ' Modules already in the shared folder are never overwritten, so only missing ones come
        ' from the templates. For example, three templates with one already present returns 2.
        ' Exceptions are not caught here and reach the caller.
        Dim templates As String = InstallPath & "\ControlModules\Templates"
        Dim controlModules As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ControlModules"
        Dim count As Integer = 0
        If Directory.Exists(templates) Then
            Directory.CreateDirectory(controlModules)
            For Each template As String In Directory.GetFiles(templates)
                Dim controlModule As String = Path.Combine(controlModules, Path.GetFileName(template))
                If Not File.Exists(controlModule) Then
                    File.Copy(template, controlModule)
                    count += 1
                End If
            Next
        End If
        Return count
    End Function

    ''' <summary>
    ''' Deletes the ASP.NET temporary files of a web application so that it is compiled anew.
    ''' </summary>
    Public Sub ClearAspNetTempFolder(ByVal appName As String)
        ' GetRuntimeDirectory is the framework folder of the running CLR, so this clears
        ' "Temporary ASP.NET Files\<appName>" under that framework version. The delete is
        ' recursive, and a file still in use makes it throw, which is logged.
        Dim tempFolder As String = Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "Temporary ASP.NET Files", appName)
        Try
            If Directory.Exists(tempFolder) Then Directory.Delete(tempFolder, True)
        Catch ex As Exception
            Trace.WriteLine("Unable to clear " & tempFolder & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Puts the services' log4net configuration into the shared data folder unless one is there.
    ''' </summary>
    Public Sub SetupLog4NetConfig()
        ' The Log folder is created first. CopyFile is called with overwrite False, so a config
        ' already in the shared folder is kept.
        Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log")
        CopyFile(InstallPath & "\log4net.config", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\log4net.config", False)
    End Sub

    '------------------------------------------------------------------------------------------
    ' Libraries and drivers
    '------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Runs the VC++ library installers found in installFolder (or the local install folder) and
    ''' registers the ATL library; the 2015-2022 one only when VCLibsVersion is not recorded yet.
    ''' </summary>
    Public Sub RunVCRedistAndRegDll(ByVal installFolder As String)
        ' LocalInstall replaces the folder argument with LocalInstallPath. Equals compares the
        ' recorded value with VCLibsVersion, so a missing value reads as not installed.
        Dim folder As String = If(LocalInstall, LocalInstallPath, installFolder)
        Dim vcLibsInstalled As Boolean = VCLibsVersion.Equals(HelperFunctions.GetSoftwareRegistryKeyValue(LanraLorRegistryKey, VCLibsVersionKeyName))
        ' Each entry holds an installer file name and its silent switches. The newest installer
        ' uses a different switch syntax from the older two.
        For Each setup As String() In {New String() {"vcredist_x86.exe", "/q"}, New String() {"vcredist_x86_2010.exe", "/q /norestart"}, New String() {"vcredist_x86_2022.exe", "/install /quiet /norestart"}}
            Dim setupFile As String = folder & "\" & setup(0)
            ' The newest installer is skipped once its version has been recorded, so later runs
            ' only repeat the older two.
            If setup(0) = "vcredist_x86_2022.exe" AndAlso vcLibsInstalled Then Continue For
            ' AndAlso stops at the first False, so missing files are skipped silently. The run
            ' comes before the name test, so every present installer runs, but only the newest
            ' one's success is recorded. The exit codes of the older installers are otherwise
            ' ignored.
            If File.Exists(setupFile) AndAlso RunCmd(setupFile, setup(1), 600) AndAlso setup(0) = "vcredist_x86_2022.exe" Then
                HelperFunctions.SaveSoftwareRegistryKeyValue(LanraLorRegistryKey, VCLibsVersionKeyName, VCLibsVersion)
            End If
        Next
        ' Registered whatever the installers returned, and the result is not checked.
        RunCmd("regsvr32.exe", "/s atl.dll", 60)
    End Sub

    Public Sub RegisterLanraLorHwDll()
        ' /s suppresses regsvr32's message boxes. The DLL path is quoted in case InstallPath
        ' contains spaces.
        If RunCmd("regsvr32.exe", "/s """ & InstallPath & "\LanraLorHw.dll""", 60) Then
            Trace.WriteLine("Registered LanraLorHw.dll")
        Else
            Trace.WriteLine("Failed to register LanraLorHw.dll")
        End If
    End Sub

    ''' <summary>
    ''' Adds and installs the drivers of an INF folder below the install folder with pnputil; True on
    ''' success (259: no device plugged in for them; 3010: restart required).
    ''' </summary>
    Public Function RunDriverInstall(ByVal infFolder As String) As Boolean
        ' For example, infFolder "Drivers" gives "<InstallPath>\Drivers\*.inf", so every INF in
        ' that folder is added and installed in one pnputil call.
        Dim exitCode As Integer = HelperFunctions.RunProcess("pnputil.exe", "/add-driver """ & InstallPath & "\" & infFolder & "\*.inf"" /install", 300)
        Return exitCode = 0 OrElse exitCode = 259 OrElse exitCode = 3010
    End Function

    '------------------------------------------------------------------------------------------
    ' IIS
    '------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Enables Windows features, with the parent features they need, through DISM; True when all of
    ''' them were enabled (3010: restart required).
    ''' </summary>
    Public Function InstallFeature(ByVal features As List(Of String)) As Boolean
        ' Every feature goes into one DISM call. For example, {"A","B"} appends " /featurename:A
        ' /featurename:B". A single failing feature therefore fails the whole result. DISM is
        ' given up to 1800 seconds.
        Dim arguments As String = "/online /enable-feature /all /norestart /quiet"
        For Each feature As String In features
            arguments &= " /featurename:" & feature
        Next
        Dim exitCode As Integer = HelperFunctions.RunProcess("dism.exe", arguments, 1800)
        Return exitCode = 0 OrElse exitCode = 3010
    End Function

    ''' <summary>
    ''' Adds the .json and .otf MIME types to IIS's staticContent section when it lacks them.
    ''' </summary>
    Public Sub CheckIISForJsonAndOtfMimeTypes()
        ' Reads appcmd's XML dump of the staticContent section using
        ' GetIISStaticContentSectionArgument, then adds only the missing MIME maps. Any failure to
        ' start appcmd or to parse its output returns without changing IIS.
        Dim appCmd As String = Environment.SystemDirectory & "\inetsrv\appcmd.exe"
        Dim section As New Xml.XmlDocument
        Try
            Dim proc As Process = Process.Start(New ProcessStartInfo(appCmd.Replace("\"c, Path.DirectorySeparatorChar), GetIISStaticContentSectionArgument) With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True})
            ' Output is redirected so it can be parsed. ReadToEnd comes before WaitForExit so that
            ' a full output buffer cannot stall the child process.
            section.LoadXml(proc.StandardOutput.ReadToEnd())
            proc.WaitForExit()
        Catch ex As Exception
            Trace.WriteLine("Unable to read IIS's staticContent section: " & ex.Message)
            Return
        End Try
        For Each mimeType As String() In {New String() {".json", SetJsonMimeTypeArgument}, New String() {".otf", SetOtfMimeTypeArgument}}
            ' The XPath matches a mimeMap for the extension anywhere in the dump. Only absent
            ' types are added, so rerunning does not try to add them twice.
            If section.SelectSingleNode("//mimeMap[@fileExtension='" & mimeType(0) & "']") Is Nothing Then
                If RunCmd(appCmd, mimeType(1), 60) Then
                    Trace.WriteLine("Added the " & mimeType(0) & " MIME type to IIS")
                Else
                    Trace.WriteLine("Failed to add the " & mimeType(0) & " MIME type to IIS")
                End If
            Else
                Trace.WriteLine("IIS already serves " & mimeType(0) & " files")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the WCF registration tool of .NET 3.0 with arguments.
    ''' </summary>
    Public Function RunServiceModelReg(ByVal arguments As String, ByVal processStep As ProcessStepEnum) As Boolean
        ' Sets progress to 25 before the run and 50 after it. RunASPNet_RegIIS continues at 75 and
        ' 100, so calling the two in this order fills one step's bar. When the v3.0 tool is not at
        ' its framework path, the bare name is left to the system search path.
        ProgressBarUpdate(processStep, 25)
        Dim serviceModelReg As String = Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\Microsoft.NET\Framework\v3.0\Windows Communication Foundation\ServiceModelReg.exe"
        If Not File.Exists(serviceModelReg) Then serviceModelReg = "ServiceModelReg.exe"
        Dim result As Boolean = RunCmd(serviceModelReg, arguments, 600)
        ProgressBarUpdate(processStep, 50)
        Return result
    End Function

    ''' <summary>
    ''' Registers ASP.NET 4 with IIS through aspnet_regiis.
    ''' </summary>
    Public Function RunASPNet_RegIIS(ByVal processStep As ProcessStepEnum) As Boolean
        ProgressBarUpdate(processStep, 75)
        ' Uses aspnet_regiis from the running runtime's folder, falling back to the system search
        ' path. -i registers that ASP.NET version with IIS.
        Dim aspNetRegIIS As String = Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "aspnet_regiis.exe")
        If Not File.Exists(aspNetRegIIS) Then aspNetRegIIS = "aspnet_regiis.exe"
        Dim result As Boolean = RunCmd(aspNetRegIIS, "-i", 600)
        ProgressBarUpdate(processStep, 100)
        Return result
    End Function

    '------------------------------------------------------------------------------------------
    ' Uninstall entry and shortcuts
    '------------------------------------------------------------------------------------------

    Private Const UninstallEntryKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\LanraLor"

    ''' <summary>
    ''' Copies this installer with its files into the install folder and registers it as the uninstall
    ''' entry, which starts it in uninstall mode.
    ''' </summary>
    Public Sub CreateUninstallApp()
        ' Copying is skipped when the installer already runs from InstallPath\Install, compared as
        ' full paths ignoring case, which avoids copying the folder onto itself. The
        ' UninstallString quotes the exe path and adds /uninstall. An exception logs the failure
        ' and can leave only some of the values written.
        Try
            Dim uninstallFolder As String = InstallPath & "\Install"
            Dim uninstallExe As String = uninstallFolder & "\" & Path.GetFileName(Windows.Forms.Application.ExecutablePath)
            If Not String.Equals(Path.GetFullPath(Windows.Forms.Application.StartupPath), Path.GetFullPath(uninstallFolder), StringComparison.OrdinalIgnoreCase) Then
                My.Computer.FileSystem.CopyDirectory(Windows.Forms.Application.StartupPath, uninstallFolder, True)
            End If
            HelperFunctions.SaveSoftwareRegistryKeyValue(UninstallEntryKey, "DisplayName", "LanraLor")
            HelperFunctions.SaveSoftwareRegistryKeyValue(UninstallEntryKey, "DisplayVersion", Windows.Forms.Application.ProductVersion)
            HelperFunctions.SaveSoftwareRegistryKeyValue(UninstallEntryKey, "Publisher", "DordaLix")
            HelperFunctions.SaveSoftwareRegistryKeyValue(UninstallEntryKey, "UninstallString", """" & uninstallExe & """ /uninstall")
            Trace.WriteLine("Created the uninstall entry: " & uninstallExe & " /uninstall")
        Catch ex As Exception
            Trace.WriteLine("Failed to create the uninstall entry: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Removes the start menu folder and the uninstall entry of a previous installation.
    ''' </summary>
    Public Sub DeletePreviousShortcuts()
        Try
            ' CommonPrograms is the all-users Start menu Programs folder. Everything sits in one
            ' Try, so if deleting the folder fails, the uninstall values are not cleared.
            Dim programsFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonPrograms) & "\LanraLor"
            If Directory.Exists(programsFolder) Then Directory.Delete(programsFolder, True)
            For Each valueName As String In {"DisplayName", "DisplayVersion", "Publisher", "UninstallString"}
                ' Each uninstall value is written as Nothing, matching the four names
                ' CreateUninstallApp writes.
                HelperFunctions.SaveSoftwareRegistryKeyValue(UninstallEntryKey, valueName, Nothing)
            Next
            Trace.WriteLine("Deleted previous shortcuts and uninstall entry")
        Catch ex As Exception
            Trace.WriteLine("Failed to delete previous shortcuts: " & ex.ToString())
        End Try
    End Sub

End Class
