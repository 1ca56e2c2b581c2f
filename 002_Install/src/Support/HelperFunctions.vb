' Shared helpers for the install wizard: registry, Windows version, appSettings in .config files,
' MD5 checks, services (sc.exe), event log (wevtutil.exe), firewall (netsh.exe) and IIS (IISHelper).
' Failures are traced and reported as False/Nothing.

Imports System.IO
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports System.Xml
Imports Microsoft.Win32

Namespace Support

    Partial Public Class HelperFunctions

        ''' <summary>
        ''' Chosen by PlatformType from whether the operating system is 64-bit, not this process, so
        ''' a 32-bit installer on 64-bit Windows gets x64.
        ''' </summary>
        Public Enum PlatformTypeEnum
            x86
            x64
        End Enum

        ''' <summary>
        ''' OpenFirewallPort2 maps Allow_IN to netsh's dir=in and Allow_OUT to dir=out.
        ''' </summary>
        Public Enum OpenPortDirectionEnum
            Allow_IN
            Allow_OUT
        End Enum

#Region "Platform and Windows version"

        Public Shared Function PlatformType() As PlatformTypeEnum
            Return If(Environment.Is64BitOperatingSystem, PlatformTypeEnum.x64, PlatformTypeEnum.x86)
        End Function

        ''' <summary>
        ''' Each check compares major.minor from WindowsVersion using Version ordering, so 10.0 also
        ''' counts as Windows 8 or greater and 6.3 as Windows 7 or greater.
        ''' </summary>
        Public Shared Function IsWindowsVistaOrGreater() As Boolean
            Return IsWindowsVersionAtLeast(6, 0)
        End Function

        Public Shared Function IsWindows7OrGreater() As Boolean
            Return IsWindowsVersionAtLeast(6, 1)
        End Function

        Public Shared Function IsWindows8OrGreater() As Boolean
            Return IsWindowsVersionAtLeast(6, 2)
        End Function

        Public Shared Function IsWindows10OrGreater() As Boolean
            Return IsWindowsVersionAtLeast(10, 0)
        End Function

        Private Shared Function IsWindowsVersionAtLeast(ByVal major As Integer, ByVal minor As Integer) As Boolean
            Dim osVersion As Version = WindowsVersion()
            ' An unknown version (Nothing) makes the check False instead of throwing on the
            ' comparison.
            Return osVersion IsNot Nothing AndAlso osVersion >= New Version(major, minor)
        End Function

        Public Shared Function IsWinServer2003() As Boolean
            Dim osVersion As Version = WindowsVersion()
            ' Matches version 5.2 alone; unlike IsWinServer2008, no registry check tells server
            ' from client here.
            Return osVersion IsNot Nothing AndAlso osVersion.Major = 5 AndAlso osVersion.Minor = 2
        End Function

        Public Shared Function IsWinServer2008() As Boolean
            Dim osVersion As Version = WindowsVersion()
            ' Vista and Server 2008 both report 6.0, so the registry's InstallationType or
            ' ProductName has to tell them apart.
            If osVersion Is Nothing OrElse osVersion.Major <> 6 OrElse osVersion.Minor <> 0 Then Return False
            Const ntKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion"
            Dim installationType As String = CStr(GetSoftwareRegistryKeyValue(ntKey, "InstallationType"))
            Dim productName As String = CStr(GetSoftwareRegistryKeyValue(ntKey, "ProductName"))
            ' A missing InstallationType is Nothing, which VB's = treats as an empty string, so it
            ' is unequal to "Server" and ProductName decides; that Contains check is
            ' case-sensitive.
            Return installationType = "Server" OrElse (productName IsNot Nothing AndAlso productName.Contains("Server"))
        End Function

        ' Version from the registry (Windows 10+ DWORDs, else "CurrentVersion"), else the OS on Windows; Nothing if unknown.
        Private Shared Function WindowsVersion() As Version
            Const ntKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion"
            Try
                ' These DWORDs exist only from Windows 10 on, where CurrentVersion stays at 6.3,
                ' so they are read first.
                Dim major As Object = GetSoftwareRegistryKeyValue(ntKey, "CurrentMajorVersionNumber")
                Dim minor As Object = GetSoftwareRegistryKeyValue(ntKey, "CurrentMinorVersionNumber")
                If major IsNot Nothing AndAlso minor IsNot Nothing Then Return New Version(CInt(major), CInt(minor))
                Dim current As Version = Nothing
                ' CStr(Nothing) is Nothing, which TryParse rejects, so a missing value falls
                ' through to Environment.OSVersion.
                If Version.TryParse(CStr(GetSoftwareRegistryKeyValue(ntKey, "CurrentVersion")), current) Then Return current
                ' Used only when both registry reads give nothing; on other platforms the result
                ' is Nothing.
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then Return Environment.OSVersion.Version
            Catch ex As Exception
                Trace.WriteLine("Unable to determine the Windows version: " & ex.ToString())
            End Try
            Return Nothing
        End Function

#End Region

#Region "Registry"

        Public Shared Function GetSoftwareRegistryKeyValue(ByVal keyPath As String, ByVal valueName As String) As Object
            Try
                ' keyPath must begin with a full hive name such as HKEY_LOCAL_MACHINE; with
                ' Nothing as the default, a missing key and a missing value both give Nothing, and
                ' a bad hive name throws into the Catch.
                Return Registry.GetValue(keyPath, valueName, Nothing)
            Catch ex As Exception
                Trace.WriteLine("Unable to read registry value " & keyPath & "\" & valueName & ": " & ex.ToString())
                Return Nothing
            End Try
        End Function

        ' A value of Nothing deletes the registry value.
        Public Shared Function SaveSoftwareRegistryKeyValue(ByVal keyPath As String, ByVal valueName As String, ByVal value As Object) As Boolean
            Try
                If value IsNot Nothing Then
                    ' SetValue creates the key when it is missing and picks the registry type from
                    ' the value's .NET type, e.g. Integer as DWORD and String as REG_SZ.
                    Registry.SetValue(keyPath, valueName, value)
                    Return True
                End If

                ' Deleting needs a RegistryKey, so the hive name before the first backslash is
                ' mapped by hand; a path with no backslash makes Substring throw, which the Catch
                ' turns into False.
                Dim separator As Integer = keyPath.IndexOf("\"c)
                Dim root As RegistryKey
                Select Case keyPath.Substring(0, separator).ToUpperInvariant()
                    Case "HKEY_LOCAL_MACHINE"
                        root = Registry.LocalMachine
                    Case "HKEY_CURRENT_USER"
                        root = Registry.CurrentUser
                    Case Else
                        Trace.WriteLine("Unsupported registry hive in " & keyPath)
                        Return False
                End Select

                ' Opened writable; a missing key counts as nothing to delete, and DeleteValue with
                ' False does not throw on a missing value, so both still return True.
                Using key As RegistryKey = root.OpenSubKey(keyPath.Substring(separator + 1), True)
                    If key IsNot Nothing Then key.DeleteValue(valueName, False)
                End Using
                Return True
            Catch ex As Exception
                Trace.WriteLine("Unable to save registry value " & keyPath & "\" & valueName & ": " & ex.ToString())
                Return False
            End Try
        End Function

#End Region

#Region "AppSettings"

        Public Shared Function LoadAppSettings(ByVal configFile As String) As SortedList(Of String, String)
            Try
                ' Nothing rather than an empty list marks a missing or unreadable file, so callers
                ' can tell it from a file without settings.
                If Not File.Exists(configFile) Then Return Nothing
                Dim doc As New XmlDocument()
                Using stream As FileStream = File.OpenRead(configFile)
                    doc.Load(stream)
                End Using

                Dim settings As New SortedList(Of String, String)
                ' //appSettings matches at any depth; when a key appears twice, the later value
                ' wins because the indexer overwrites.
                For Each add As XmlElement In doc.SelectNodes("//appSettings/add")
                    settings(add.GetAttribute("key")) = add.GetAttribute("value")
                Next
                Return settings
            Catch ex As Exception
                Trace.WriteLine("Unable to load appSettings from " & configFile & ": " & ex.ToString())
                Return Nothing
            End Try
        End Function

        Public Shared Sub UpdateAppSettings(ByVal settings As SortedList(Of String, String), ByVal key As String, ByVal value As String)
            ' Does nothing on Nothing, so it can take LoadAppSettings' result directly.
            If settings IsNot Nothing Then settings(key) = value
        End Sub

        ' Writes every setting into the file's appSettings; keys the list lacks stay in the file.
        Public Shared Function UpdateAppSettingsSection(ByVal configFile As String, ByVal settings As SortedList(Of String, String)) As Boolean
            Try
                If settings Is Nothing OrElse Not File.Exists(configFile) Then Return False
                Dim doc As New XmlDocument()
                ' PreserveWhitespace keeps the file's indentation and line breaks when it is
                ' written back.
                doc.PreserveWhitespace = True
                Using stream As FileStream = File.OpenRead(configFile)
                    doc.Load(stream)
                End Using

                Dim appSettings As XmlNode = doc.SelectSingleNode("//appSettings")
                ' A new appSettings element becomes the last child of the root element.
                If appSettings Is Nothing Then appSettings = doc.DocumentElement.AppendChild(doc.CreateElement("appSettings"))

                For Each setting As KeyValuePair(Of String, String) In settings
                    ' Queried again for each setting, so an add created earlier in the loop is
                    ' found; only the first add with an exactly equal, case-sensitive key is
                    ' updated.
                    Dim add As XmlElement = doc.SelectNodes("//appSettings/add").Cast(Of XmlElement)().FirstOrDefault(Function(e) e.GetAttribute("key") = setting.Key)
                    If add Is Nothing Then
                        add = doc.CreateElement("add")
                        add.SetAttribute("key", setting.Key)
                        appSettings.AppendChild(add)
                    End If
                    add.SetAttribute("value", setting.Value)
                Next

                ' The stream that read the file was closed above, so the same path can now be
                ' re-created and written.
                Using stream As FileStream = File.Create(configFile)
                    doc.Save(stream)
                End Using
                Trace.WriteLine("Updated appSettings in " & configFile)
                Return True
            Catch ex As Exception
                Trace.WriteLine("Unable to update appSettings in " & configFile & ": " & ex.ToString())
                Return False
            End Try
        End Function

        ' Secondary's entries overridden by primary's.
        Public Shared Function MergeAppSettings(ByVal primary As SortedList(Of String, String), ByVal secondary As SortedList(Of String, String)) As SortedList(Of String, String)
            ' The copy constructor gives a new list, so neither input changes; e.g. secondary
            ' {A=1, B=2} and primary {B=3} give {A=1, B=3}.
            Dim merged As SortedList(Of String, String) = If(secondary Is Nothing, New SortedList(Of String, String), New SortedList(Of String, String)(secondary))
            If primary IsNot Nothing Then
                For Each setting As KeyValuePair(Of String, String) In primary
                    merged(setting.Key) = setting.Value
                Next
            End If
            Return merged
        End Function

#End Region

#Region "MD5"

        ' md5Hash may hold more after the hash (e.g. "<hash>  <file name>"); only its first token is compared.
        Public Shared Function DidVerifyFileUsingMD5Hash(ByVal filePath As String, ByVal md5Hash As String) As Boolean
            Try
                ' A missing or empty hash fails the check rather than skipping it.
                If String.IsNullOrEmpty(md5Hash) OrElse Not File.Exists(filePath) Then Return False
                ' Splitting on Nothing splits on whitespace, so "abc123  setup.exe" gives
                ' "abc123".
                Dim expected As String = md5Hash.Split(CType(Nothing, Char()), StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
                Dim actual As String
                Using hasher As MD5 = MD5.Create(), stream As FileStream = File.OpenRead(filePath)
                    ' BitConverter gives uppercase pairs joined by dashes; without the dashes 32
                    ' hex digits remain, and the case-insensitive compare lets lowercase hash
                    ' files match.
                    actual = BitConverter.ToString(hasher.ComputeHash(stream)).Replace("-", "")
                End Using

                If String.Equals(actual, expected, StringComparison.OrdinalIgnoreCase) Then Return True
                Trace.WriteLine("MD5 mismatch for " & filePath & ": expected " & expected & ", got " & actual)
            Catch ex As Exception
                Trace.WriteLine("Unable to verify MD5 of " & filePath & ": " & ex.ToString())
            End Try
            Return False
        End Function

#End Region

#Region "Services and event log"

        ' Stops the service (not installed / not started count as stopped) and kills the exe's processes.
        Public Shared Function StopService(ByVal serviceName As String, ByVal exeName As String) As Boolean
            ' sc.exe stop returns once the stop request is sent, not when the service has stopped,
            ' so the process kill below ends what is still running.
            Dim exitCode As Integer = RunProcess("sc.exe", "stop """ & serviceName & """", 60)
            Dim stopped As Boolean = (exitCode = 0 OrElse exitCode = 1060 OrElse exitCode = 1062)
            ' GetProcessesByName needs the name without ".exe"; a Nothing exeName skips the kill,
            ' and a failed kill overrides a good sc.exe result.
            If exeName IsNot Nothing AndAlso Not KillProcesses(Path.GetFileNameWithoutExtension(exeName)) Then stopped = False
            Return stopped
        End Function

        ' Kills every running process of that name (without .exe); False when one of them could not be killed.
        Public Shared Function KillProcesses(ByVal processName As String) As Boolean
            Dim allKilled As Boolean = True
            For Each running As Process In Process.GetProcessesByName(processName)
                Try
                    running.Kill()
                    ' Waits up to 10 seconds for each process; running out of time here is not
                    ' counted as a failure.
                    running.WaitForExit(10000)
                    Trace.WriteLine("Killed " & processName & " (pid " & running.Id & ")")
                Catch ex As Exception
                    Trace.WriteLine("Unable to kill " & processName & ": " & ex.ToString())
                    allKilled = False
                End Try
            Next
            Return allKilled
        End Function

        Public Shared Function StopServices(ByVal disableBonjour As Boolean) As Boolean
            Dim allStopped As Boolean = True
            ' Each service name is also used as its exe name; a failure does not stop the loop, so
            ' every service gets a stop attempt.
            For Each serviceName As String In {"LanraLorSvc", "LanraLor.ZeroConfigHelperSvc", "CasaIndexerSvc", "CasaHDLSvc", "CasaKnxSvc", "CasaPubNubRelayService"}
                If Not StopService(serviceName, serviceName & ".exe") Then allStopped = False
            Next
            ' Bonjour is stopped only when asked, with a process name that differs from its
            ' service name.
            If disableBonjour AndAlso Not StopService("Bonjour Service", "mDNSResponder.exe") Then allStopped = False
            Return allStopped
        End Function

        ''' <summary>
        ''' sc.exe needs the space after "start=" and takes auto, demand or disabled; other
        ''' ServiceStartMode values such as Boot and System are refused before anything runs.
        ''' </summary>
        Public Shared Function ChangeServicesStartMode(ByVal serviceName As String, ByVal mode As ServiceStartMode) As Boolean
            Dim startType As String
            Select Case mode
                Case ServiceStartMode.Automatic
                    startType = "auto"
                Case ServiceStartMode.Manual
                    startType = "demand"
                Case ServiceStartMode.Disabled
                    startType = "disabled"
                Case Else
                    Trace.WriteLine("Unsupported start mode for " & serviceName & ": " & mode.ToString())
                    Return False
            End Select
            Return RunProcess("sc.exe", "config """ & serviceName & """ start= " & startType, 60) = 0
        End Function

        Public Shared Function ChangeApplicationLogOverflowAction(ByVal action As OverflowAction) As Boolean
            ' wevtutil's /rt:true keeps old events when the log is full and false lets them be
            ' overwritten, so every action except OverwriteAsNeeded maps to true.
            Dim retention As String = If(action = OverflowAction.OverwriteAsNeeded, "false", "true")
            Return RunProcess("wevtutil.exe", "sl Application /rt:" & retention, 60) = 0
        End Function

#End Region

#Region "Firewall"

        Public Shared Function OpenFirewallPort2(ByVal name As String, ByVal port As Integer, ByVal isTcp As Boolean, ByVal direction As OpenPortDirectionEnum) As Boolean
            Dim ruleDirection As String = If(direction = OpenPortDirectionEnum.Allow_IN, "in", "out")
            Dim protocol As String = If(isTcp, "TCP", "UDP")
            ' The rule is named by name, and DeleteLanraLorAppAndPorts removes rules only by exact
            ' name.
            Return RunProcess("netsh.exe", "advfirewall firewall add rule name=""" & name & """ dir=" & ruleDirection & " action=allow protocol=" & protocol & " localport=" & port, 60) = 0
        End Function

        ' One inbound allow rule ("LanraLor <exe name>") per .exe under installPath.
        Public Shared Function AddLanraLorAppsToFirewall(ByVal installPath As String) As Boolean
            Try
                If Not Directory.Exists(installPath) Then
                    Trace.WriteLine("No install folder to add to the firewall: " & installPath)
                    Return False
                End If
                Dim allAdded As Boolean = True
                ' Subfolders are searched too, and a failed rule does not stop the rest.
                For Each exe As String In Directory.GetFiles(installPath, "*.exe", SearchOption.AllDirectories)
                    Dim name As String = "LanraLor " & Path.GetFileNameWithoutExtension(exe)
                    ' The program path is quoted so folders containing spaces still work.
                    If RunProcess("netsh.exe", "advfirewall firewall add rule name=""" & name & """ dir=in action=allow program=""" & exe & """", 60) <> 0 Then allAdded = False
                Next
                Return allAdded
            Catch ex As Exception
                Trace.WriteLine("Unable to add LanraLor apps to the firewall: " & ex.ToString())
                Return False
            End Try
        End Function

        ' Deletes the port rules the wizard adds (app rules need the install path, so they stay).
        Public Shared Function DeleteLanraLorAppAndPorts() As Boolean
            ' Each name is deleted on its own, and one failed delete does not stop the others.
            Dim ruleNames As String() = {"LanraLor HTTP Port", "LanraLor REST Services", "LanraLor Upgrade REST Services",
                "LanraLor Monitoring Services", "LanraLor Web Services", "LanraLor Indexer Service",
                "LanraLor ZeroConfig Helper Service", "KNX Driver for LanraLor", "LanraLor Multicast Notification Service",
                "LanraLor Multicast Discovery Service", "LanraLor Alexa/PubNub Relay Service", "LanraLor HDL Service",
                "LanraLor iTach Port", "LanraLor iTach Notification Port"}
            Dim allDeleted As Boolean = True
            For Each ruleName As String In ruleNames
                If RunProcess("netsh.exe", "advfirewall firewall delete rule name=""" & ruleName & """", 60) <> 0 Then allDeleted = False
            Next
            Return allDeleted
        End Function

#End Region

#Region "IIS"

        Public Shared Function GetLanraLorIISPath() As String
            Return Global.LanraLor.Install.IISHelper.InstallHelper2.GetLanraLorIISPath()
        End Function

        Public Shared Function IsLanraLorAppPoolAvailable() As Boolean
            Return Global.LanraLor.Install.IISHelper.InstallHelper2.IsLanraLorAppPoolAvailable()
        End Function

        Public Shared Sub CreateLanraLorAppPool()
            Global.LanraLor.Install.IISHelper.InstallHelper2.CreateLanraLorAppPool()
        End Sub

#End Region

#Region "Process runner"

        ' Runs a tool hidden and waits; returns its exit code, or -1 when it cannot start or times out.
        Friend Shared Function RunProcess(ByVal fileName As String, ByVal arguments As String, ByVal timeoutSeconds As Integer) As Integer
            Try
                Dim startInfo As New ProcessStartInfo(fileName.Replace("\"c, Path.DirectorySeparatorChar), arguments)
                ' UseShellExecute must be False for CreateNoWindow to take effect.
                startInfo.UseShellExecute = False
                startInfo.CreateNoWindow = True
                startInfo.WindowStyle = ProcessWindowStyle.Hidden
                Trace.WriteLine("Running: " & startInfo.FileName & " " & arguments)
                Using running As Process = Process.Start(startInfo)
                    ' The timeout is given in seconds and multiplied to milliseconds; on timeout
                    ' the process is not killed and the call returns -1.
                    If running.WaitForExit(timeoutSeconds * 1000) Then
                        Trace.WriteLine(startInfo.FileName & " exited with code " & running.ExitCode)
                        Return running.ExitCode
                    End If
                    Trace.WriteLine(startInfo.FileName & " timed out after " & timeoutSeconds & " seconds")
                End Using
            Catch ex As Exception
                Trace.WriteLine("Unable to run " & fileName & ": " & ex.ToString())
            End Try
            ' Reached on a start failure or a timeout; callers compare with 0, so -1 counts as
            ' failure like any nonzero exit code.
            Return -1
        End Function

#End Region

    End Class

End Namespace
