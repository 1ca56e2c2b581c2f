' Drives the install page end to end and checks its effects through the tools' command-line logs,
' the registry and files on disk. CloudClient talks to the same S3 endpoint as the wizard, so a
' test can remove a package from the bucket and put it back. InstalledPackages turns the msiexec
' log into the ordered list of installed package names. The runs cover a cloud install and its
' repeat, a local-folder install with a vendor, a missing package, absent IIS features, MIME types
' and the post-install steps.
Imports Microsoft.Win32
Imports Amazon.S3
Imports Amazon.S3.Model

''' <summary>
''' The install page's runs: from the cloud, from a local folder, with an OEM vendor, the IIS page and
''' the steps of Wizard.InstallSteps.vb.
''' </summary>
Public Class InstallTests
    Inherits WizardTestBase

    Private Function CloudClient() As AmazonS3Client
        ' ServiceURL comes from the test's app settings. Path-style addressing keeps the bucket
        ' name in the URL path rather than the host name.
        Dim settings As New AmazonS3Config With {.ServiceURL = Configuration.ConfigurationManager.AppSettings("S3ServiceURL"), .ForcePathStyle = True}
        Return New AmazonS3Client("test", "test", settings)
    End Function

    Private Function InstalledPackages() As List(Of String)
        ' Keeps only install lines ("/i"), takes the .msi path up to the space after it, and turns
        ' backslashes into forward slashes. That lets Path.GetFileName split the path on a
        ' platform whose separator is '/'. The bare file names come back in log order.
        Return StubLog("msiexec").Where(Function(line) line.StartsWith("msiexec.exe /i ")) _
            .Select(Function(line) Path.GetFileName(Text.RegularExpressions.Regex.Match(line, "/i (.+?\.msi) ").Groups(1).Value.Replace("\"c, "/"c))).ToList()
    End Function

    <Fact>
    Public Sub InstallFromTheCloudRunsEveryStepAndSkipsVerifiedDownloads()
        Dim wiz As Wizard = StartWizard()
        ' A service config from an earlier install is placed first. The run must carry its
        ' LicenseKey into the new config, and its ZeroConfigWrapperType decides which zero-config
        ' package is installed last.
        Dim svcConfig As String = wiz.InstallPath & "\LanraLorSvc.exe.config"
        Directory.CreateDirectory(Path.GetDirectoryName(svcConfig))
        File.WriteAllText(svcConfig, "<configuration><appSettings><add key=""LicenseKey"" value=""ABC-123"" /><add key=""ZeroConfigWrapperType"" value=""Bonjour"" /></appSettings></configuration>")

        WalkToInstall(wiz)

        Assert.Equal(6, wiz.PagesTC.SelectedIndex)
        Assert.Equal("Installation Completed Successfully", wiz.CompleteStatusLbl.Text)
        Assert.Equal(wiz.InstallProgressPB.Maximum, wiz.InstallProgressPB.Value)
        ' This is the order in which the wizard installs. The last entry follows the
        ' ZeroConfigWrapperType value read from the old config.
        Assert.Equal({"upgradesvc2.msi", "CasaKnxSvc.msi", "indexer.msi", "winservice.msi", "CasaSetup64.msi", "webservicex64.msi", "casawebapp.msi", "LanraLorX.msi", "Bonjour64.msi"}, InstalledPackages())
        Assert.Contains("ABC-123", File.ReadAllText(svcConfig))
        ' The firewall rule opens the service's port 8735.
        Assert.Contains(StubLog("netsh"), Function(line) line.Contains("localport=8735"))
        ' The install leaves registry marks: the web app value, the keypad driver version, and an
        ' uninstall entry whose command carries /uninstall.
        Assert.Equal("2", Registry.GetValue(LanraLorKey, "LanraLorWebApp", Nothing))
        Assert.Equal("1.3", Registry.GetValue(LanraLorKey, "KeypadDriverVersion", Nothing))
        Assert.Contains("/uninstall", CStr(Registry.GetValue(UninstallKey & "LanraLor", "UninstallString", Nothing)))
        Assert.Contains("Successfully downloaded LanraLor Windows Service setup file", InstallLog(wiz))
        'the clock was checked and, being right, the time-zone page was passed by on the way to page 6
        Assert.Contains("PC clock differs from the NTP server's time", InstallLog(wiz))
        wiz.Close()

        ' A second wizard on the same machine finds the packages already downloaded, as its log
        ' line shows, and still completes.
        Dim second As Wizard = StartWizard()
        WalkToInstall(second)
        Assert.Equal("Installation Completed Successfully", second.CompleteStatusLbl.Text)
        Assert.Contains("Latest LanraLor Multi-Room Music Server msi file already downloaded", InstallLog(second))
    End Sub

    <Fact>
    Public Sub InstallFromALocalFolderTakesItsAndTheVendorsFilesAndFailsWithoutWinservice()
        ' A unique folder name means a leftover folder from an earlier run cannot feed this one.
        Dim localFolder As String = Path.Combine(Path.GetTempPath(), "lanralor-local-" & Guid.NewGuid().ToString("N"))
        ' The seeding script fills the folder with the packages and the vendor's files, and the
        ' test waits for it to finish before starting the wizard.
        Dim seed As Process = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(Path.GetDirectoryName(StubsRun), "seed_s3.py") & """ --local """ & localFolder & """") With {.UseShellExecute = False})
        seed.WaitForExit()
        ' The web.config is reset to an empty appSettings and the vendor logo is deleted. Finding
        ' the OEM title and the logo afterwards therefore proves the install copied them from the
        ' local folder.
        Dim webFolder As String = Support.HelperFunctions.GetLanraLorIISPath()
        File.WriteAllText(webFolder & "\web.config", "<configuration><appSettings /></configuration>")
        File.Delete(Path.Combine(webFolder, "Images", "Acme_Logo.png"))
        Try
            ' The setup action runs before Show and sets what the command line would set.
            Dim wiz As Wizard = StartWizard(Sub(w)
                                                w.LocalInstall = True
                                                w.LocalInstallPath = localFolder
                                                w.oemVendor = "Acme"
                                            End Sub)
            WalkToInstall(wiz)
            Assert.Equal("Installation Completed Successfully", wiz.CompleteStatusLbl.Text)
            ' Every install command must point into the local folder, so no package was fetched
            ' from the cloud.
            Assert.All(StubLog("msiexec").Where(Function(line) line.StartsWith("msiexec.exe /i ")), Sub(line) Assert.Contains(localFolder, line))
            Assert.Equal(9, InstalledPackages().Count)
            Assert.Contains("Found LanraLor Windows Service Setup file", InstallLog(wiz))
            'the vendor's files lie flat in the local folder, beside the packages
            Assert.Equal("Acme Home", Support.HelperFunctions.LoadAppSettings(webFolder & "\web.config")("OemTitle"))
            Assert.True(File.Exists(Path.Combine(webFolder, "Images", "Acme_Logo.png")))
            wiz.Close()

            ' With one required package removed, the next local run fails its file check. It ends
            ' on the complete page with the error on the step label.
            File.Delete(Path.Combine(localFolder, "winservice.msi"))
            Dim failed As Wizard = StartWizard(Sub(w)
                                                   w.LocalInstall = True
                                                   w.LocalInstallPath = localFolder
                                               End Sub)
            WalkToInstall(failed)
            Assert.Equal(6, failed.PagesTC.SelectedIndex)
            Assert.Equal("Error winservice.msi files not found", failed.InstallStepLbl.Text)
            Assert.Equal("Installation Failed", failed.CompleteStatusLbl.Text)
        Finally
            Directory.Delete(localFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub PackageMissingFromTheBucketEndsWithDownloadError()
        ' The package is deleted from the bucket for this test only. Finally puts it back with the
        ' same body that other tests download, hash and read, so later tests find the bucket
        ' whole.
        Const key As String = "applications/release5/winservice.msi"
        Using client As AmazonS3Client = CloudClient()
            client.DeleteObject("lanralor-public", key)
            Try
                Dim wiz As Wizard = StartWizard()
                WalkToInstall(wiz)

                Assert.Equal(6, wiz.PagesTC.SelectedIndex)
                ' A failed download ends on the complete page (index 6) with a failed status
                ' rather than stopping on the install page.
                Assert.Equal("Error downloading setup files ... please try again later", wiz.InstallStepLbl.Text)
                Assert.Equal("Installation Failed", wiz.CompleteStatusLbl.Text)
            Finally
                client.PutObject(New PutObjectRequest With {.BucketName = "lanralor-public", .Key = key, .ContentBody = "stand-in package winservice.msi"})
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OemVendorFilesGoIntoTheWebApplication()
        ' Only oemVendor is set, so the vendor's files come from the same source as the packages
        ' rather than a local folder.
        Dim wiz As Wizard = StartWizard(Sub(w) w.oemVendor = "Acme")
        Dim webFolder As String = Support.HelperFunctions.GetLanraLorIISPath()
        File.Delete(Path.Combine(webFolder, "Images", "Acme_Logo.png"))

        WalkToInstall(wiz)

        Assert.Equal("Installation Completed Successfully", wiz.CompleteStatusLbl.Text)
        Dim webSettings As SortedList(Of String, String) = Support.HelperFunctions.LoadAppSettings(webFolder & "\web.config")
        Assert.Equal("Acme", webSettings("OemVendor"))
        Assert.True(File.Exists(Path.Combine(webFolder, "Images", "Acme_Logo.png")))
    End Sub

    <Fact>
    Public Sub MissingIISIsEnabledOnTheIISPage()
        ' Deleting the InetStp key makes IIS look absent, so after the account page the wizard
        ' goes to the IIS page (index 4).
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\InetStp", False)
        Dim wiz As Wizard = StartWizard()
        Dim pages As New List(Of Integer)
        ' OnPageLoad is a Shared event on Wizard, so the handler outlives this test unless Finally
        ' removes it.
        Dim onLoad As OnPageLoadEventHandler = Sub(index) pages.Add(index)
        AddHandler Wizard.OnPageLoad, onLoad
        Try
            WalkToInstall(wiz)
        Finally
            RemoveHandler Wizard.OnPageLoad, onLoad
        End Try

        ' Page 0 is missing because the handler is attached after Show has already loaded it. Page
        ' 3 is skipped because no clock offset was written.
        Assert.Equal({1, 2, 4, 5, 6}, pages)
        Dim dism() As String = StubLog("dism")
        Assert.Contains(dism, Function(line) line.EndsWith("/featurename:IIS-WebServerRole"))
        Assert.Contains(dism, Function(line) line.EndsWith("/featurename:IIS-ASPNET45"))
        ' The app pool must also be switched to allow 32-bit applications.
        Assert.Contains("appcmd.exe set apppool /apppool.name:DefaultAppPool /enable32BitAppOnWin64:true", StubLog("appcmd"))
        Assert.Equal(wiz.IISInstallPB.Maximum, wiz.IISInstallPB.Value)
        Assert.True(Support.HelperFunctions.IsLanraLorAppPoolAvailable())
    End Sub

    <Fact>
    Public Sub IISFeaturesThatCannotBeEnabledAreListedAndFinishCloses()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\InetStp", False)
        Dim searchPath As String = Environment.GetEnvironmentVariable("PATH")
        Dim wiz As Wizard = StartWizard()
        'without the stand-ins' folder on PATH there is no dism to enable anything
        Environment.SetEnvironmentVariable("PATH", String.Join(":", searchPath.Split(":"c).Where(Function(folder) Not folder.EndsWith("stubs/bin"))))
        ' PATH is cut only after StartWizard, so the wizard itself starts normally. Finally
        ' restores the ':'-separated value so later tests find their tools again.
        Try
            WalkToInstall(wiz)
        Finally
            Environment.SetEnvironmentVariable("PATH", searchPath)
        End Try

        ' When the features cannot be enabled, the run stops on page 7 and lists them, and msiexec
        ' is never called.
        Assert.Equal(7, wiz.PagesTC.SelectedIndex)
        Assert.Contains("IIS-WebServerRole", wiz.MissingComponentsRTB.Lines)
        Assert.Contains("IIS-ASPNET45", wiz.MissingComponentsRTB.Lines)
        Assert.Empty(StubLog("msiexec"))
        ' Finish on this page closes and disposes the wizard.
        wiz.FinishCMD.PerformClick()
        Assert.True(wiz.IsDisposed)
    End Sub

    <Fact>
    Public Sub MimeTypesAreAddedOnlyWhenMissing()
        Dim wiz As Wizard = StartWizard()
        ' The second call must find both types already registered. Only two config writes appear,
        ' .json first and then .otf.
        wiz.CheckIISForJsonAndOtfMimeTypes()
        wiz.CheckIISForJsonAndOtfMimeTypes()

        Dim added = StubLog("appcmd").Where(Function(line) line.Contains(" set config ")).ToList()
        Assert.Equal(2, added.Count)
        Assert.Contains(".json", added(0))
        Assert.Contains(".otf", added(1))
    End Sub

    <Fact>
    Public Sub InstallRunsSplashtopRelayStartModeAndSavesPackageHashes()
        ' Removing the recorded version makes the remote-access package count as out of date, so
        ' the install runs its setup. The second value gives that package a cloud computer name.
        Registry.LocalMachine.OpenSubKey("SOFTWARE\DordaLix\LanraLor", True).DeleteValue("Splashtop")
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Splashtop Inc.\Splashtop Remote Server", "CloudComputerName", "PC-1")
        Dim relayXml As String = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\PubNubRelay.xml"
        ' A relay file that lists a device makes the install set the relay service to start
        ' automatically.
        File.WriteAllText(relayXml, "<PubNubRelay><AlexaDevice id=""1"" /></PubNubRelay>")
        Try
            Dim wiz As Wizard = StartWizard()
            WalkToInstall(wiz)

            Assert.Contains(File.ReadAllLines(Path.Combine(StubsRun, "setup.log")), Function(line) line.StartsWith("Splashtop.exe prevercheck /s /i"))
            Assert.Contains("sc.exe config CasaPubNubRelayService start= auto", StubLog("sc"))
            ' The MD5 stored in the registry must match the package left in the downloads folder.
            Dim winserviceMd5 As String = CStr(Registry.GetValue(LanraLorKey, "md5_winservice", Nothing))
            Assert.True(Support.HelperFunctions.DidVerifyFileUsingMD5Hash(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install\winservice.msi", winserviceMd5))
        Finally
            File.Delete(relayXml)
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Splashtop Inc.", False)
        End Try
    End Sub

End Class
