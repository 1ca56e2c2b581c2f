''' <summary>
''' The account page's logon check and the time check against the NTP stand-in.
''' </summary>
Public Class AccountAndTimeTests
    Inherits WizardTestBase

    ''' <summary>
    ''' Each test here starts from a fresh wizard clicked through Welcome and the licence page, so
    ''' it begins on page index 2.
    ''' </summary>
    Private Function StartOnAccountPage() As Wizard
        Dim wiz As Wizard = StartWizard()
        WalkToAccountPage(wiz)
        Return wiz
    End Function

    <Fact>
    Public Sub VerifyLogonReportsValidWrongPasswordAndEmptyUser()
        Dim wiz As Wizard = StartOnAccountPage()
        Assert.Equal(2, wiz.PagesTC.SelectedIndex)
        ' The account fields start filled with this machine's name and the current user's name.
        Assert.Equal(Environment.MachineName, wiz.DomainNameTB.Text)
        Assert.Equal(Environment.UserName, wiz.UserNameTB.Text)

        wiz.UserNameTB.Text = "installer"
        wiz.PasswordTB.Text = "Setup123"
        wiz.VerifyAccountCmd.PerformClick()
        Assert.Equal("Account is valid", wiz.LogonStatusLbl.Text)

        wiz.PasswordTB.Text = "wrong"
        wiz.VerifyAccountCmd.PerformClick()
        Assert.Equal("Invalid user name or password", wiz.LogonStatusLbl.Text)

        ' An empty user name gets its own message even though the password box still holds text
        ' from the step before.
        wiz.UserNameTB.Text = ""
        wiz.VerifyAccountCmd.PerformClick()
        Assert.Equal("Please enter a user name", wiz.LogonStatusLbl.Text)
    End Sub

    <Fact>
    Public Sub ClockOffShowsTimeZonePage()
        ' The offset file is written before the wizard starts, so the clock check sees the PC off
        ' by 3600 seconds. Next then stops on the time-zone page (index 3) instead of passing it.
        File.WriteAllText(Path.Combine(StubsRun, "ntp_offset"), "3600")
        Dim wiz As Wizard = StartOnAccountPage()
        wiz.NextCMD.PerformClick()

        Assert.Equal(3, wiz.PagesTC.SelectedIndex)
        Assert.Equal(TimeZoneInfo.Local.DisplayName, wiz.TimeZoneLbl.Text)
        Assert.False(String.IsNullOrEmpty(wiz.TimeLbl.Text))
        Assert.True(wiz.NextCMD.Enabled)
    End Sub

End Class
