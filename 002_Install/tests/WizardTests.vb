' Covers the wizard's start, page navigation, uninstall, completion, Cancel and .NET check,
' driving it only through its buttons and reading its controls, logs and the registry. Page events
' are Shared on Wizard, so a test that listens adds its handler before starting a wizard and
' removes it in Finally. Cancel's question is modal and would block PerformClick, so a timer whose
' ticks run inside that modal loop answers it.
Imports Microsoft.Win32

''' <summary>
''' The wizard's start, pages, buttons and events; Cancel's question is answered
''' Yes by a timer that runs inside the question's modal loop.
''' </summary>
Public Class WizardTests
    Inherits WizardTestBase

    <Fact>
    Public Sub StartOpensWelcomeWithLogAndReadsWhatIsInstalled()
        ' An uninstall entry under this product code is how the wizard detects a previous service
        ' install and records its version.
        Registry.SetValue(UninstallKey & "{40CE65E6-52C6-4D62-B773-49277FD5F3DC}", "DisplayName", "LanraLor Server Service")
        Registry.SetValue(LanraLorKey, "KeypadDriverVersion", "1.3")

        Dim wiz As Wizard = StartWizard()

        Assert.Equal("LanraLor Install v5.0", wiz.Text)
        Assert.Equal(0, wiz.PagesTC.SelectedIndex)
        Assert.True(wiz.WelcomeInstallLbl.Visible)
        Assert.False(wiz.WelcomeUninstallLbl.Visible)
        ' At least two languages are offered.
        Assert.True(wiz.LanguageCB.Items.Count >= 2)
        Assert.True(wiz.NextCMD.Visible AndAlso wiz.NextCMD.Enabled)
        Assert.True(wiz.IsLanraLorServicePrevInstalled)
        Assert.Equal("{40CE65E6-52C6-4D62-B773-49277FD5F3DC}", wiz.LanraLorServicePrevInstalledVersion)
        Assert.False(wiz.IsLanraLorWebAppPrevInstalled)
        Assert.Contains("LanraLor Install v5 started", InstallLog(wiz))
    End Sub

    <Fact>
    Public Sub LicenceNextStaysDisabledUntilAgreedAndBackReturns()
        Dim wiz As Wizard = StartWizard()
        wiz.NextCMD.PerformClick()
        Assert.Equal(1, wiz.PagesTC.SelectedIndex)
        Assert.False(wiz.NextCMD.Enabled)

        ' PerformClick on a disabled button raises no Click, so the page stays at 1.
        wiz.NextCMD.PerformClick()
        Assert.Equal(1, wiz.PagesTC.SelectedIndex)

        wiz.AgreementCB.Checked = True
        Assert.True(wiz.NextCMD.Enabled)
        wiz.NextCMD.PerformClick()
        Assert.Equal(2, wiz.PagesTC.SelectedIndex)

        wiz.PreviousCMD.PerformClick()
        Assert.Equal(1, wiz.PagesTC.SelectedIndex)
        ' Unticking the box disables Next again.
        wiz.AgreementCB.Checked = False
        Assert.False(wiz.NextCMD.Enabled)
    End Sub

    <Fact>
    Public Sub UninstallOnlyRemovesEveryInstalledComponent()
        ' Six codes are registered, but seven are expected to be removed, in an order different
        ' from registration. The wizard follows its own removal list and order.
        Dim installed() As String = {"{40CE65E6-52C6-4D62-B773-49277FD5F3DC}", "{F2444B9C-03C4-422F-81A0-282C1978E338}",
                                     "{F0EEEFCB-E8AD-4482-A52C-0831B5655CEC}", "{1D75EC85-73B8-4A1D-92C8-6AFF887105F6}",
                                     "{D8E4FFDC-58DB-4D60-9173-1DA4C0C85F8E}", "{BB72A9CC-B765-4050-8942-3DB6FD94D48E}"}
        For Each productCode As String In installed
            Registry.SetValue(UninstallKey & productCode, "DisplayName", "LanraLor component")
        Next
        Registry.SetValue(LanraLorKey, "LanraLorXApp", "1")

        ' In uninstall-only mode the Welcome page shows the uninstall text, and one Next runs the
        ' removal through to the complete page.
        Dim wiz As Wizard = StartWizard(Sub(w) w.UninstallOnly = True)
        Assert.True(wiz.WelcomeUninstallLbl.Visible)
        wiz.NextCMD.PerformClick()

        Assert.Equal(6, wiz.PagesTC.SelectedIndex)
        Assert.False(wiz.InstallErrors)
        Dim msiexec() As String = StubLog("msiexec")
        Assert.All(msiexec, Sub(line) Assert.StartsWith("msiexec.exe /x ", line))
        ' In each "msiexec.exe /x <code> ..." line, the third space-separated token is the product
        ' code.
        Dim removed = msiexec.Select(Function(line) line.Split(" "c)(2)).ToList()
        Assert.Equal({"{F0EEEFCB-E8AD-4482-A52C-0831B5655CEC}", "{F2444B9C-03C4-422F-81A0-282C1978E338}", "{6ACA07EF-0190-499B-9A97-AB1494EEAAFD}",
                      "{BB72A9CC-B765-4050-8942-3DB6FD94D48E}", "{1D75EC85-73B8-4A1D-92C8-6AFF887105F6}", "{D8E4FFDC-58DB-4D60-9173-1DA4C0C85F8E}",
                      "{40CE65E6-52C6-4D62-B773-49277FD5F3DC}"}, removed)
        ' The service is stopped, and the optional app's registry value is gone afterwards.
        Assert.Contains("sc.exe stop LanraLorSvc", StubLog("sc"))
        Assert.Null(Registry.GetValue(LanraLorKey, "LanraLorXApp", Nothing))
    End Sub

    <Fact>
    Public Sub CompletePageShowsLogAndFinishCloses()
        Dim events As New List(Of String)
        Dim onLoad As OnPageLoadEventHandler = Sub(index) events.Add("load " & index)
        Dim onFinish As OnFinishEventHandler = Sub(index) events.Add("finish " & index)
        AddHandler Wizard.OnPageLoad, onLoad
        AddHandler Wizard.OnFinish, onFinish
        Try
            Dim wiz As Wizard = StartWizard(Sub(w) w.UninstallOnly = True)
            wiz.NextCMD.PerformClick()
            Assert.True(wiz.FinishCMD.Visible)
            Assert.False(wiz.CancelCMD.Visible)

            wiz.ViewLogCmd.PerformClick()
            ' The viewer's log may be written after the click returns, so the test polls for up to
            ' 5 seconds (50 × 100 ms).
            For wait As Integer = 1 To 50
                If StubLog("notepad").Length > 0 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Contains(wiz.logFilePath, StubLog("notepad").Single())

            wiz.FinishCMD.PerformClick()
            Assert.True(wiz.IsDisposed)
            ' In uninstall-only mode only pages 0, 5 and 6 load, and then Finish fires on page 6.
            Assert.Equal({"load 0", "load 5", "load 6", "finish 6"}, events)
        Finally
            RemoveHandler Wizard.OnPageLoad, onLoad
            RemoveHandler Wizard.OnFinish, onFinish
        End Try
    End Sub

    <Fact>
    Public Sub CancelAsksAndClosesOnYes()
        Dim cancelled As New List(Of Integer)
        Dim onCancel As OnCancelEventHandler = Sub(index) cancelled.Add(index)
        AddHandler Wizard.OnCancel, onCancel
        ' The 200 ms timer ticks through the message loop of the modal question, so it can answer
        ' while PerformClick is blocked.
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    ' Every open form other than the wizard is the question, and
                                    ' setting its DialogResult to Yes closes it.
                                    For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) TypeOf f IsNot Wizard).ToList()
                                        dialog.DialogResult = DialogResult.Yes
                                    Next
                                End Sub
        Try
            Dim wiz As Wizard = StartWizard()
            wiz.NextCMD.PerformClick()
            answer.Start()
            wiz.CancelCMD.PerformClick()
            answer.Stop()

            Assert.True(wiz.IsDisposed)
            ' OnCancel reports the page on which Cancel was pressed, here the licence page.
            Assert.Equal({1}, cancelled)
            Assert.Contains("Installation cancelled", File.ReadAllText(wiz.logFilePath))
        Finally
            RemoveHandler Wizard.OnCancel, onCancel
            answer.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub OldDotNetShowsDotNetPageWhoseFinishInstallsDotNet48()
        ' A lower Release value makes the wizard open on page 8 instead of Welcome. Finish there
        ' runs the .NET 4.8 installer quietly with no restart and closes the wizard.
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Net Framework Setup\NDP\v4\Full", "Release", 378389)
        Try
            Dim wiz As Wizard = StartWizard()
            Assert.Equal(8, wiz.PagesTC.SelectedIndex)
            Assert.True(wiz.FinishCMD.Visible AndAlso wiz.CancelCMD.Visible)

            wiz.FinishCMD.PerformClick()

            Assert.True(wiz.IsDisposed)
            Assert.Equal("NDP48-x86-x64-ALLOS-ENU.exe /q /norestart", File.ReadAllLines(Path.Combine(StubsRun, "setup.log")).Single())
        Finally
            ' Restores the higher Release value that the other tests rely on.
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Net Framework Setup\NDP\v4\Full", "Release", 528040)
        End Try
    End Sub

End Class
