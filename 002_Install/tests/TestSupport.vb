Imports Microsoft.Win32
Imports Install.Support

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the real wizard against the stand-ins of stubs/ (source stubs/start first) and reads what
''' they logged. Every test begins from a machine with IIS and nothing of LanraLor installed.
''' </summary>
Public MustInherit Class WizardTestBase
    Implements IDisposable

    Protected Const LanraLorKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor"
    Protected Const UninstallKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
    Protected ReadOnly StubsRun As String = Environment.GetEnvironmentVariable("STUBS_RUN")
    Private ReadOnly _wizards As New List(Of Wizard)

    Protected Sub New()
        Assert.False(String.IsNullOrEmpty(StubsRun), "source stubs/start before the tests")
        For Each key As String In {"SOFTWARE\DordaLix", "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall", "SOFTWARE\Microsoft\InetStp", "SOFTWARE\Apple Inc."}
            Registry.LocalMachine.DeleteSubKeyTree(key, False)
        Next
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\InetStp", "MajorVersion", 10)
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\InetStp\Components", "ASPNET45", 1)
        'Splashtop is up to date unless a test says otherwise
        Registry.SetValue(LanraLorKey, "Splashtop", "3.4.8.4")
        For Each name As String In {"msiexec", "sc", "netsh", "dism", "appcmd", "regsvr32", "wevtutil", "pnputil", "notepad", "setup", "servicemodelreg", "lsa", "ntp_offset", "staticContent.txt"}
            File.Delete(Path.Combine(StubsRun, If(name.Contains("."c) OrElse name = "ntp_offset", name, name & ".log")))
        Next
        Dim downloads As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
        If Directory.Exists(downloads) Then Directory.Delete(downloads, True)
    End Sub

    ''' <summary>
    ''' Shows a new wizard after setup has set what its command line would set.
    ''' </summary>
    Protected Function StartWizard(Optional setup As Action(Of Wizard) = Nothing) As Wizard
        Dim wiz As New Wizard
        _wizards.Add(wiz)
        If setup IsNot Nothing Then setup(wiz)
        wiz.Show()
        Application.DoEvents()
        Return wiz
    End Function

    ''' <summary>
    ''' Clicks from Welcome through the licence page to the account page.
    ''' </summary>
    Protected Sub WalkToAccountPage(wiz As Wizard)
        wiz.NextCMD.PerformClick()
        wiz.AgreementCB.Checked = True
        wiz.NextCMD.PerformClick()
    End Sub

    ''' <summary>
    ''' Clicks on past the account page; the wizard then checks the clock and IIS and runs the install.
    ''' </summary>
    Protected Sub WalkToInstall(wiz As Wizard)
        WalkToAccountPage(wiz)
        wiz.NextCMD.PerformClick()
    End Sub

    Protected Function StubLog(name As String) As String()
        Dim logFile As String = Path.Combine(StubsRun, name & ".log")
        Return If(File.Exists(logFile), File.ReadAllLines(logFile), New String() {})
    End Function

    Protected Function InstallLog(wiz As Wizard) As String
        Using reader As New StreamReader(New FileStream(wiz.logFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Path.Combine(StubsRun, "ntp_offset"))
        For Each wiz As Wizard In _wizards
            If Not wiz.IsDisposed Then wiz.Close()
        Next
    End Sub

End Class
