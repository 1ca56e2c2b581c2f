' Runs the install, upgrade or uninstall sequence synchronously on the wizard form's thread,
' showing progress through Title, SubTitle, InstallStepLbl and the
' ProgressBarStart/ProgressBarUpdate steps. Unless UninstallOnly is set, it first resolves the
' setup packages in one of three ways: from LocalInstallPath, from a cached copy whose MD5 matches
' a hash fetched from cloud storage, or by downloading them. It also snapshots the appSettings of
' existing config files. It then removes earlier components with msiexec /x, stops the services,
' installs the packages in a fixed order and writes the snapshots back. Results accumulate in the
' form's InstallErrors and InstallWarnings flags.
Imports System.IO
Imports System.Threading
Imports System.Configuration


Partial Public Class Wizard
    Inherits Form

    ''' <summary>
    ''' A failure that makes installing impossible sets InstallErrors and leaves through Return from
    ''' inside the Try. Because the Try has no Finally, those exits skip SaveInstallSettings and the
    ''' final progress fill at the bottom. Those two steps are reached only after all steps complete
    ''' or after the Catch has handled an exception. Failures that can be tolerated set
    ''' InstallWarnings or just write a trace, and the sequence carries on to the next component.
    ''' </summary>
    Public Sub InstallApplications()

        ' Each package path stays Nothing until its file is found locally or in the cache, or
        ' until a download to it starts. Later, casaUpgradeSvcSetupFile and bonjourInstallFile are
        ' tested against Nothing to decide whether to install. The other paths go to msiexec
        ' without such a test and rely on the download phase having returned early when a required
        ' package was missing.
        Dim casaServiceSetupFile As String = Nothing
        Dim webSetupFile As String = Nothing
        Dim casaWebAppFile As String = Nothing
        Dim casaWebAppOnlyFile As String = Nothing
        Dim lanraLorXWebAppFile As String = Nothing
        ' casaWebSetupFile, casaWebAppFile, casaWebAppOnlyFile and lanraLorXWebAppFile hold the
        ' four web packages. Each is required: a missing local file or a failed download returns
        ' early. So in a full run that reaches the install phase all four hold a path, and they
        ' are passed to msiexec without any Nothing check.
        Dim casaWebSetupFile As String = Nothing
        Dim casaUpgradeSvcSetupFile As String = Nothing
        ' The four OEM paths are filled only when oemVendor is set. The copy step near the end
        ' checks each with File.Exists, which returns False for Nothing. A path that was never
        ' assigned, or that points at a file that was never written, is therefore skipped there
        ' rather than causing an error.
        Dim oemCustomizationSetupFile As String = Nothing
        Dim oemCustomizationImageFile As String = Nothing
        Dim oemCustomizationLogoFile As String = Nothing
        Dim oemCustomizationBackgroundImageFile As String = Nothing
        Dim bonjourInstallFile As String = Nothing
        Dim casaIndexerSetupFile As String = Nothing
        Dim casaKnxSetupFile As String = Nothing
        Dim casaDevToolSetupFile As String = Nothing
        ' Resolving these three runtime installers during the download phase is what stops the run
        ' when one is missing, before anything has been uninstalled. The install phase itself
        ' calls RunVCRedistAndRegDll with TempInstallPath.
        Dim vc2005SetupFile As String = Nothing
        Dim vc2010SetupFile As String = Nothing
        Dim vc2015SetupFile As String = Nothing

        ' Fixed package names for the optional KNX, indexer and developer-tool installs.
        ' casaServiceSetupFileName starts as Nothing and is set to winservice.msi just before the
        ' main service package is resolved. casaIndexerSetupFileName is reassigned the same value
        ' inside its own block.
        Dim casaKnxSetupFileName As String = "CasaKnxSvc.msi"
        Dim casaIndexerSetupFileName As String = "indexer.msi"
        Dim casaDevToolSetupFileName As String = "CasaDev.msi"
        Dim casaServiceSetupFileName As String = Nothing

        ' These names are used for the local lookup and for the cached file in TempInstallPath.
        ' The cloud object keys are written out separately as literal strings, so renaming a file
        ' here does not change what is downloaded. vc2015SetupFileName holds the
        ' vcredist_x86_2022.exe name as written.
        Dim vc2005SetupFileName As String = "vcredist_x86.exe"
        Dim vc2010SetupFileName As String = "vcredist_x86_2010.exe"
        Dim vc2015SetupFileName As String = "vcredist_x86_2022.exe"
        ' Padded with spaces so it can be appended straight after a product code or a quoted
        ' package path when building msiexec arguments. /quiet runs msiexec with no user
        ' interface, so every removal and install in this method is unattended.
        Dim quietOnCommandLine As String = " /quiet "

        ' Snapshots of appSettings read from the existing config files before anything is
        ' uninstalled. A list stays Nothing when its file did not exist, or, for iisAppSettings,
        ' when no IIS path was found. After the new packages install, the lists are written back
        ' into the fresh config files so earlier values carry over into the reinstall.
        Dim iisAppSettings As SortedList(Of String, String) = Nothing
        Dim oemAppSettings As SortedList(Of String, String) = Nothing
        Dim lanraLorAppSettings As SortedList(Of String, String) = Nothing
        Dim zeroConfigAppSettings As SortedList(Of String, String) = Nothing
        Dim casaIndexerAppSettings As SortedList(Of String, String) = Nothing
        Dim casaHDLAppSettings As SortedList(Of String, String) = Nothing
        Dim casaKnxSvcAppSettings As SortedList(Of String, String) = Nothing
        Dim casaPubNubRelaySvcAppSettings As SortedList(Of String, String) = Nothing

        Dim triggerDriverInstalled As Boolean = False
        Dim keypadDriverInstalled As Boolean = False

        ' Cloud keys for product packages and their .md5 files are built under cloudFilesPrefix,
        ' which the DownloadAWSPreFix appSetting can replace. The VC++ redistributables always
        ' come from cloudSharedPrefix, which nothing overrides. For example, with no setting the
        ' main service package is fetched as applications/release5/winservice.msi and the 2010
        ' runtime as applications/shared/vcredist_x86_2010.exe.
        Dim cloudFilesPrefix As String = "applications/release5"
        Dim cloudSharedPrefix As String = "applications/shared"

        Try
            ' The method sets control text directly and pumps the message loop with DoEvents, so
            ' it runs on the form's own thread. Each DoEvents call gives the form a chance to
            ' repaint the latest step text before the next blocking download or msiexec run.
            Call Application.DoEvents()

            ' Config paths of the installed services, fixed relative to InstallPath. They are
            ' computed up front because the same paths are read before the uninstall step, to
            ' capture current settings, and written after the new packages install. For example,
            ' with InstallPath C:\App the indexer settings come from
            ' C:\App\Indexer\CasaIndexerSvc.exe.config.
            Dim lanraLorSvcConfig As String = InstallPath & "\LanraLorSvc.exe.config"
            Dim casaZeroConfigHelperSvcConfig As String = InstallPath & "\ZeroConfig\LanraLor.ZeroConfigHelperSvc.exe.config"
            Dim casaIndexerSvcConfig As String = InstallPath & "\Indexer\CasaIndexerSvc.exe.config"
            Dim casaHDLSvcConfig As String = InstallPath & "\HDL\CasaHDLSvc.exe.config"
            Dim casaKnxSvcConfig As String = InstallPath & "\KNX\CasaKnxSvc.exe.config"
            Dim casaPubNubRelaySvcConfig As String = InstallPath & "\PubNubRelay\LanraLor.PubNubRelaySvc.exe.config"

            ' webConfig points at web.config under the IIS path only when GetLanraLorIISPath
            ' returns a path. It is used to read iisAppSettings before the uninstall and is
            ' recomputed after installation, where the IIS path is looked up again.
            Dim webConfig As String = Nothing
            '----------------------------------------
            ' Get the step names for each part of the install process
            '----------------------------------------

            If ConfigurationManager.AppSettings("DownloadAWSPreFix") IsNot Nothing Then
                ' The override is read once, before any key is built, so every later product
                ' download and hash fetch in this run uses the same prefix.
                cloudFilesPrefix = ConfigurationManager.AppSettings("DownloadAWSPreFix")
            End If

            ' GetLanraLorIISPath is called twice here. A Nothing result leaves webConfig Nothing,
            ' which later skips loading iisAppSettings, so only the OEM settings, if any, go into
            ' the new web.config.
            If (Support.HelperFunctions.GetLanraLorIISPath() IsNot Nothing) Then
                webConfig = Support.HelperFunctions.GetLanraLorIISPath() & "\web.config"
            End If
            '----------------------------------------
            ' Get the temp path we will use to download files
            '----------------------------------------
            Dim TempInstallPath As String = My.Computer.FileSystem.SpecialDirectories.Temp
            ' Downloads are cached in an Install folder under the all-users application data
            ' directory so later runs can reuse them through the MD5 checks.
            ' Directory.CreateDirectory returns the folder without error when it already exists,
            ' so TempInstallPath moves there on any call that does not throw. If creating the
            ' folder throws, the exception is traced and the user's temp folder is kept.
            Try
                If (System.IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install") IsNot Nothing) Then
                    TempInstallPath = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
                End If
            Catch ex As Exception
                ' The fallback is recorded only in the trace. No warning flag is set, and this run
                ' simply caches its downloads in the user's temp folder, where a later run may not
                ' find them.
                Trace.WriteLine("Unable to create installation folder in All Users folder: " & ex.ToString())
            End Try

            '---------------------------------------
            ' Download components needed to do the install
            '---------------------------------------
            If Not UninstallOnly Then

                '----------------------------------------
                ' Download OEM customization files if an OEM vendor is found
                '----------------------------------------
                If (oemVendor IsNot Nothing) Then

                    ' For a local install each OEM file is taken only if it exists beside the
                    ' installer. Missing files leave their paths Nothing and raise no warning. The
                    ' cloud branch below instead assigns every path up front, before it knows
                    ' whether the download succeeds.
                    If LocalInstall Then

                        If System.IO.File.Exists(LocalInstallPath & "\OEM.xml") Then
                            ' The setup XML has a fixed name, while the image files carry the
                            ' vendor name as a prefix. For example, an oemVendor of X looks for
                            ' X_Watermark.png, X_Logo.png and X_Background.jpg beside OEM.xml.
                            oemCustomizationSetupFile = LocalInstallPath & "\OEM.xml"
                            Trace.WriteLine("Found LanraLor OEM custom setup file")
                        End If

                        If System.IO.File.Exists(LocalInstallPath & "\" & oemVendor & "_Watermark.png") Then
                            oemCustomizationImageFile = LocalInstallPath & "\" & oemVendor & "_Watermark.png"
                            Trace.WriteLine("Found LanraLor OEM custom setup watermark file")
                        End If

                        If System.IO.File.Exists(LocalInstallPath & "\" & oemVendor & "_Logo.png") Then
                            oemCustomizationLogoFile = LocalInstallPath & "\" & oemVendor & "_Logo.png"
                            Trace.WriteLine("Found LanraLor OEM custom setup logo file")
                        End If

                        If System.IO.File.Exists(LocalInstallPath & "\" & oemVendor & "_Background.jpg") Then
                            oemCustomizationBackgroundImageFile = LocalInstallPath & "\" & oemVendor & "_Background.jpg"
                            Trace.WriteLine("Found LanraLor OEM custom background image file")
                        End If


                    Else    ' Download OEM Customization Files from LanraLor Cloud Storage

                        '----------------------------------------
                        ' Reset Tile and Downloading Step Name
                        '----------------------------------------
                        Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        SubTitle = String.Format(Languages.TranslationSvc.GetString("INS_DownloadVendorFiles", "Downloading {0} customization files"), oemVendor)

                        ' Downloaded OEM files go to the user's temp folder under fixed names
                        ' rather than TempInstallPath, and they have no MD5 check. They are
                        ' therefore fetched again on every run, unlike the setup packages, which
                        ' can be reused from the cache.
                        oemCustomizationSetupFile = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEM.xml"
                        oemCustomizationImageFile = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEMImage.png"
                        oemCustomizationLogoFile = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEMLogo.png"
                        oemCustomizationBackgroundImageFile = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEMBackground.jpg"

                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadVendorFilesStep", "Downloading Vendor Customization Files...")
                        ' The OEM step reports progress in quarters: 25, 50 and 75 after the first
                        ' three files, with no update after the fourth. The next progress call is
                        ' ProgressBarStart for DownloadComponents.
                        ProgressBarStart(ProcessStepEnum.DownloadOemCustomizationFiles)
                        Call Application.DoEvents()

                        '----------------------------------------
                        ' Download OEM Custom Setup file
                        '----------------------------------------
                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/OEM.xml", oemCustomizationSetupFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom setup file")
                        Else
                            Trace.WriteLine(oemVendor & " setup file unavailable for download")
                            InstallWarnings = True
                        End If

                        ProgressBarUpdate(ProcessStepEnum.DownloadOemCustomizationFiles, 25)
                        '----------------------------------------
                        ' Download OEM Watermark file
                        '----------------------------------------
                        Call Application.DoEvents()
                        ' The watermark, logo and background keys use the same vendor-prefixed
                        ' file names as the local-install branch. The same files are therefore
                        ' expected beside a local installer and in the bucket's vendor folder.
                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/" & oemVendor & "_Watermark.png", oemCustomizationImageFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom watermark file")
                        Else
                            Trace.WriteLine(oemVendor & " watermark file unavailable for download")
                        End If

                        ProgressBarUpdate(ProcessStepEnum.DownloadOemCustomizationFiles, 50)
                        '----------------------------------------
                        ' Download OEM Logo file
                        '----------------------------------------
                        Call Application.DoEvents()
                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/" & oemVendor & "_Logo.png", oemCustomizationLogoFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom logo file")
                        Else
                            Trace.WriteLine(oemVendor & " logo file unavailable for download")
                        End If

                        ProgressBarUpdate(ProcessStepEnum.DownloadOemCustomizationFiles, 75)
                        '----------------------------------------
                        ' Download OEM Background Image file
                        '----------------------------------------
                        Call Application.DoEvents()
                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/" & oemVendor & "_Background.jpg", oemCustomizationBackgroundImageFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom background image file")
                        Else
                            Trace.WriteLine(oemVendor & " background image file unavailable for download")
                        End If

                    End If

                    '------------------------------------------
                    ' Load the OEM AppSettings
                    '------------------------------------------
                    oemAppSettings = Support.HelperFunctions.LoadAppSettings(oemCustomizationSetupFile)

                End If

                '----------------------------------------
                ' Reset Tile and Downloading Step Name
                '----------------------------------------
                ProgressBarStart(ProcessStepEnum.DownloadComponents)
                '----------------------------------------
                ' Download Upgrade Service setup file
                '----------------------------------------

                Dim downloadLanraLorUpgradeMD5Hash As String = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/upgradesvc2.md5")

                ' The upgrade service hash is fetched before this branch even for a local install,
                ' where it is not used. A local upgradesvc2.msi is accepted without any hash
                ' check. The upgrade service is required: a local install without the file stops
                ' the run with InstallErrors set.
                If LocalInstall Then
                    If System.IO.File.Exists(LocalInstallPath & "\upgradesvc2.msi") Then
                        casaUpgradeSvcSetupFile = LocalInstallPath & "\upgradesvc2.msi"
                        Trace.WriteLine("Found LanraLor Upgrade Service Setup file")
                    Else
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UpgradeSvcFileNotFound", "Error upgradesvc2.msi files not found")
                        Trace.WriteLine("Failed to find LanraLor Upgrade Service setup file")
                        InstallErrors = True
                        ' Returning here leaves the machine untouched apart from any OEM files
                        ' already fetched. Every download comes before the uninstall phase, so
                        ' nothing has been removed or installed yet.
                        Return
                    End If

                Else    ' Download LanraLor Upgrade Service from AWS

                    ' DidVerifyFileUsingMD5Hash decides whether a cached upgradesvc2.msi is
                    ' reused: when the file in TempInstallPath matches the published hash, the
                    ' download is skipped. For example, a second run finds the same file and hash
                    ' and goes straight on. Once a new .md5 is published, the check fails and the
                    ' file is downloaded again to the same path.
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\upgradesvc2.msi", downloadLanraLorUpgradeMD5Hash) Then
                        casaUpgradeSvcSetupFile = TempInstallPath & "\upgradesvc2.msi"
                        Trace.WriteLine("Latest LanraLor Upgrade Service msi file already downloaded")

                    Else

                        '----------------------------------------
                        ' Reset Tile and Downloading Step Name
                        '----------------------------------------
                        Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        ' Title and SubTitle switch to the downloading text only when a download
                        ' is needed. A run where every package is local or already cached never
                        ' shows the downloading title for these packages.
                        SubTitle = Languages.TranslationSvc.GetString("INS_DownloadUpgradeSvc", "Downloading LanraLor Upgrade Server Service")
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadUpgradeSvcStep", "Downloading LanraLor Upgrade Server Service...")

                        ' The path is set before the download so that DownloadFileFromCloud writes
                        ' to the same cache location the MD5 check reads on the next run.
                        casaUpgradeSvcSetupFile = TempInstallPath & "\upgradesvc2.msi"
                        Call Application.DoEvents()

                        ' The trace prints a literal bucket label followed by the key; the bucket
                        ' actually passed to DownloadFileFromCloud is BucketName.
                        Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix & "/upgradesvc2.msi")
                        If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/upgradesvc2.msi", casaUpgradeSvcSetupFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor Upgrade Service setup file")
                        Else
                            ' A failed download of a required package ends the whole run through
                            ' InstallErrors and Return, in contrast to the OEM files, whose
                            ' failures are tolerated.
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                            Trace.WriteLine("Failed to downloaded LanraLor Upgrade Service setup file")
                            InstallErrors = True
                            Return
                        End If
                    End If

                End If

                '----------------------------------------
                ' Download VC++ 2005 SP1 ATL library setup file
                '----------------------------------------
                ProgressBarStart(ProcessStepEnum.DownloadComponents)

                ' Each VC++ runtime is resolved through a three-way chain. First comes the copy
                ' beside the installer, when LocalInstall is set and the file exists. Next comes a
                ' cached copy in TempInstallPath that matches the shared .md5. Last comes a
                ' download. Unlike the product packages, a local install missing the file falls
                ' through to the cache or the network instead of failing.
                Dim vc2005MD5Hash As String = DownloadStringFromCloud(BucketName, cloudSharedPrefix + "/vcredist_x86.md5")
                If LocalInstall AndAlso (System.IO.File.Exists(LocalInstallPath & "\" & vc2005SetupFileName)) Then
                    vc2005SetupFile = LocalInstallPath & "\" & vc2005SetupFileName
                    Trace.WriteLine("Found VC++ x86 library")

                ElseIf Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & vc2005SetupFileName, vc2005MD5Hash) Then
                    vc2005SetupFile = TempInstallPath & "\" & vc2005SetupFileName
                    Trace.WriteLine("VC++ x86 library already downloaded")

                Else
                    '----------------------------------------
                    ' Reset Tile and Downloading Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingVC2005", "Downloading VC++ x86 Library...")

                    ' The cache file name is vc2005SetupFileName, the same file the verify step
                    ' above reads. The cloud key on the download line names vcredist_x86.exe under
                    ' cloudSharedPrefix.
                    vc2005SetupFile = TempInstallPath & "\" & vc2005SetupFileName

                    Call Application.DoEvents()
                    Trace.WriteLine("Downloading: lanralor-public:" & cloudSharedPrefix + "/vcredist_x86.exe")

                    If DownloadFileFromCloud(BucketName, cloudSharedPrefix + "/vcredist_x86.exe", vc2005SetupFile) Then
                        Trace.WriteLine("Successfully downloaded VC++ x86 library")

                    Else
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                        Trace.WriteLine("Failed to downloaded VC++ x86 library")
                        InstallErrors = True
                        ' Without the runtime installer the run stops here, before any component
                        ' has been removed.
                        Return
                    End If

                End If

                '----------------------------------------
                ' Download VC++ 2010 ATL library setup file
                '----------------------------------------
                Dim vc2010MD5Hash As String = DownloadStringFromCloud(BucketName, cloudSharedPrefix + "/vcredist_x86_2010.md5")
                ' The 2010 runtime uses the same local, cache, download order as the 2005 one,
                ' with vcredist_x86_2010.exe and its own .md5 from the shared prefix.
                If LocalInstall AndAlso (System.IO.File.Exists(LocalInstallPath & "\" & vc2010SetupFileName)) Then
                    vc2010SetupFile = LocalInstallPath & "\" & vc2010SetupFileName
                    Trace.WriteLine("Found VC++ 2010 library")

                ElseIf Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & vc2010SetupFileName, vc2010MD5Hash) Then
                    vc2010SetupFile = TempInstallPath & "\" & vc2010SetupFileName
                    Trace.WriteLine("Latest VC++ 2010 library already downloaded")

                Else
                    '----------------------------------------
                    ' Reset Tile and Downloading Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingVC2010", "Downloading VC++ 2010 Library...")

                    vc2010SetupFile = TempInstallPath & "\" & vc2010SetupFileName

                    Call Application.DoEvents()
                    Trace.WriteLine("Downloading: lanralor-public:" & cloudSharedPrefix + "/vcredist_x86_2010.exe")

                    If DownloadFileFromCloud(BucketName, cloudSharedPrefix + "/vcredist_x86_2010.exe", vc2010SetupFile) Then
                        Trace.WriteLine("Successfully downloaded VC++ 2010 library")

                    Else
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                        Trace.WriteLine("Failed to downloaded VC++ 2010 library")
                        InstallErrors = True
                        Return
                    End If

                End If

                '----------------------------------------
                ' Download VC++ 2015 - 2022 ATL library setup file
                '----------------------------------------
                ProgressBarStart(ProcessStepEnum.DownloadComponents)

                Dim vc2022MD5Hash As String = DownloadStringFromCloud(BucketName, cloudSharedPrefix + "/vcredist_x86_2022.md5")
                ' The third runtime is stored as vcredist_x86_2022.exe and checked against
                ' vcredist_x86_2022.md5, following the same local, cache, download order.
                If LocalInstall AndAlso (System.IO.File.Exists(LocalInstallPath & "\" & vc2015SetupFileName)) Then
                    vc2015SetupFile = LocalInstallPath & "\" & vc2015SetupFileName
                    Trace.WriteLine("Found VC++ 2015-2022 library")

                ElseIf Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & vc2015SetupFileName, vc2022MD5Hash) Then
                    vc2015SetupFile = TempInstallPath & "\" & vc2015SetupFileName
                    Trace.WriteLine("Latest VC++ 2015-2022 library already downloaded")

                Else
                    '----------------------------------------
                    ' Reset Tile and Downloading Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingVC2015", "Downloading VC++ 2015-2022 Library...")

                    vc2015SetupFile = TempInstallPath & "\" & vc2015SetupFileName

                    Call Application.DoEvents()
                    Trace.WriteLine("Downloading: lanralor-public:" & cloudSharedPrefix + "/vcredist_x86_2022.exe")

                    If DownloadFileFromCloud(BucketName, cloudSharedPrefix + "/vcredist_x86_2022.exe", vc2015SetupFile) Then
                        Trace.WriteLine("Successfully downloaded VC++ 2015-2022 library")

                    Else
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                        Trace.WriteLine("Failed to downloaded VC++ 2015-2022 library")
                        InstallErrors = True
                        Return
                    End If

                End If

                '----------------------------------------
                ' Download Windows Service setup file
                '----------------------------------------
                casaServiceSetupFileName = "winservice.msi"

                ' The main service package is mandatory in both modes. A local install without
                ' winservice.msi, or a download that fails, ends the run with InstallErrors set.
                Dim downloadCasaServiceMD5Hash As String = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/winservice.md5")

                ' ProgressBarStart is called with DownloadComponents again before several package
                ' groups, so each group begins the same progress step anew.
                ProgressBarStart(ProcessStepEnum.DownloadComponents)
                If LocalInstall Then
                    If System.IO.File.Exists(LocalInstallPath & "\" & casaServiceSetupFileName) Then
                        casaServiceSetupFile = LocalInstallPath & "\" & casaServiceSetupFileName
                        Trace.WriteLine("Found LanraLor Windows Service Setup file")

                    Else
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_WinServiceFileNotFound", "Error winservice.msi files not found")
                        Trace.WriteLine("Failed to find LanraLor Multi-Room Music Server Service setup file(s)")
                        InstallErrors = True
                        Return
                    End If

                Else    ' Download LanraLor Windows Service from AWS

                    ' A cached winservice.msi is reused only when its MD5 matches
                    ' downloadCasaServiceMD5Hash, which was fetched from the product prefix just
                    ' above.
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & casaServiceSetupFileName, downloadCasaServiceMD5Hash) Then
                        casaServiceSetupFile = TempInstallPath & "\" & casaServiceSetupFileName
                        Trace.WriteLine("Latest LanraLor Multi-Room Music Server msi file already downloaded")

                    Else
                        '----------------------------------------
                        ' Reset Tile and Downloading Step Name
                        '----------------------------------------
                        Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingMusicServerStep", "Downloading LanraLor Multi-Room Music Server Service...")

                        ' As for every downloaded package, the destination is TempInstallPath plus
                        ' the package name, which is exactly the file the MD5 check reads. A
                        ' change to one of the two must also be made to the other, or the cache
                        ' will never match.
                        casaServiceSetupFile = TempInstallPath & "\" & casaServiceSetupFileName
                        Call Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/winservice.msi")
                        If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/winservice.msi", casaServiceSetupFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor Windows Service setup file")
                        Else

                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                            Trace.WriteLine("Failed to downloaded LanraLor Multi-Room Music Server Service setup file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If

                '----------------------------------------
                ' Download Indexer Windows Service setup file and install LanraLor Indexing Service
                '----------------------------------------

                If InstallIndexerSvc Then

                    ' Reassigns the value the variable was initialised with. The indexer block
                    ' runs only when InstallIndexerSvc is set, and the indexer install and its
                    ' firewall rule later test the same flag.
                    casaIndexerSetupFileName = "indexer.msi"

                    ' The indexer hash is fetched only inside this block, so a run without the
                    ' indexer makes no request for indexer.md5.
                    Dim downloadCasaIndexerMD5Hash As String = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/indexer.md5")

                    ProgressBarStart(ProcessStepEnum.DownloadComponents)

                    ' A missing local indexer.msi, or a failed indexer download, stops the whole
                    ' run even though the indexer is optional. InstallIndexerSvc only decides
                    ' whether the package is resolved at all.
                    If LocalInstall Then

                        If System.IO.File.Exists(LocalInstallPath & "\" & casaIndexerSetupFileName) Then
                            casaIndexerSetupFile = LocalInstallPath & "\" & casaIndexerSetupFileName
                            Trace.WriteLine("Found LanraLor Indexer Service Setup file")

                        Else
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_IndexerServiceFileNotFound", "Error indexer.msi files not found")
                            Trace.WriteLine("Failed to find LanraLor Indexer Service setup file(s)")
                            InstallErrors = True
                            Return
                        End If

                    Else    ' Download LanraLor Indexer Service from AWS

                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & casaIndexerSetupFileName, downloadCasaIndexerMD5Hash) Then
                            casaIndexerSetupFile = TempInstallPath & "\" & casaIndexerSetupFileName
                            Trace.WriteLine("Latest LanraLor Indexer Service msi file already downloaded")

                        Else
                            Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingIndexerService", "Downloading LanraLor Indexer Service")
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingIndexerServiceStep", "Downloading LanraLor Indexer Service...")

                            casaIndexerSetupFile = TempInstallPath & "\" & casaIndexerSetupFileName
                            Call Application.DoEvents()

                            Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/indexer.msi")
                            If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/indexer.msi", casaIndexerSetupFile) Then
                                Trace.WriteLine("Successfully downloaded LanraLor Indexer Service setup file")
                            Else

                                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                                Trace.WriteLine("Failed to downloaded LanraLor Indexer Service setup file")
                                InstallErrors = True
                                Return
                            End If
                        End If
                    End If

                End If

                '----------------------------------------
                ' Download KNX Driver Windows Service setup file
                '----------------------------------------
                If InstallKNXSvc Then

                    ' The KNX package follows the indexer pattern. It is resolved only when
                    ' InstallKNXSvc is set, is fatal on a missing local file or a failed download,
                    ' and is cached as CasaKnxSvc.msi with CasaKnxSvc.md5 as its hash.
                    Dim downloadKNXMD5Hash As String = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/CasaKnxSvc.md5")

                    ProgressBarStart(ProcessStepEnum.DownloadComponents)

                    If LocalInstall Then

                        If System.IO.File.Exists(LocalInstallPath & "\" & casaKnxSetupFileName) Then
                            casaKnxSetupFile = LocalInstallPath & "\" & casaKnxSetupFileName
                            Trace.WriteLine("Found KNX Driver for LanraLor setup file")

                        Else
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_KNXServiceFileNotFound", "Error CasaKnxSvc.msi files not found")
                            Trace.WriteLine("Failed to find KNX Driver for LanraLor setup file")
                            InstallErrors = True
                            Return
                        End If

                    Else    ' Download LanraLor KNX Driver from AWS

                        ' Cache-hit example: TempInstallPath already holds CasaKnxSvc.msi from a
                        ' previous run, and its MD5 equals the content of CasaKnxSvc.md5.
                        ' casaKnxSetupFile then points at that file, and no download or title
                        ' change happens.
                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & casaKnxSetupFileName, downloadKNXMD5Hash) Then
                            casaKnxSetupFile = TempInstallPath & "\" & casaKnxSetupFileName
                            Trace.WriteLine("Latest KNX Driver for LanraLor msi file already downloaded")

                        Else
                            '----------------------------------------
                            ' Reset Tile and Downloading Step Name
                            '----------------------------------------
                            Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingKnxDriver", "Downloading KNX Driver for LanraLor")
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingKnxDriverStep", "Downloading KNX Driver for LanraLor...")

                            casaKnxSetupFile = TempInstallPath & "\" & casaKnxSetupFileName
                            Call Application.DoEvents()

                            Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/CasaKnxSvc.msi")
                            If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/CasaKnxSvc.msi", casaKnxSetupFile) Then
                                Trace.WriteLine("Successfully downloaded KNX Driver for LanraLor setup file")
                            Else

                                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                                Trace.WriteLine("Failed to download KNX Driver for LanraLor setup file")
                                InstallErrors = True
                                Return
                            End If
                        End If

                    End If

                End If


                '----------------------------------------
                ' Download CasaDev setup file
                '----------------------------------------
                If IsDevToolInstallationRequired Then
                    ' The developer tool differs from the other packages in one case. A missing
                    ' local CasaDev.msi only sets InstallWarnings and leaves casaDevToolSetupFile
                    ' Nothing, while a failed download still ends the run.
                    Dim Md5HashCasaDev As String = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/CasaDev.md5")
                    ProgressBarStart(ProcessStepEnum.DownloadComponents)

                    If LocalInstall Then
                        If System.IO.File.Exists(LocalInstallPath & "\CasaDev.msi") Then
                            casaDevToolSetupFile = LocalInstallPath & "\CasaDev.msi"
                            Trace.WriteLine("Found CasaDev Setup file")

                        Else
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DevToolFileNotFound", "Error CasaDev.msi files not found")
                            Trace.WriteLine("Failed to find CasaDev Setup file")
                            InstallWarnings = True
                        End If

                    Else

                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\CasaDev.msi", Md5HashCasaDev) Then
                            casaDevToolSetupFile = TempInstallPath & "\CasaDev.msi"
                            Trace.WriteLine("Latest CasaDev Setup file already downloaded")

                        Else
                            '----------------------------------------
                            ' Reset Tile and Downloading Step Name
                            '----------------------------------------
                            Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingDevTool", "Downloading Developer Tools")
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingDevToolStep", "Downloading Developer Tools...")

                            casaDevToolSetupFile = TempInstallPath & "\CasaDev.msi"
                            Call Application.DoEvents()

                            Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/CasaDev.msi")
                            If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/CasaDev.msi", casaDevToolSetupFile) Then

                                Trace.WriteLine("Successfully downloaded CasaDev Setup file")
                            Else
                                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                                Trace.WriteLine("Failed to downloaded CasaDev Setup file")
                                InstallErrors = True
                                Return
                            End If
                        End If

                    End If
                End If

                '-------------------------------------------
                ' Preserve existing License Key and Activated Code
                ' from existing LanraLorSrv.exe.config file
                '-------------------------------------------
                If System.IO.File.Exists(lanraLorSvcConfig) Then
                    ' These reads happen only in a full run and before the uninstall phase, while
                    ' the old config files are still in place. The lists are held in memory and
                    ' written back only after the main service package installs successfully. A
                    ' file that does not exist leaves its list Nothing.
                    lanraLorAppSettings = Support.HelperFunctions.LoadAppSettings(lanraLorSvcConfig)
                End If

                ' Each of the six configs is checked and loaded on its own, so any subset can be
                ' captured. The write-back after installation uses the same six paths, one
                ' UpdateAppSettingsSection call each.
                If System.IO.File.Exists(casaZeroConfigHelperSvcConfig) Then
                    zeroConfigAppSettings = Support.HelperFunctions.LoadAppSettings(casaZeroConfigHelperSvcConfig)
                End If

                If System.IO.File.Exists(casaIndexerSvcConfig) Then
                    casaIndexerAppSettings = Support.HelperFunctions.LoadAppSettings(casaIndexerSvcConfig)
                End If

                If System.IO.File.Exists(casaHDLSvcConfig) Then
                    casaHDLAppSettings = Support.HelperFunctions.LoadAppSettings(casaHDLSvcConfig)
                End If

                If System.IO.File.Exists(casaKnxSvcConfig) Then
                    casaKnxSvcAppSettings = Support.HelperFunctions.LoadAppSettings(casaKnxSvcConfig)
                End If

                If System.IO.File.Exists(casaPubNubRelaySvcConfig) Then
                    casaPubNubRelaySvcAppSettings = Support.HelperFunctions.LoadAppSettings(casaPubNubRelaySvcConfig)
                End If

                '-------------------------------------------
                ' Download the latest Bonjour setup file
                '-------------------------------------------
                If BonjourVersion Is Nothing Then
                    ' A package is resolved only when BonjourVersion is Nothing; when it has a
                    ' value, the Else branch just traces that it is installed, and
                    ' bonjourInstallFile stays Nothing. PlatformType chooses the package and its
                    ' hash: Bonjour64.msi with Bonjour64.md5 on x64, and Bonjour.msi with
                    ' Bonjour.md5 otherwise.
                    Dim Md5HashBonjour As String

                    Dim bonjourPlatformType As String
                    If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                        bonjourPlatformType = "Bonjour64.msi"
                        Md5HashBonjour = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/Bonjour64.md5")
                        Trace.WriteLine("Installing 64-bit version of Bonjour")
                    Else
                        bonjourPlatformType = "Bonjour.msi"
                        Md5HashBonjour = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/Bonjour.md5")
                        Trace.WriteLine("Installing 32-bit version of Bonjour")
                    End If

                    If LocalInstall Then
                        If System.IO.File.Exists(LocalInstallPath & "\" & bonjourPlatformType) Then
                            bonjourInstallFile = LocalInstallPath & "\" & bonjourPlatformType
                            Trace.WriteLine("Found Bonjour installation file")

                        Else
                            ' The expected file name is formatted into the translated message, so
                            ' the label shows which platform package was missing.
                            InstallStepLbl.Text = String.Format(Languages.TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), bonjourPlatformType)
                            Trace.WriteLine(String.Format("Failed to find {0} file", bonjourPlatformType))
                            InstallErrors = True
                            Return
                        End If

                    Else    ' Download Bonjour setup file from AWS

                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & bonjourPlatformType, Md5HashBonjour) Then
                            bonjourInstallFile = TempInstallPath & "\" & bonjourPlatformType
                            Trace.WriteLine("Latest Bonjour msi file already downloaded")

                        Else
                            '----------------------------------------
                            ' Reset Tile and Downloading Step Name
                            '----------------------------------------
                            Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingBonjour", "Downloading Apple Bonjour Installer")
                            InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingBonjourStep", "Downloading Apple Bonjour Installer...")

                            bonjourInstallFile = TempInstallPath & "\" & bonjourPlatformType
                            ' Progress is set to 40 within DownloadComponents just before this
                            ' download. The web-package downloads below use the same value.
                            ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                            Call Application.DoEvents()

                            Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/" & bonjourPlatformType)
                            If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/" + bonjourPlatformType, bonjourInstallFile) Then
                                Trace.WriteLine("Successfully downloaded Bonjour installation file")
                            Else

                                ' Unlike most failed downloads above, this branch writes no
                                ' message to InstallStepLbl, and the same holds for the four web
                                ' packages below. When the run stops here, the label keeps its
                                ' downloading text.
                                Trace.WriteLine("Failed to download Bonjour installation file")
                                InstallErrors = True
                                Return
                            End If
                        End If
                    End If

                Else
                    Trace.WriteLine("Bonjour is already installed")
                End If

                '----------------------------------------
                ' Download Web Application Service setup file
                '----------------------------------------
                Dim casaWebAppServiceSetupFileName As String
                Dim casaWebAppServiceSetupMD5Hash As String

                ' Chooses webservicex64.msi or webservice.msi by PlatformType, with the matching
                ' .md5. The same test is repeated after installation to pick the key passed to
                ' SaveLatestVersionInstalled.
                If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                    casaWebAppServiceSetupFileName = "webservicex64.msi"
                    casaWebAppServiceSetupMD5Hash = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/webservicex64.md5")

                    Trace.WriteLine("Installing 64-bit version of Web Application")
                Else
                    casaWebAppServiceSetupFileName = "webservice.msi"
                    casaWebAppServiceSetupMD5Hash = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/webservice.md5")

                End If

                If LocalInstall Then
                    If System.IO.File.Exists(LocalInstallPath & "\" & casaWebAppServiceSetupFileName) Then
                        casaWebAppFile = LocalInstallPath & "\" & casaWebAppServiceSetupFileName
                        Trace.WriteLine("Found LanraLor Web Application file")

                    Else
                        InstallStepLbl.Text = String.Format(Languages.TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), casaWebAppServiceSetupFileName)
                        Trace.WriteLine(String.Format("Failed to find {0} file", casaWebAppServiceSetupFileName))
                        InstallErrors = True
                        Return

                    End If

                Else    ' Download LanraLor Web Application from AWS

                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & casaWebAppServiceSetupFileName, casaWebAppServiceSetupMD5Hash) Then
                        casaWebAppFile = TempInstallPath & "\" & casaWebAppServiceSetupFileName
                        Trace.WriteLine("Latest LanraLor Web Application msi file already downloaded")

                    Else
                        '----------------------------------------
                        ' Reset Tile and Downloading Step Name
                        '----------------------------------------
                        Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingWebApp", "Downloading LanraLor Web Application")
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingWebAppStep", "Downloading LanraLor Web Application...")

                        casaWebAppFile = TempInstallPath & "\" & casaWebAppServiceSetupFileName
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Call Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/" & casaWebAppServiceSetupFileName)
                        If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/" + casaWebAppServiceSetupFileName, casaWebAppFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor Web Application file")

                        Else
                            Trace.WriteLine("Failed to download LanraLor Web Application file")
                            InstallErrors = True
                            Return

                        End If
                    End If

                End If

                '----------------------------------------
                ' Load the LanraLorWebConfig to get the appSettings tags
                '----------------------------------------
                If webConfig IsNot Nothing Then
                    ' The current web.config is read before the old web packages are uninstalled.
                    ' iisAppSettings is written back into the new web.config near the end, merged
                    ' with the OEM settings when an OEM vendor supplied them.
                    If File.Exists(webConfig) Then
                        iisAppSettings = Support.HelperFunctions.LoadAppSettings(webConfig)
                    End If
                End If

                '----------------------------------------
                ' Now download the Single Page Web Application - casawebapp.msi
                '----------------------------------------
                Dim casaWebAppOnlyFileName = "casawebapp.msi"
                ' casawebapp.md5 is fetched even for a local install. casawebapp.msi has no
                ' platform variant, and a missing local file or failed download stops the run like
                ' the other web packages.
                Dim casaWebAppOnlyMD5Hash As String = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/casawebapp.md5")

                If LocalInstall Then
                    If System.IO.File.Exists(LocalInstallPath & "\" & casaWebAppOnlyFileName) Then
                        casaWebAppOnlyFile = LocalInstallPath & "\" & casaWebAppOnlyFileName
                        Trace.WriteLine("Found LanraLor Web Application file")

                    Else
                        InstallStepLbl.Text = String.Format(Languages.TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), casaWebAppOnlyFileName)
                        Trace.WriteLine(String.Format("Failed to find {0} file", casaWebAppOnlyFileName))
                        InstallErrors = True
                        Return
                    End If

                Else    ' Download LanraLor Web Application from AWS

                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & casaWebAppOnlyFileName, casaWebAppOnlyMD5Hash) Then
                        casaWebAppOnlyFile = TempInstallPath & "\" & casaWebAppOnlyFileName
                        Trace.WriteLine("Latest LanraLor Web Application msi file already downloaded")

                    Else
                        '----------------------------------------
                        ' Reset Tile and Downloading Step Name
                        '----------------------------------------
                        Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingWebApp", "Downloading LanraLor Single Page Web Application")
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingWebAppStep", "Downloading LanraLor Single Page Web Application...")

                        casaWebAppOnlyFile = TempInstallPath & "\" & casaWebAppOnlyFileName
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Call Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/" & casaWebAppOnlyFileName)
                        If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/" + casaWebAppOnlyFileName, casaWebAppOnlyFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor Single Page Web Application file")

                        Else
                            Trace.WriteLine("Failed to download LanraLor Single Page Web Application file")
                            InstallErrors = True
                            Return

                        End If
                    End If

                End If
                '----------------------------------------
                ' Now download the Single Page Web Application X - LanraLorX.msi
                '----------------------------------------
                Dim lanraLorXFileName = "LanraLorX.msi"
                ' LanraLorX.msi is resolved the same way. The install phase runs it after
                ' casawebapp.msi, with the same app pool and its own log file.
                Dim lanraLorXMD5Hash As String = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/LanraLorX.md5")

                If LocalInstall Then
                    If System.IO.File.Exists(LocalInstallPath & "\" & lanraLorXFileName) Then
                        lanraLorXWebAppFile = LocalInstallPath & "\" & lanraLorXFileName
                        Trace.WriteLine("Found LanraLor Web Application file")

                    Else
                        InstallStepLbl.Text = String.Format(Languages.TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), lanraLorXFileName)
                        Trace.WriteLine(String.Format("Failed to find {0} file", lanraLorXFileName))
                        InstallErrors = True
                        Return
                    End If

                Else    ' Download LanraLor X from AWS

                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & lanraLorXFileName, lanraLorXMD5Hash) Then
                        lanraLorXWebAppFile = TempInstallPath & "\" & lanraLorXFileName
                        Trace.WriteLine("Latest LanraLorX Web Application msi file already downloaded")

                    Else
                        '----------------------------------------
                        ' Reset Tile and Downloading Step Name
                        '----------------------------------------
                        Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingLanraLorXApp", "Downloading LanraLorX Web Application")
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingLanraLorXAppStep", "Downloading LanraLorX Web Application...")

                        lanraLorXWebAppFile = TempInstallPath & "\" & lanraLorXFileName
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Call Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/" & lanraLorXFileName)
                        If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/" + lanraLorXFileName, lanraLorXWebAppFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLorX Web Application file")

                        Else
                            Trace.WriteLine("Failed to download LanraLorX Web Application file")
                            InstallErrors = True
                            Return

                        End If
                    End If

                End If

                '----------------------------------------
                ' Download Web Setup Application setup file
                '----------------------------------------
                Dim casaWebSetupFileName As String
                Dim casaWebSetupMD5Hash As String

                ' The web setup package is chosen by platform like the web service package. After
                ' installing it, the same platform test picks CasaSetup64 or CasaSetup for
                ' SaveLatestVersionInstalled.
                If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                    casaWebSetupFileName = "CasaSetup64.msi"
                    casaWebSetupMD5Hash = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/CasaSetup64.md5")
                    Trace.WriteLine("Installing 64-bit version of Web Setup")
                Else
                    casaWebSetupFileName = "CasaSetup.msi"
                    casaWebSetupMD5Hash = DownloadStringFromCloud(BucketName, cloudFilesPrefix + "/CasaSetup.md5")
                End If

                If LocalInstall Then
                    If System.IO.File.Exists(LocalInstallPath & "\" & casaWebSetupFileName) Then
                        casaWebSetupFile = LocalInstallPath & "\" & casaWebSetupFileName
                        Trace.WriteLine("Found LanraLor Web Setup file")

                    Else
                        InstallStepLbl.Text = String.Format(Languages.TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), casaWebSetupFileName)
                        Trace.WriteLine(String.Format("Failed to find {0} file", casaWebSetupFileName))
                        InstallErrors = True
                        Return

                    End If

                Else    ' Download LanraLor Web Setup App from AWS

                    ' The cached file name differs by platform, so an x64 and an x86 package can
                    ' sit side by side in TempInstallPath, each checked against its own hash.
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(TempInstallPath & "\" & casaWebSetupFileName, casaWebSetupMD5Hash) Then
                        casaWebSetupFile = TempInstallPath & "\" & casaWebSetupFileName
                        Trace.WriteLine("Latest LanraLor Web Setup msi file already downloaded")

                    Else
                        '----------------------------------------
                        ' Reset Tile and Downloading Step Name
                        '----------------------------------------
                        Title = Languages.TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        SubTitle = Languages.TranslationSvc.GetString("INS_DownloadingCasaSetup", "Downloading LanraLor Web Setup")
                        InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_DownloadingCasaSetupStep", "Downloading LanraLor Web Setup...")

                        casaWebSetupFile = TempInstallPath & "\" & casaWebSetupFileName
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Call Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & cloudFilesPrefix + "/" & casaWebSetupFileName)
                        If DownloadFileFromCloud(BucketName, cloudFilesPrefix + "/" + casaWebSetupFileName, casaWebSetupFile) Then
                            Trace.WriteLine("Successfully downloaded LanraLor Web Setup file")

                        Else
                            Trace.WriteLine("Failed to download LanraLor Web Setup file")
                            InstallErrors = True
                            Return

                        End If
                    End If

                End If
            End If

            '----------------------------------------
            ' Uninstall ALL LanraLor apps
            '----------------------------------------
            If UninstallOnly Or IsLanraLorServicePrevInstalled Or IsLanraLorWebSetupAppPrevInstalled Then

                '----------------------------------------
                ' Uninstall any existing LanraLor Web Setup file
                '----------------------------------------
                If IsLanraLorWebSetupAppPrevInstalled Then

                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    ' The uninstall block runs for an uninstall-only run, or when the main service
                    ' or the web setup was installed before. Each removal inside is gated by its
                    ' own detection flag. All removals use msiexec /x with a detected product code
                    ' or version value. Most failures are recorded as warnings or traces so that
                    ' the sequence continues.
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallCasaSetup", "Uninstalling LanraLor Web Setup")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallCasaSetupStep", "Uninstalling LanraLor Web Setup...")

                    ' Each removal starts its own progress step and pumps messages before msiexec
                    ' runs, so the new label is visible while the removal blocks the thread.
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebSetupApp)
                    Call Application.DoEvents()
                    ' The /x target is LanraLorWebSetupAppPrevInstalledVersion, giving for example
                    ' /x <value> /quiet. Only on success is ClearAspNetTempFolder called, here
                    ' with casasetup, and with lanralor and casadev for the web application and
                    ' developer tool below.
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebSetupApp, "/x " & LanraLorWebSetupAppPrevInstalledVersion & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Web Setup")
                        ClearAspNetTempFolder("casasetup")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Web Setup")
                        ' A failed removal is recorded as a warning rather than an error:
                        ' InstallErrors is set to False and InstallWarnings to True, so the run
                        ' goes on to the install phase. The same pair of assignments follows each
                        ' web-package removal below.
                        InstallErrors = False
                        InstallWarnings = True
                    End If

                End If

                ' The web application is removed only inside this outer block. It is left in place
                ' when UninstallOnly, IsLanraLorServicePrevInstalled and
                ' IsLanraLorWebSetupAppPrevInstalled are all False.
                If IsLanraLorWebAppPrevInstalled Then
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------

                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallWebApp", "Uninstalling LanraLor Web Application")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallWebAppStep", "Uninstalling LanraLor Web Application...")

                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebApp)
                    Call Application.DoEvents()
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebApp, "/x " & LanraLorWebAppPrevInstalledVersion & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Web Application")
                        ClearAspNetTempFolder("lanralor")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Web Application")
                        InstallErrors = False
                        InstallWarnings = True
                    End If
                End If
                '-------------------------------------
                ' Uninstall Single Page Web App
                '-------------------------------------
                If WebAppInstalledVersion = 2 Then
                    ' The single page application is removed by LanraLorWebApp2GUID only when
                    ' WebAppInstalledVersion equals 2. No ASP.NET temp folder is cleared after
                    ' this removal.
                    Trace.WriteLine("Uninstalling LanraLor Web App GUID: " & LanraLorWebApp2GUID)
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallWebApp", "Uninstalling LanraLor Single Page Web Application")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallWebAppStep", "Uninstalling LanraLor Single Page Web Application...")

                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebApp)
                    Call Application.DoEvents()
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebApp, "/x " & LanraLorWebApp2GUID & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Single Page Web Application")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Single Page Web Application")
                        InstallErrors = False
                        InstallWarnings = True
                    End If
                End If
                '-------------------------------------
                ' Uninstall Single Page Web App X
                '-------------------------------------
                If IsLanraLorXWebAppInstalled Then
                    ' Removed by LanraLorXWebAppGUID when IsLanraLorXWebAppInstalled is set,
                    ' reusing the UninstallLanraLorWebApp progress step.
                    Trace.WriteLine("Uninstalling LanraLorX Web App GUID: " & LanraLorXWebAppGUID)
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallLanraLorXApp", "Uninstalling LanraLorX Web Application")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallLanraLorXAppStep", "Uninstalling LanraLorX Web Application...")

                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebApp)
                    Call Application.DoEvents()
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebApp, "/x " & LanraLorXWebAppGUID & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLorX Web Application")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLorX Web Application")
                        InstallErrors = False
                        InstallWarnings = True
                    End If
                End If

                ' The developer tool is removed only when both IsDevToolInstallationRequired and
                ' IsDevToolPrevInstalled are set, so in an uninstall-only run it stays unless the
                ' first flag is also set. A failed removal is only traced.
                If IsDevToolInstallationRequired AndAlso IsDevToolPrevInstalled Then
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallDevTool", "Uninstalling Developer Tools")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallDevToolStep", "Uninstalling Developer Tools...")
                    ProgressBarStart(ProcessStepEnum.UninstallDevTool)
                    Call Application.DoEvents()

                    If RunMSIExec(ProcessStepEnum.UninstallDevTool, "/x " & DevToolGUID & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled CasaDev Developer Tool")
                        ClearAspNetTempFolder("casadev")

                    Else
                        Trace.WriteLine("Failed to Uninstall CasaDev Developer Tool")
                    End If
                End If

                ' Services are stopped after the web packages are removed and before the service
                ' packages are uninstalled. DisableBonjour is passed through to StopServices. If
                ' stopping fails, the run ends with InstallErrors set; some components may already
                ' have been removed by then, and the trace asks for a manual stop and a rerun.
                If Not Support.HelperFunctions.StopServices(DisableBonjour) Then
                    Trace.WriteLine("Failed to stop the LanraLor Multi-Room Music services. Try stopping these " & vbCrLf &
                                    "service manually using the 'Services' applet in the Administration Tools, then" & vbCrLf &
                                    "re-run the LanraLor install or uninstall application.")
                    InstallErrors = True
                    Return
                End If

                ' When IsSqueezeBoxUninstallRequired is set, the SqueezeTray process is killed and
                ' SqueezeBoxServiceName is unregistered here. Its uninstaller runs separately at
                ' the very end of the method.
                If IsSqueezeBoxUninstallRequired Then
                    KillProcess("SqueezeTray")
                    UnRegisterService(SqueezeBoxServiceName)
                End If

                '----------------------------------------
                ' Uninstall LanraLor Upgrade Service
                '----------------------------------------
                If IsLanraLorUpgradeSvcInstalled Then
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------
                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallUpgradeSvc", "Uninstalling LanraLor Upgrade Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallUpgradeSvcStep", "Uninstalling LanraLor Upgrade Service...")

                    ' The upgrade, indexer and KNX removals only trace a failure. None of them
                    ' changes InstallErrors or InstallWarnings, and each is removed only when its
                    ' own detection flag is set.
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorUpgradeService)
                    Call Application.DoEvents()

                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorUpgradeService, "/x " & LanraLorUpgradeSvcGUID & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Upgrade Service")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Upgrade Service")
                    End If
                End If

                '----------------------------------------
                ' Uninstall LanraLor Indexer Windows Service
                '----------------------------------------
                If IsLanraLorIndexerPrevInstalled Then
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------

                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallIndexerService", "Uninstalling LanraLor Indexer Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallIndexerServiceStep", "Uninstalling LanraLor Indexer Service...")

                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorIndexerService)
                    Call Application.DoEvents()

                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorIndexerService, "/x " & LanraLorIndexerSvcGUID & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Indexer Service")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Indexer Service")
                    End If
                End If

                '----------------------------------------
                ' Uninstall KNX Driver for LanraLor
                '----------------------------------------
                If IsCasaKnxSvcPrevInstalled Then
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------

                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallKnxDriver", "Uninstalling KNX Driver for LanraLor")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallKnxDriverStep", "Uninstalling KNX Driver for LanraLor...")

                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorKNXService)
                    Call Application.DoEvents()

                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorKNXService, "/x " & CasaKnxSvcGUID & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled KNX Driver for LanraLor")
                    Else
                        Trace.WriteLine("Failed to Uninstall KNX Driver for LanraLor")
                    End If
                End If

                '----------------------------------------
                ' Uninstall LanraLor Windows Service
                '----------------------------------------
                If IsLanraLorServicePrevInstalled Then
                    '----------------------------------------
                    ' Reset Tile and Uninstalling Step Name
                    '----------------------------------------

                    Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_UninstallMusicServer", "Uninstalling LanraLor Multi-Room Music Server Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallMusicServerStep", "Uninstalling LanraLor Multi-Room Music Server Service...")

                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWinService)
                    Call Application.DoEvents()

                    ' DeletePreviousShortcuts and DeleteLanraLorAppAndPorts run whether or not
                    ' msiexec succeeded, as long as the service had been detected as installed.
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWinService, "/x " & LanraLorServiceGUID & quietOnCommandLine) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Multi-Room Music Server Service")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Multi-Room Music Server Service")
                    End If
                    DeletePreviousShortcuts()
                    Call Support.HelperFunctions.DeleteLanraLorAppAndPorts()
                End If
            End If


            '----------------------------------------
            ' Install Latest LanraLor Upgrade Service
            '----------------------------------------
            If Not UninstallOnly Then

                '----------------------------------------
                ' Reset Tile and Installing Step Name
                '----------------------------------------
                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")

                ' In a full run this path is always set, since the download phase either resolves
                ' upgradesvc2.msi or returns. The test only guards the variable.
                If casaUpgradeSvcSetupFile IsNot Nothing Then
                    SubTitle = Languages.TranslationSvc.GetString("INS_InstallUpgradeSvc", "Installing LanraLor Upgrade Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallUpgradeSvcStep", "Installing LanraLor Upgrade Service...")

                    ProgressBarStart(ProcessStepEnum.InstallCasaUpgradeService)
                    Call Application.DoEvents()

                    Dim upgradeSvcInstallArgs As String
                    ' msiexec /L* followed by a quoted path writes the install log to the Log
                    ' folder under all-users application data. Chr(34) adds the double quotes so
                    ' that a path with spaces stays one argument. Each package below gets its own
                    ' log file in the same folder.
                    upgradeSvcInstallArgs = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\UpgradeSvcInstall.log" & Chr(34)

                    If RunMSIExec(ProcessStepEnum.InstallCasaUpgradeService, "/i " & Chr(34) & casaUpgradeSvcSetupFile & Chr(34) & upgradeSvcInstallArgs) Then
                        Trace.WriteLine("Successfully installed LanraLor Upgrade Service")
                    Else
                        Trace.WriteLine("Failed to install LanraLor Upgrade Service")
                        InstallWarnings = True
                    End If
                End If

                '----------------------------------------
                ' Install KNX Driver for LanraLor
                '----------------------------------------
                If InstallKNXSvc Then
                    '----------------------------------------
                    ' Reset Tile and Installing Step Name
                    '----------------------------------------
                    SubTitle = Languages.TranslationSvc.GetString("INS_InstallKnxDriver", "Installing KNX Driver for LanraLor")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallKnxDriverStep", "Installing KNX Driver for LanraLor...")

                    ProgressBarStart(ProcessStepEnum.InstallLanraLorKNXService)
                    Call Application.DoEvents()
                    Dim casaKnxSvcInstallArgs As String
                    casaKnxSvcInstallArgs = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\CasaKnxSvcInstall.log" & Chr(34)
                    ' On success, SaveLatestVersionInstalled records the package under its base
                    ' name, here CasaKnxSvc. The other installs pass indexer, winservice,
                    ' CasaSetup or CasaSetup64, webservice or webservicex64, casawebapp and
                    ' LanraLorX, which match the cloud file names.
                    If RunMSIExec(ProcessStepEnum.InstallLanraLorKNXService, "/i " & Chr(34) & casaKnxSetupFile & Chr(34) & casaKnxSvcInstallArgs) Then
                        Trace.WriteLine("Successfully installed KNX Driver for LanraLor")
                        SaveLatestVersionInstalled("CasaKnxSvc")
                    Else
                        ' A failed KNX install sets InstallErrors to False and InstallWarnings to
                        ' True. Because the main service install below is skipped while
                        ' InstallErrors is set, this assignment also lets that step proceed.
                        InstallErrors = False
                        InstallWarnings = True
                        Trace.WriteLine("Failed to install KNX Driver for LanraLor")
                    End If
                End If
                '----------------------------------------
                ' Install Indexer service
                '----------------------------------------

                If InstallIndexerSvc Then
                    SubTitle = Languages.TranslationSvc.GetString("INS_InstallIndexerService", "Installing LanraLor Indexer Service")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallIndexerServiceStep", "Installing LanraLor Indexer Service...")
                    ProgressBarStart(ProcessStepEnum.InstallLanraLorIndexerService)

                    Call Application.DoEvents()
                    Dim casaIndexerSvcInstallArgs As String = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\IndexerServiceInstall.log" & Chr(34)

                    ' An indexer install failure sets InstallWarnings without touching
                    ' InstallErrors, so the main service install still runs.
                    If RunMSIExec(ProcessStepEnum.InstallLanraLorIndexerService, "/i " & Chr(34) & casaIndexerSetupFile & Chr(34) & casaIndexerSvcInstallArgs) Then
                        Trace.WriteLine("Successfully installed LanraLor Indexer service")
                        SaveLatestVersionInstalled("indexer")
                    Else
                        InstallWarnings = True
                        Trace.WriteLine("Failed to install LanraLor Indexer service")
                    End If
                End If

                '----------------------------------------
                ' Install Windows service and update all the LanraLorApp AppSettings
                ' Do this before installing the LanraLorWebSetup
                '----------------------------------------
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallMusicServer", "Installing LanraLor Multi-Room Music Server Service")
                ' SubTitle, the label and the progress step change to the main service install
                ' even when InstallErrors causes the install itself to be skipped below.
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallMusicServerStep", "Installing LanraLor Multi-Room Music Server Service...")

                ProgressBarStart(ProcessStepEnum.InstallLanraLorWinService)
                Call Application.DoEvents()

                ' The whole main service step is skipped while InstallErrors is set, including
                ' writing the saved settings back and copying data files. The web packages, IIS
                ' registration, firewall rules and drivers that follow still run.
                If Not InstallErrors Then

                    ' RunVCRedistAndRegDll receives TempInstallPath and runs immediately before
                    ' msiexec installs winservice.msi, inside the same InstallErrors guard.
                    RunVCRedistAndRegDll(TempInstallPath) ' just make sure and run the MS ATL library installer to make sure we have it
                    Dim lanraLorSrvInstallArgs As String = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WinServiceInstall.log" & Chr(34)
                    If RunMSIExec(ProcessStepEnum.InstallLanraLorWinService, "/i " & Chr(34) & casaServiceSetupFile & Chr(34) & lanraLorSrvInstallArgs) Then
                        ' Everything from here to the end of this block runs only after the main
                        ' service package installed successfully. On failure this If has no Else:
                        ' nothing is traced or flagged, and the saved settings are not written
                        ' back.
                        Call RegisterLanraLorHwDll()

                        ' InstalledWinService is set only on this success path, after
                        ' RegisterLanraLorHwDll has been called.
                        InstalledWinService = True
                        Trace.WriteLine("Successfully installed Music Server service")
                        SaveLatestVersionInstalled("winservice")
                        ' The return value of CreateControlModulesFromTemplates fills the count in
                        ' the trace message.
                        Trace.WriteLine(String.Format("Copied {0} Control Modules from Templates folder", CreateControlModulesFromTemplates()))

                        If Support.HelperFunctions.SetLogonAsServicePrivilege(DomainNameTB.Text & "\" & UserNameTB.Text) Then
                            Trace.WriteLine("Successfully added 'Logon as Service' privilege to User: " & DomainNameTB.Text & "\" & UserNameTB.Text)
                        Else
                            Trace.WriteLine("Failed to add 'Logon as Service' privilege to User: " & DomainNameTB.Text & "\" & UserNameTB.Text)
                            InstallWarnings = True
                        End If

                        ' The Windows Update service is changed only on machines named casaserver
                        ' or musicbox, compared in lower case. On Windows 10 or later it is set to
                        ' automatic start and then started, even if the mode change failed. On
                        ' older versions it is stopped and disabled. Results are only traced.
                        If My.Computer.Name.ToLower() = "casaserver" OrElse My.Computer.Name.ToLower() = "musicbox" Then
                            If Support.HelperFunctions.IsWindows10OrGreater() Then
                                If ChangeServiceStartMode("wuauserv", "auto") Then
                                    Trace.WriteLine("Successfully set Windows Update Service config to Automatic")
                                Else
                                    Trace.WriteLine("Failed to change Windows Update Service config")
                                End If

                                Call StartService("wuauserv", Nothing)
                            Else
                                Call Support.HelperFunctions.StopService("wuauserv", Nothing)
                                If ChangeServiceStartMode("wuauserv", "disabled") Then
                                    Trace.WriteLine("Successfully disabled Windows Update Service")
                                Else
                                    Trace.WriteLine("Failed to disable Windows Update Service")
                                End If
                            End If
                        End If

                        ' On Windows Server 2003, OverrideSpeakerCount is forced to True. The
                        ' settings list is created first when no earlier config was found, so the
                        ' value is written even on a first install.
                        If Support.HelperFunctions.IsWinServer2003() Then
                            If lanraLorAppSettings Is Nothing Then
                                lanraLorAppSettings = New SortedList(Of String, String)
                            End If
                            Call Support.HelperFunctions.UpdateAppSettings(lanraLorAppSettings, "OverrideSpeakerCount", "True")
                            Trace.WriteLine("Windows Server 2003 Detected: Setting OverrideSpeakerCount to True")
                        End If

                        If lanraLorAppSettings IsNot Nothing Then
                            ' ZeroConfigWrapperType is removed from the saved settings, so that
                            ' key is not written back into the newly installed service config.
                            If lanraLorAppSettings.ContainsKey("ZeroConfigWrapperType") Then
                                lanraLorAppSettings.Remove("ZeroConfigWrapperType")
                                Trace.WriteLine("Deleted ZeroConfigWrapperType AppSetting")
                            End If
                        End If

                        ' The write-back must come after the msiexec install, which lays down
                        ' fresh config files. Each saved list goes back to the same path it was
                        ' read from before the uninstall.
                        Call Support.HelperFunctions.UpdateAppSettingsSection(lanraLorSvcConfig, lanraLorAppSettings)
                        Call Support.HelperFunctions.UpdateAppSettingsSection(casaIndexerSvcConfig, casaIndexerAppSettings)
                        Call Support.HelperFunctions.UpdateAppSettingsSection(casaZeroConfigHelperSvcConfig, zeroConfigAppSettings)
                        Call Support.HelperFunctions.UpdateAppSettingsSection(casaHDLSvcConfig, casaHDLAppSettings)
                        Call Support.HelperFunctions.UpdateAppSettingsSection(casaKnxSvcConfig, casaKnxSvcAppSettings)
                        Call Support.HelperFunctions.UpdateAppSettingsSection(casaPubNubRelaySvcConfig, casaPubNubRelaySvcAppSettings)
                        ' ConfigurePubNubRelayService receives True when either
                        ' IsAlexaEnabledInPubNubXml or IsAlexaEnabledInPubNubLogs returns True.
                        ' OrElse skips the second check when the first already returned True.
                        Call ConfigurePubNubRelayService(IsAlexaEnabledInPubNubXml() OrElse IsAlexaEnabledInPubNubLogs())

                        ' Sets the overflow action of the Windows Application event log to
                        ' OverwriteAsNeeded, so old entries are replaced when the log is full.
                        ' Failure is only traced.
                        If Support.HelperFunctions.ChangeApplicationLogOverflowAction(OverflowAction.OverwriteAsNeeded) Then
                            Trace.WriteLine("Successfully updated Application Log overflow action to 'Overwrite As Needed'")
                        Else
                            Trace.WriteLine("Failed to change Application Log overflow action to 'Overwrite As Needed'")
                        End If

                        ' Update any custom prayer text
                        CopyFiles(InstallPath & "\Prayers", "*.xml", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Prayers\Custom")
                        ' CopyFiles copies by wildcard from folders the service package installed
                        ' into shared application data. Only the prayer copy filters to *.xml.
                        ' These copies run only after a successful service install.
                        CopyFiles(InstallPath & "\Images\ExternalDevices", "*.*", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Images\Devices")
                        CopyFiles(InstallPath & "\Audio", "*.*", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData)
                        ' config.bak is taken after the saved settings were written into
                        ' LanraLorSvc.exe.config, so the backup holds the values after the
                        ' write-back, not the ones from the previous install.
                        CopyFile(InstallPath & "\LanraLorSvc.exe.config", InstallPath & "\config.bak", True)

                        ' CopyFile gets False as its third argument only for the equalizer
                        ' default. It gets True for the config backup, Airable.json and
                        ' voices.json.
                        CopyFile(InstallPath & "\Equalizer\ax-eq-default.json", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ax-eq.json", False)

                        CopyFile(InstallPath & "\Airable.json", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Airable.json", True)

                        CopyFile(InstallPath & "\TTS\voices.json", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\voices.json", True)

                        ' Make sure any new categories are added to AllUsersApplicationData
                        CopyFiles(InstallPath & "\Images\Categories", "*.*", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Images\Categories")

                    End If
                End If
                '----------------------------------------
                ' See if WCF still needs to be registered with IIS
                '----------------------------------------
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_RegisterWCFStep", "Registering WCF with IIS...")
                Call Application.DoEvents()

                If Not RegisteredWCFwithIIS Then
                    ' On Windows 10 or later the flag is set without doing anything. Windows 8 or
                    ' later enables a list of WCF and ASP.NET 4.5 features, Windows 7 or later
                    ' enables WCF-HTTP-Activation, and older systems run the ServiceModelReg and
                    ' aspnet_regiis tools. The branches run newest first, because the
                    ' older-version tests are also true on newer systems.
                    Trace.WriteLine("WCF has not been registered with IIS")
                    If Support.HelperFunctions.IsWindows10OrGreater() Then
                        Trace.WriteLine("Ignore registering WCF with IIS")
                        RegisteredWCFwithIIS = True
                    ElseIf Support.HelperFunctions.IsWindows8OrGreater() Then
                        ' InstallFeature receives all six feature names at once, and its single
                        ' Boolean result decides whether RegisteredWCFwithIIS is set.
                        Dim WindowsFeatures As List(Of String) = New List(Of String) From {"WCF-HTTP-Activation45", "WCF-Pipe-Activation45", "WCF-TCP-Activation45", "NetFx4Extended-ASPNET45", "IIS-ASPNET45", "IIS-NetFxExtensibility45"}
                        If InstallFeature(WindowsFeatures) Then
                            Trace.WriteLine("Successfully enabled WCF and ASP.Net in IIS")
                            RegisteredWCFwithIIS = True
                        Else
                            Trace.WriteLine("Failed to enable WCF Http Activation45")
                        End If
                    ElseIf Support.HelperFunctions.IsWindows7OrGreater() Then
                        Dim WindowsFeatures As List(Of String) = New List(Of String) From {"WCF-HTTP-Activation"}
                        If InstallFeature(WindowsFeatures) Then
                            Trace.WriteLine("Successfully enabled WCF Http Activation")
                            RegisteredWCFwithIIS = True
                        Else
                            Trace.WriteLine("Failed to enable WCF Http Activation")
                        End If
                    ElseIf RunServiceModelReg(" -i -x", ProcessStepEnum.RegisterWCFwithIIS) Then
                        Trace.WriteLine("WCF successfully registered WCF with IIS")
                        RegisteredWCFwithIIS = True

                        If RunASPNet_RegIIS(ProcessStepEnum.RegisterWCFwithIIS) Then
                            Trace.WriteLine("Successfully registered ASP.Net with IIS")
                            ' Not binds tighter than Or in Visual Basic, so this reads (not Vista
                            ' or later) Or Server 2003. The script maps are therefore added on
                            ' pre-Vista systems and on Windows Server 2003.
                            If Not Support.HelperFunctions.IsWindowsVistaOrGreater() Or Support.HelperFunctions.IsWinServer2003() Then
                                If RunServiceModelReg(" -s:W3SVC/1/ROOT -v", ProcessStepEnum.RegisterWCFwithIIS) Then
                                    Trace.WriteLine("Successfully registered SVC script maps with IIS")
                                Else
                                    Trace.WriteLine("Failed to register SVC script maps with IIS")
                                End If
                            End If

                        Else
                            Trace.WriteLine("Failed to register ASP.Net with IIS")
                        End If
                    Else
                        Trace.WriteLine("WCF failed to register WCF with IIS")
                    End If
                Else
                    Trace.WriteLine("WCF is already registered with IIS")
                End If
                '----------------------------------------
                ' Check to see if .NET 4.0 is setup to serve JSON and OTF files
                '----------------------------------------

                Call CheckIISForJsonAndOtfMimeTypes()

                '----------------------------------------
                ' Install the Web Setup - on Win7 and on use the LanraLorAppPool
                '----------------------------------------
                ' Reset Tile and Installing Step Name
                '----------------------------------------
                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallCasaSetup", "Installing LanraLor Web Setup")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallCasaSetupStep", "Installing LanraLor Web Setup...")

                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebSetupApp)
                Call Application.DoEvents()
                Dim casaWebSetupInstallArgs As String

                ' The app pool defaults to ASP.NET v4.0. On Vista or later, the LanraLorAppPool
                ' pool is created when missing and used if it then exists. If it still does not
                ' exist, Windows 8 or later falls back to ASP.NET v4.0 DefaultAppPool. The quotes
                ' are part of the value because it is passed as an msiexec property and contains
                ' spaces.
                Dim casaWebSetupAppPool As String = Chr(34) & "ASP.NET v4.0" & Chr(34)
                If Support.HelperFunctions.IsWindowsVistaOrGreater() Then
                    If Not Support.HelperFunctions.IsLanraLorAppPoolAvailable() Then
                        Call Support.HelperFunctions.CreateLanraLorAppPool()
                    End If
                    If Support.HelperFunctions.IsLanraLorAppPoolAvailable() Then
                        casaWebSetupAppPool = Chr(34) & "LanraLorAppPool" & Chr(34)
                    ElseIf Support.HelperFunctions.IsWindows8OrGreater() Then
                        casaWebSetupAppPool = Chr(34) & "ASP.NET v4.0 DefaultAppPool" & Chr(34)
                    End If
                End If

                ' TARGETAPPPOOL is passed as a public msiexec property, for example
                ' TARGETAPPPOOL="LanraLorAppPool". The same value goes to the web setup, the web
                ' service, both single page applications and the developer tool.
                casaWebSetupInstallArgs = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WebSetupInstall.log" & Chr(34) & " TARGETAPPPOOL=" + casaWebSetupAppPool
                ' A failed web-package install is only traced and sets neither flag, so the run
                ' still reaches the IIS, firewall and driver steps.
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebSetupApp, "/i " & Chr(34) & casaWebSetupFile & Chr(34) & casaWebSetupInstallArgs) Then
                    Trace.WriteLine("Successfully Installed LanraLor Web Setup")
                    If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                        SaveLatestVersionInstalled("CasaSetup64")
                    Else
                        SaveLatestVersionInstalled("CasaSetup")
                    End If
                Else
                    Trace.WriteLine("Failed to Install LanraLor Web Setup")

                End If
                '----------------------------------------
                ' Install the Web Application Service
                '----------------------------------------
                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallWebApp", "Installing LanraLor Web Application")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallWebAppStep", "Installing LanraLor Web Application...")

                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebApp)
                Call Application.DoEvents()

                ' casaWebSetupInstallArgs is rebuilt for each web package; only the log file name
                ' changes between them.
                casaWebSetupInstallArgs = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WebServiceInstall.log" & Chr(34) & " TARGETAPPPOOL=" + casaWebSetupAppPool
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebApp, "/i " & Chr(34) & casaWebAppFile & Chr(34) & casaWebSetupInstallArgs) Then
                    Trace.WriteLine("Successfully Installed LanraLor Web Service")
                    If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                        SaveLatestVersionInstalled("webservicex64")
                    Else
                        SaveLatestVersionInstalled("webservice")
                    End If
                Else
                    Trace.WriteLine("Failed to Install LanraLor Web Service")
                End If

                '----------------------------------------
                ' Install the Single Page Web Application
                '----------------------------------------

                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallWebApp", "Installing LanraLorX Web Application")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallWebAppStep", "Installing LanraLorX Web Application...")

                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebApp)
                Call Application.DoEvents()

                casaWebSetupInstallArgs = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WebAppInstall.log" & Chr(34) & " TARGETAPPPOOL=" + casaWebSetupAppPool
                ' casawebapp.msi and LanraLorX.msi install under the same InstallLanraLorWebApp
                ' progress step as the web service, each logging to its own file.
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebApp, "/i " & Chr(34) & casaWebAppOnlyFile & Chr(34) & casaWebSetupInstallArgs) Then
                    Trace.WriteLine("Successfully Installed LanraLor Single Page Web")
                    SaveLatestVersionInstalled("casawebapp")
                Else
                    Trace.WriteLine("Failed to Install LanraLor Single Page Web")
                End If
                ''''''''''''''''''''''''''''''''''''''''''
                ' Install LanraLorXWebApp

                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallLanraLorXWebApp", "Installing LanraLorX Web Application")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallLanraLorXWebAppStep", "Installing LanraLorX Web Application...")
                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebApp)
                Call Application.DoEvents()

                casaWebSetupInstallArgs = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\LanraLorXInstall.log" & Chr(34) & " TARGETAPPPOOL=" + casaWebSetupAppPool
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebApp, "/i " & Chr(34) & lanraLorXWebAppFile & Chr(34) & casaWebSetupInstallArgs) Then
                    Trace.WriteLine("Successfully Installed LanraLorX Web App")
                    SaveLatestVersionInstalled("LanraLorX")
                Else
                    Trace.WriteLine("Failed to Install LanraLorX Web App")
                End If

                ' Do Splashtop updates

                If IsSplashtopUpdateRequired() Then
                    ' When IsSplashtopUpdateRequired returns True, InstallSplashtop runs under the
                    ' InstallDevTool progress step. Its result is not checked here.
                    Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_InstallTeamViewerTool", "Installing Splashtop Remote Access Software")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallTeamViewerToolStep", "Installing Splashtop...")
                    ProgressBarStart(ProcessStepEnum.InstallDevTool)
                    Call Application.DoEvents()
                    Call InstallSplashtop()

                End If


                If IsDevToolInstallationRequired Then
                    Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                    SubTitle = Languages.TranslationSvc.GetString("INS_InstallDevTool", "Installing Developer Tools")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallDevToolStep", "Installing Developer Tools...")
                    ProgressBarStart(ProcessStepEnum.InstallDevTool)
                    Call Application.DoEvents()
                    casaWebSetupInstallArgs = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\CasaDevInstall.log" & Chr(34) & " TARGETAPPPOOL=" + casaWebSetupAppPool
                    ' DevToolInstalledVersion is set to DevToolVersion only after a successful
                    ' install; a failure is only traced.
                    If RunMSIExec(ProcessStepEnum.InstallDevTool, "/i " & Chr(34) & casaDevToolSetupFile & Chr(34) & casaWebSetupInstallArgs) Then
                        DevToolInstalledVersion = DevToolVersion
                        Trace.WriteLine("Successfully Installed Developer Tools")

                    Else
                        Trace.WriteLine("Failed to Install Developer Tools")
                    End If
                End If

                ' SetupLog4NetConfig runs once every package step has been attempted, whether or
                ' not each one succeeded, and before the firewall rules are added.
                Call SetupLog4NetConfig()


                '----------------------------------------
                ' Add LanraLor HTTP Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor HTTP Port", 80, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Each OpenFirewallPort2 call passes Allow_IN. The third argument is True for
                    ' ports the traces report as TCP and False for those reported as UDP. Failures
                    ' are only traced, so a missing rule never sets InstallWarnings.
                    Trace.WriteLine("Successfully added TCP Port 80 to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 80 to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor REST Services Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor REST Services", 8735, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added TCP Port 8735 (used by LanraLor REST Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8735 (used by LanraLor REST Services) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor Upgrade REST Services Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Upgrade REST Services", 8736, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added TCP Port 8736 (used by LanraLor Upgrade REST Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8736 (used by LanraLor Upgrade REST Services) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor Monitoring Services Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Monitoring Services", 8732, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added TCP Port 8732 (used by LanraLor Web Monitoring Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8732 (used by LanraLor Web Monitoring Services) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor Web Services Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Web Services", 8731, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added TCP Port 8731 (used by LanraLor Web Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8731 (used by LanraLor Web Services) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor Indexer Port to Firewall Excluded List
                '----------------------------------------

                If InstallIndexerSvc Then
                    ' The indexer port is the only rule gated by its install flag. Port 20323 is
                    ' opened whether or not InstallKNXSvc is set.
                    If Support.HelperFunctions.OpenFirewallPort2("LanraLor Indexer Service", 20321, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                        Trace.WriteLine("Successfully added TCP Port 20321 (used by LanraLor Indexer Service) to list of excluded firewall ports")
                    Else
                        Trace.WriteLine("Failed to add TCP Port 20321 (used by LanraLor Indexer Service) to list of excluded firewall ports")
                    End If
                End If

                '----------------------------------------
                ' Add LanraLor ZeroConfig Service Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor ZeroConfig Helper Service", 20322, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added TCP Port 20322 (used by LanraLor ZeroConfig Helper Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 20322 (used by LanraLor ZeroConfig Helper Service) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor KNX Driver Service Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("KNX Driver for LanraLor", 20323, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added TCP Port 20323 (used by KNX Driver for LanraLor) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 20323 (used by KNX Driver for LanraLor) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor Multicast Notification Service Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Multicast Notification Service", 6784, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Ports 6784 and 19681 get UDP rules through a third argument of False, as do
                    ' 6000, 9131 and 9132 below. Every other rule in this sequence passes True.
                    Trace.WriteLine("Successfully added UDP Port 6784 (used by LanraLor Multicast Notification Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDB Port 6784 (used by LanraLor Multicast Notification Service) to list of excluded firewall ports")
                End If
                '----------------------------------------
                ' Add LanraLor Multicast Discovery Service Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Multicast Discovery Service", 19681, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added UDP Port 19681 (used by LanraLor Multicast Discovery Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDB Port 19681 (used by LanraLor Multicast Discovery Service) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Open Firewall Port for Casa PubNub Relay Service
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Alexa/PubNub Relay Service", 20789, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added TCP Port 20789 (used by LanraLor Alexa/PubNub Relay Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 20789 (used by LanraLor Alexa/PubNub Relay Service) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add HDL Service Port to Firewall Excludes
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor HDL Service", 6000, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added UDP Port 6000 (used by LanraLor HDL Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDP Port 6000 (used by LanraLor HDL Service) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add GC-ITach Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor iTach Port", 9131, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added UDP Port 9131 (used by Global Cache iTach) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDP Port 9131 (used by Global Cache iTach) to list of excluded firewall ports")
                End If
                '----------------------------------------
                ' Add GC-ITach Notify Port to Firewall Excluded List
                '----------------------------------------

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor iTach Notification Port", 9132, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    Trace.WriteLine("Successfully added UDP Port 9132 (used by Global Cache iTach for Notification) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDP Port 9132 (used by Global Cache iTach for Notification) to list of excluded firewall ports")
                End If

                '----------------------------------------
                ' Add LanraLor Apps to Firewall Exception List
                '----------------------------------------
                Call Support.HelperFunctions.AddLanraLorAppsToFirewall(InstallPath)

                '---------------------------------------
                ' Copy over the correct web.config and update AppSettings
                '---------------------------------------
                webConfig = Nothing
                ' webConfig is recomputed now that the web packages are installed. On pre-Vista
                ' systems or Windows Server 2003, xpweb.config replaces web.config; on Windows
                ' Server 2008, whs28kweb.config does; elsewhere the installed web.config is kept.
                ' The copy happens before the appSettings are written, so the saved settings land
                ' in the file that stays.
                If (Support.HelperFunctions.GetLanraLorIISPath() IsNot Nothing) Then
                    webConfig = Support.HelperFunctions.GetLanraLorIISPath() & "\web.config"
                    If Not Support.HelperFunctions.IsWindowsVistaOrGreater Or Support.HelperFunctions.IsWinServer2003 Then
                        Dim xpwebConfig As String = Support.HelperFunctions.GetLanraLorIISPath() & "\xpweb.config"
                        If File.Exists(xpwebConfig) Then
                            Try
                                ' Copy errors are caught and traced here. By contrast, exceptions
                                ' from the OEM image copies below reach the outer Catch.
                                File.Copy(xpwebConfig, webConfig, True)
                                Trace.WriteLine("Sucessfully copied xpweb.config to web.config")

                            Catch ex As Exception
                                Trace.WriteLine("Failed to copy xpweb.config to web.config: " & ex.ToString())
                            End Try
                        End If
                    ElseIf Support.HelperFunctions.IsWinServer2008() Then
                        Dim whs28kwebConfig As String = Support.HelperFunctions.GetLanraLorIISPath() & "\whs28kweb.config"
                        If File.Exists(whs28kwebConfig) Then
                            Try
                                File.Copy(whs28kwebConfig, webConfig, True)
                                Trace.WriteLine("Sucessfully copied whs28kweb.config to web.config")

                            Catch ex As Exception
                                Trace.WriteLine("Failed to copy whs28kweb.config to web.config: " & ex.ToString())
                            End Try
                        End If
                    End If

                    If oemAppSettings IsNot Nothing Then
                        ' When OEM settings exist, MergeAppSettings combines them with the
                        ' settings saved from the old web.config before writing. Otherwise only
                        ' the saved IIS settings are written.
                        Call Support.HelperFunctions.UpdateAppSettingsSection(webConfig, Support.HelperFunctions.MergeAppSettings(oemAppSettings, iisAppSettings))
                    Else
                        Call Support.HelperFunctions.UpdateAppSettingsSection(webConfig, iisAppSettings)
                    End If

                    '------------------------------------------
                    ' Copy OEM watermark, logo and background image to Application folder
                    '------------------------------------------
                    If oemVendor IsNot Nothing Then
                        ' File.Exists returns False for a Nothing path, so images that were never
                        ' found or downloaded are skipped. Images already in the Images folder are
                        ' overwritten because File.Copy is called with overwrite True. A copy that
                        ' throws is not caught here; it ends the run through the outer Catch.
                        If System.IO.File.Exists(oemCustomizationImageFile) Then
                            Dim oemCustomWatermarkImageFile As String = Support.HelperFunctions.GetLanraLorIISPath() & "\Images\" & oemVendor & "_Watermark.png"
                            System.IO.File.Copy(oemCustomizationImageFile, oemCustomWatermarkImageFile, True)
                            Trace.WriteLine("Successfully copied OEM image file")
                        End If

                        If System.IO.File.Exists(oemCustomizationLogoFile) Then
                            Dim oemCustomLogoImageFile As String = Support.HelperFunctions.GetLanraLorIISPath() & "\Images\" & oemVendor & "_Logo.png"
                            System.IO.File.Copy(oemCustomizationLogoFile, oemCustomLogoImageFile, True)
                            Trace.WriteLine("Successfully copied OEM logo file")
                        End If

                        If System.IO.File.Exists(oemCustomizationBackgroundImageFile) Then
                            Dim oemCustomBackgroundImageFile As String = Support.HelperFunctions.GetLanraLorIISPath() & "\Images\" & oemVendor & "_Background.jpg"
                            System.IO.File.Copy(oemCustomizationBackgroundImageFile, oemCustomBackgroundImageFile, True)
                            Trace.WriteLine("Successfully copied OEM background image file")
                        End If
                    End If
                End If

            End If

            '----------------------------------------
            ' Install LanraLor USB Keypad Hub Driver
            ' Install LanraLor Trigger Card Driver
            '----------------------------------------
            If Not UninstallOnly Then
                '----------------------------------------
                ' Reset Tile and Installing Step Name
                '----------------------------------------

                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")

                ' A driver is installed only when the recorded version is lower than the bundled
                ' one. Success stores the new version so a later run skips the driver. Failure
                ' sets InstallErrors, though the steps after it still run.
                If InstalledKeypadDriver < KeypadDriverVersion Then
                    SubTitle = Languages.TranslationSvc.GetString("INS_InstallKeypad", "Installing LanraLor USB Keypad Hub Driver")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallKeypadStep", "Installing LanraLor USS Keypad Hub Driver...")

                    ProgressBarStart(ProcessStepEnum.InstallLanraLorDrivers)
                    Call Application.DoEvents()

                    If RunDriverInstall("Keypads\INF") Then
                        InstalledKeypadDriver = KeypadDriverVersion
                        Trace.WriteLine("Successfully installed LanraLor USB Keypad Hub Driver")
                    Else
                        InstallErrors = True
                        Trace.WriteLine("Failed to install LanraLor USB Keypad Hub  Driver")
                    End If
                End If
                ' The trigger card driver uses the same version test and flags with the
                ' Triggers\INF folder. It reuses the keypad's translation keys, whose fallback
                ' texts name the trigger card.
                If InstalledTriggerDriver < TriggerDriverVersion Then
                    SubTitle = Languages.TranslationSvc.GetString("INS_InstallKeypad", "Installing LanraLor Trigger Card Driver")
                    InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallKeypadStep", "Installing LanraLor Trigger Card Driver...")

                    ProgressBarStart(ProcessStepEnum.InstallLanraLorDrivers)
                    Call Application.DoEvents()

                    If RunDriverInstall("Triggers\INF") Then
                        InstalledTriggerDriver = TriggerDriverVersion
                        Trace.WriteLine("Successfully installed LanraLor Trigger Card Driver")
                    Else
                        InstallErrors = True
                        Trace.WriteLine("Failed to install LanraLor Trigger Card Driver")
                    End If
                End If
            End If

            '----------------------------------------
            ' Install Latest Bonjour Application
            '----------------------------------------
            If Not UninstallOnly AndAlso BonjourVersion Is Nothing AndAlso bonjourInstallFile IsNot Nothing Then
                '----------------------------------------
                ' Reset Tile and Installing Step Name
                '----------------------------------------

                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                ' Reached only in a full run where no installed version was detected and a package
                ' path was resolved. A failed install is only traced.
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallBonjour", "Installing Apple Bonjour")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallBonjourStep", "Installing Apple Bonjour...")

                ProgressBarStart(ProcessStepEnum.InstallBonjour)
                Call Application.DoEvents()
                Dim casaBonjourSvcInstallArgs As String = quietOnCommandLine & " /L* " & Chr(34) & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\Bonjour.log" & Chr(34)
                If RunMSIExec(ProcessStepEnum.InstallBonjour, "/i " & Chr(34) & bonjourInstallFile & Chr(34) & casaBonjourSvcInstallArgs) Then
                    Trace.WriteLine("Successfully Installed Bonjour")

                Else
                    Trace.WriteLine("Failed to Install Bonjour")

                End If

            End If

            '--------------------------------------
            ' Uninstall Previous App if uninstall only to remove start menu icon
            '--------------------------------------
            If Not UninstallOnly Then
                ' create full uninstall app
                Call CreateUninstallApp()
            Else
                ' An uninstall-only run deletes the previous shortcuts here instead of calling
                ' CreateUninstallApp.
                DeletePreviousShortcuts()
            End If


            ' This patch step, the .NET check and the IsSqueezeBoxUninstallRequired removal below
            ' are not gated by UninstallOnly, so they can also run during an uninstall-only run.
            If InstallWin10Patch Then
                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallWin10Update", "Installing Windows 10 Update")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallWin10UpdateStep", "Downloading Windows Update ... Don't turn your computer off")

                ProgressBarStart(ProcessStepEnum.InstallWin10Patch)

                Call Application.DoEvents()

                ' DownloadWin10Patch returns the file name that RunWin10Patch then runs. The label
                ' is updated and messages pumped between the two calls, so the wait message shows
                ' during the patch run.
                Dim win10patchfilename As String = DownloadWin10Patch()
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallWin10UpdateStep", "Windows Update can take 30 minutes ... Don't turn your computer off")
                Call Application.DoEvents()

                ' Run win10patch.msu
                RunWin10Patch(win10patchfilename)
            End If

            ' InstallLatestDotNetVersionRequired decides whether InstallLatestDotNet runs. The
            ' outcome of that install is not checked here and changes neither flag.
            If InstallLatestDotNetVersionRequired() Then
                Title = Languages.TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                SubTitle = Languages.TranslationSvc.GetString("INS_InstallLatestDotNet", "Installing Latest .Net Framework")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_InstallLatestDotNetStep", "Installing Latest .Net Framework ... Please wait")
                ProgressBarStart(ProcessStepEnum.InstallLatestDotNet)
                Call Application.DoEvents()
                Call InstallLatestDotNet()
            End If

            '----------------------------------------
            ' Uninstall SqueezeBox if installed
            '----------------------------------------
            If IsSqueezeBoxUninstallRequired Then

                '----------------------------------------
                ' Reset Tile and Uninstalling Step Name
                '----------------------------------------
                Title = Languages.TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                SubTitle = Languages.TranslationSvc.GetString("INS_UninstallSqueezeBox", "Uninstalling SqueezeBox")
                InstallStepLbl.Text = Languages.TranslationSvc.GetString("INS_UninstallSqueezeBoxStep", "Uninstalling SqueezeBox...")

                ProgressBarStart(ProcessStepEnum.UninstallSqueezeBox)
                Call Application.DoEvents()

                ' unins000.exe under Program Files runs with silent, no-message-box, no-restart
                ' switches and logs to the Log folder in shared application data. 600 is passed as
                ' RunCmd's third argument. On success, SaveSoftwareRegistryKeyValue is called for
                ' the SqueezeBox value with Nothing.
                Dim unInstallArgs As String = String.Format(" /VERYSILENT /SUPPRESSMSGBOXES /NORESTART /LOG={0}\Log\SqueezeBox.log", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData)
                If RunCmd(String.Format("{0}\Squeezebox\unins000.exe", My.Computer.FileSystem.SpecialDirectories.ProgramFiles), unInstallArgs, 600) Then
                    Call Support.HelperFunctions.SaveSoftwareRegistryKeyValue("HKEY_LOCAL_MACHINE\SOFTWARE\DordaLix\LanraLor", "SqueezeBox", Nothing)
                    Trace.WriteLine("Successfully Uninstalled SqueezeBox")

                Else
                    Trace.WriteLine("Failed to Uninstall SqueezeBox")

                End If

            End If

        Catch ex As Exception
            ' Any exception thrown by the steps above lands here. Only ex.Message is traced. A
            ' one-second sleep and DoEvents follow, then InstallErrors is set and the wizard moves
            ' to COMPLETE_PAGE with a failure status. Execution then continues past the Try, so
            ' settings are still saved.
            Trace.WriteLine("The Following Exception Occurred During Installation: " & ex.Message)
            Call Thread.Sleep(1000)
            Call Application.DoEvents()
            InstallErrors = True
            CompleteStatusLbl.Text = Languages.TranslationSvc.GetString("INS_InstallFailed", "Installation Failed")
            SetPage(COMPLETE_PAGE)
            Call Application.DoEvents()

        End Try
        '----------------------------------------
        ' Update Friendly Name and Save Install Settings
        '----------------------------------------
        Call SaveInstallSettings()

        ' Fills the progress bar whatever the outcome of the steps that reached this point,
        ' including the failure path through the Catch.
        InstallProgressPB.Value = InstallProgressPB.Maximum

    End Sub

End Class
