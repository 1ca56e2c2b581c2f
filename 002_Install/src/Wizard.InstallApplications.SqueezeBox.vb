' Runs the wizard's whole install or uninstall pass as one long synchronous method on the form,
' steered by wizard fields such as UninstallOnly, LocalInstall, oemVendor and the various
' Is…PrevInstalled flags. Unless UninstallOnly is set, it first gathers every setup file. In local
' mode it takes each file from LocalInstallPath; otherwise it reuses a cached copy under a temp
' folder when that copy matches an MD5 string fetched from the cloud bucket, and downloads the
' file when it does not. It then uninstalls earlier products, installs the services, web
' applications, drivers and extras through msiexec, writes the saved appSettings back and opens
' firewall ports. A missing required file or a failed download sets InstallErrors and returns at
' once, which skips the closing SaveInstallSettings call; an exception is caught instead, marks
' the run failed and still reaches that call.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Text
Imports LanraLor.TabControl
Imports System.Management
Imports System.ServiceProcess
Imports System.Net.NetworkInformation
Imports Microsoft.Win32
Imports LanraLor.CloudStorage
Imports System.Configuration
Imports System.Threading
Imports Install.Languages

Partial Public Class Wizard
    Inherits Form

#Region "Public Methods"

    ''' <summary>
    ''' Installs applications.
    ''' </summary>
    Public Sub InstallApplications()

        'Declare Download Variables 
        Dim WinServiceSetupFileName As String = Nothing
        ' Most components below share one pattern: a setup file name, the MD5 text fetched from
        ' the bucket for it, and the local path finally chosen. A path that is still Nothing after
        ' the download stage means no file was found or fetched for that component.
        Dim WinServiceMD5Hash As String
        ' This path is later handed to msiexec /i for the main Windows service, so it must be set
        ' whenever the run reaches the install stage.
        Dim WinServiceSetupFilePath As String = Nothing

        ' The web application's file name is declared further down, where the platform check picks
        ' between the x64 and x86 msi.
        Dim WebAppMD5Hash As String
        ' Filled from LocalInstallPath or InstallTempFolder and later installed with the
        ' TARGETAPPPOOL property.
        Dim WebAppSetupFilePath As String = Nothing

        ' The second web application package, "casawebapp.msi", has no platform variant. It is
        ' fetched and installed after the first one.
        Dim WebAppSetupFileName2 As String
        Dim WebAppMD5Hash2 As String
        Dim WebAppSetupFilePath2 As String = Nothing

        ' The LanraLorX package is handled like casawebapp: one file name, one MD5 key and a
        ' required path.
        Dim LanraLorXAppSetupFileName As String
        Dim LanraLorXAppMD5Hash As String
        Dim LanraLorXAppSetupFilePath As String = Nothing

        ' Holds the CasaSetup or CasaSetup64 msi path. It is installed as the "Web Setup" step
        ' before the web applications.
        Dim WebAppSetupInstallerFilePath As String = Nothing

        ' The KNX package name is fixed. It serves as the local file name, the temp cache name and
        ' the bucket key under AwsDownloaFolder.
        Dim CasaKnxSvcSetupFileName As String = "CasaKnxSvc.msi"
        Dim CasaKnxSvcSetupFilePath As String = Nothing
        Dim CasaKnxSvcMD5Hash As String

        ' Set here and set again to the same value inside the InstallIndexerSvc block before use.
        Dim IndexerSetupFileName As String = "indexer.msi"
        Dim IndexerSetupFilePath As String = Nothing
        Dim IndexerMD5Hash As String

        ' This name does three jobs: it is the bucket key under the shared folder, the cached file
        ' name, and the program name passed to RunInnoSetup together with its folder. Its .md5 key
        ' is a separate literal, so changing the version means changing both.
        Dim SQServerSetupFileName As String = "lms_8_3_1.exe"
        Dim SQServerSetupFilePath As String = Nothing
        Dim SQServerMD5Hash As String


        ' The upgrade service file name is written inline as "upgradesvc2.msi" at each use instead
        ' of being held in a variable.
        Dim UpgradeSvcSetupFilePath As String = Nothing
        Dim UpgradeMD5Hash As String

        Dim DevToolSetupFileName As String = "CasaDev.msi"
        ' Left Nothing when IsDevToolInstallationRequired is False, and also when the local
        ' CasaDev.msi is missing, because that case only raises a warning.
        Dim DevToolSetupFilePath As String = Nothing
        Dim DevToolMD5Hash As String

        ' The Bonjour file name and hash key are chosen at run time: the x64 platform gets
        ' Bonjour64.msi and Bonjour64.md5, other platforms get Bonjour.msi and Bonjour.md5.
        Dim BonjourMD5Hash As String
        Dim BonjourSetupFileName As String
        Dim BonjourSetupFilePath As String = Nothing

        ' The three runtime redistributables come from AwsSharedFolder, not from the release
        ' folder, so their keys stay the same when DownloadAWSPreFix changes the release prefix.
        Dim VCRunTimeSetupFileName As String = "vcredist_x86.exe"
        Dim VCRunTimeMD5Hash As String
        Dim VCRunTimeSetupFilePath As String = Nothing

        ' Fetched, cached and verified the same way as the 2005 runtime, with the same
        ' fall-through to download in local mode.
        Dim VCRunTime2010SetupFileName As String = "vcredist_x86_2010.exe"
        Dim VCRunTime2010MD5Hash As String
        Dim VCRunTime2010SetupFilePath As String = Nothing

        ' The third runtime follows the same local, cache and download order as the other two.
        Dim VCRunTime2022SetupFileName As String = "vcredist_x86_2022.exe"
        Dim VCRunTime2022MD5Hash As String
        Dim VCRunTime2022SetupFilePath As String = Nothing

        'OEM customization files
        Dim OemSetupFile As String = Nothing
        ' In local mode these OEM paths stay Nothing when the file is absent. In cloud mode they
        ' point to fixed Temp names whether or not the download worked, so the later File.Exists
        ' checks decide what gets copied into the web application.
        Dim OemImage As String = Nothing
        Dim OemLogoImage As String = Nothing
        Dim OemBackground As String = Nothing

        'Msi Parameters
        Dim msiParams = " /quiet "

        ' Each list is a snapshot of an existing service config's appSettings, taken before the
        ' uninstall step can remove the file. A list stays Nothing when its config did not exist,
        ' and it is passed to UpdateAppSettingsSection as is.
        Dim LanraLorSvcAppSettings As SortedList(Of String, String) = Nothing
        Dim LanraLorZeroConfigAppSettings As SortedList(Of String, String) = Nothing
        Dim LanraLorIndexerAppSettings As SortedList(Of String, String) = Nothing
        Dim LanraLorHdlSvcAppSettings As SortedList(Of String, String) = Nothing
        Dim CasaKnxSvcAppSettings As SortedList(Of String, String) = Nothing
        Dim LanraLorRelaySvcAppSettings As SortedList(Of String, String) = Nothing
        ' This list is read from the OEM setup XML, not from web.config. When it is present, it is
        ' merged with the IIS snapshot before being written into the new web.config.
        Dim LanraLorWebAppSettings As SortedList(Of String, String) = Nothing
        ' A snapshot of the existing web application's web.config appSettings, taken before the
        ' web application is uninstalled and restored after the reinstall.
        Dim LanraLorIISAppSettings As SortedList(Of String, String) = Nothing

        'Download flag
        Dim DidDownloadServerSvc As Boolean = False
        Dim DidDownloadWebApp As Boolean = False

        'Are we in the process of installing a Release Candidate.  When creating a release candidate we don't want to 
        'download files from the release5 folder in S3, instead we want the code to look for files in the release_candidate folder

        Dim AwsDownloaFolder As String = "applications/release5"
        ' Release components are fetched under AwsDownloaFolder and third-party runtimes and the
        ' music library server under AwsSharedFolder. Only the release prefix can be overridden,
        ' through the DownloadAWSPreFix app setting.
        Dim AwsSharedFolder As String = "applications/shared"

        ' Every early Return inside this Try leaves the Sub entirely, so SaveInstallSettings and
        ' the final progress-bar fill run only after normal completion or after the Catch block.
        Try
            'Make sure the UI thread has a chance to update
            Application.DoEvents()

            ' The config paths are built from InstallPath at the start because they are read
            ' before the uninstall and written back after the new Windows service msi is
            ' installed. They must match where that msi places its configs.
            Dim LanraLorSvcConfig As String = InstallPath & "\LanraLorSvc.exe.config"
            Dim LanraLorZeroConfig As String = InstallPath & "\ZeroConfig\LanraLor.ZeroConfigHelperSvc.exe.config"
            Dim LanraLorIndexerConfig As String = InstallPath & "\Indexer\CasaIndexerSvc.exe.config"
            Dim LanraLorHdlSvcConfig As String = InstallPath & "\HDL\CasaHDLSvc.exe.config"
            Dim CasaKnxSvcConfig As String = InstallPath & "\KNX\CasaKnxSvc.exe.config"
            Dim LanraLorPubNubRelaySettings As String = InstallPath & "\PubNubRelay\LanraLor.PubNubRelaySvc.exe.config"
            ' Stays Nothing when GetLanraLorIISPath finds no web application folder, and then no
            ' IIS settings are read.
            Dim LanraLorWebAppSettingsFile As String = Nothing

            'Setup Amazon S3 settings
            If ConfigurationManager.AppSettings("DownloadAWSPreFix") IsNot Nothing Then AwsDownloaFolder = ConfigurationManager.AppSettings("DownloadAWSPreFix")
            ' Example: if DownloadAWSPreFix is "applications/release_candidate", the upgrade
            ' service key becomes "applications/release_candidate/upgradesvc2.msi", while the
            ' runtimes still come from "applications/shared".
            If Support.HelperFunctions.GetLanraLorIISPath() IsNot Nothing Then
                ' This is the IIS location before the uninstall. The path is looked up again after
                ' the web packages are reinstalled, because the new install decides where
                ' web.config lives.
                LanraLorWebAppSettingsFile = Support.HelperFunctions.GetLanraLorIISPath() & "\web.config"
            End If

            ' The user's Temp folder is the fallback cache location when the all-users folder
            ' below cannot be created.
            Dim InstallTempFolder As String = My.Computer.FileSystem.SpecialDirectories.Temp

            'Set the install temp folder to the AllUser Application Data\Install if its possible to do so
            Try
                ' CreateDirectory returns the DirectoryInfo whether or not the folder already
                ' exists, so a second run points at the same cache. That lets the MD5 checks reuse
                ' files downloaded by an earlier run instead of fetching them again.
                If Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install") IsNot Nothing Then
                    InstallTempFolder = My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Install"
                End If
            Catch ex As Exception
                ' A failure here is only logged; the run goes on with the user Temp folder as the
                ' cache.
                Trace.WriteLine("Unable to create installation folder in All Users folder: " & ex.ToString)
            End Try


            'Install the latest web app, web setup, music server latest setup files
            If Not UninstallOnly Then

                'Download the OEM custom install files from S3 only now and only if this is being run as an OEM install.  This is more of a intimate install
                'process like the local install above
                If oemVendor IsNot Nothing Then

                    ' OEM files for a local install are looked up beside the installer. Each one
                    ' is optional, and a missing file just leaves its path Nothing.
                    If LocalInstall = True Then

                        ' A missing OEM.xml in local mode raises no warning, unlike the cloud
                        ' branch, where a failed OEM.xml download sets InstallWarnings.
                        If File.Exists(LocalInstallPath & "\OEM.xml") Then
                            OemSetupFile = LocalInstallPath & "\OEM.xml"
                            Trace.WriteLine("Found LanraLor OEM custom setup file")
                        End If

                        ' The vendor name is built into each image name. For example, oemVendor
                        ' "Acme" gives "Acme_Watermark.png", "Acme_Logo.png" and
                        ' "Acme_Background.jpg".
                        If File.Exists(LocalInstallPath & "\" & oemVendor & "_Watermark.png") Then
                            OemImage = LocalInstallPath & "\" & oemVendor & "_Watermark.png"
                            Trace.WriteLine("Found LanraLor OEM custom setup watermark file")
                        End If

                        If File.Exists(LocalInstallPath & "\" & oemVendor & "_Logo.png") Then
                            OemLogoImage = LocalInstallPath & "\" & oemVendor & "_Logo.png"
                            Trace.WriteLine("Found LanraLor OEM custom setup logo file")
                        End If

                        If File.Exists(LocalInstallPath & "\" & oemVendor & "_Background.jpg") Then
                            OemBackground = LocalInstallPath & "\" & oemVendor & "_Background.jpg"
                            Trace.WriteLine("Found LanraLor OEM custom background image file")
                        End If

                    Else

                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        ' The vendor name is formatted into the translated subtitle through its
                        ' {0} placeholder.
                        Me.SubTitle = String.Format(TranslationSvc.GetString("INS_DownloadVendorFiles", "Downloading {0} customization files"), oemVendor)

                        ' Cloud OEM files are saved under fixed names in the user Temp folder, not
                        ' in InstallTempFolder, and they have no MD5 check, so each OEM run
                        ' downloads them again. The targets are set before downloading, so later
                        ' steps test them with File.Exists.
                        OemSetupFile = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEM.xml"
                        OemImage = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEMImage.png"
                        OemLogoImage = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEMLogo.png"
                        OemBackground = My.Computer.FileSystem.SpecialDirectories.Temp & "\LanraLorOEMBackground.jpg"

                        'Download Vendor Customization files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadVendorFilesStep", "Downloading Vendor Customization Files...")

                        ' ' Show the progress bar and turn on the marquee style
                        ProgressBarStart(ProcessStepEnum.DownloadOemCustomizationFiles)
                        ' The method runs on the UI thread and blocks during each download, so
                        ' DoEvents is called first to let the new title, label and progress bar
                        ' repaint.
                        Application.DoEvents()

                        ' OEM objects live under "oem/<vendor>/" in BucketName, for example
                        ' "oem/Acme/OEM.xml".
                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/OEM.xml", OemSetupFile) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom setup file")
                        Else
                            Trace.WriteLine(oemVendor & " setup file unavailable for download")
                            ' Of the four OEM files, only OEM.xml raises InstallWarnings when
                            ' missing; the three images are optional and only logged.
                            InstallWarnings = True
                        End If
                        ' The four OEM downloads advance the bar to 25, 50 and 75 percent. The
                        ' last download has no update of its own; the next ProgressBarStart resets
                        ' the bar.
                        ProgressBarUpdate(ProcessStepEnum.DownloadOemCustomizationFiles, 25)
                        Application.DoEvents()

                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/" & oemVendor & "_Watermark.png", OemImage) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom watermark file")
                        Else
                            Trace.WriteLine(oemVendor & " watermark file unavailable for download")
                        End If
                        ProgressBarUpdate(ProcessStepEnum.DownloadOemCustomizationFiles, 50)
                        Application.DoEvents()

                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/" & oemVendor & "_Logo.png", OemLogoImage) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom logo file")
                        Else
                            Trace.WriteLine(oemVendor & " logo file unavailable for download")
                        End If
                        ProgressBarUpdate(ProcessStepEnum.DownloadOemCustomizationFiles, 75)
                        Application.DoEvents()

                        If DownloadFileFromCloud(BucketName, "oem/" & oemVendor & "/" & oemVendor & "_Background.jpg", OemBackground) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor OEM custom background image file")
                        Else
                            Trace.WriteLine(oemVendor & " background image file unavailable for download")
                        End If
                    End If

                    ' Runs in both OEM modes. In local mode OemSetupFile can still be Nothing here
                    ' if OEM.xml was not found beside the installer.
                    LanraLorWebAppSettings = Support.HelperFunctions.LoadAppSettings(OemSetupFile)

                End If


                ' ' Show the progress bar and turn on the marquee style
                ProgressBarStart(ProcessStepEnum.DownloadComponents)

                ' The upgrade service hash is fetched before the LocalInstall check, so a bucket
                ' request is made even in local mode. The local branch only tests that the file
                ' exists.
                UpgradeMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/upgradesvc2.md5")
                'Download Upgrade Service-- Should only be run once
                If LocalInstall Then
                    'In local installation mode, see if the required file exists in the LocalInstallPath path
                    If File.Exists(LocalInstallPath & "\upgradesvc2.msi") Then
                        ' In local mode the file only has to be present. Its contents are not
                        ' compared with the MD5 text, and a missing file aborts the run.
                        UpgradeSvcSetupFilePath = LocalInstallPath & "\upgradesvc2.msi"
                        Trace.WriteLine("Found LanraLor Upgrade Service Setup file")
                    Else
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_UpgradeSvcFileNotFound", "Error upgradesvc2.msi files not found")
                        Trace.WriteLine("Failed to find LanraLor Upgrade Service setup file")
                        InstallErrors = True
                        ' Returning here skips the uninstall, the install, SaveInstallSettings and
                        ' the final progress fill. The wizard is left showing the error text set
                        ' above.
                        Return
                    End If
                Else
                    ' The cache check compares the file under InstallTempFolder with the fetched
                    ' hash. On a match the file is reused and no download happens, which is why
                    ' InstallTempFolder should stay the same between runs.
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\upgradesvc2.msi", UpgradeMD5Hash) = True Then
                        UpgradeSvcSetupFilePath = InstallTempFolder & "\upgradesvc2.msi"
                        ' On a cache hit the title and subtitle are left as they were, so the
                        ' download page text only changes when a real download starts.
                        Trace.WriteLine("Latest LanraLor Upgrade Service msi file already downloaded")
                    Else
                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        Me.SubTitle = TranslationSvc.GetString("INS_DownloadUpgradeSvc", "Downloading LanraLor Upgrade Server Service")


                        'Download Upgrade Service files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadUpgradeSvcStep", "Downloading LanraLor Upgrade Server Service...")
                        ' The target path is set before the download so that the same path is
                        ' verified next and handed to msiexec later.
                        UpgradeSvcSetupFilePath = InstallTempFolder & "\upgradesvc2.msi"
                        Application.DoEvents()

                        ' The log line names a fixed bucket label together with the key, rather
                        ' than the value of BucketName.
                        Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/upgradesvc2.msi")

                        ' AndAlso verifies the hash only after a successful download. Either
                        ' failure aborts the run, and the hash check also rejects a truncated or
                        ' stale object.
                        If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/upgradesvc2.msi", UpgradeSvcSetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(UpgradeSvcSetupFilePath, UpgradeMD5Hash) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor Upgrade Service setup file")
                        Else
                            ' This label text is the last message shown, because the method
                            ' returns right after.
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                            Trace.WriteLine("Failed to downloaded LanraLor Upgrade Service setup file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If

                'Download the Microsoft VC++ 2005 library ... it is required to run Hummingbird (music server)
                ProgressBarStart(ProcessStepEnum.DownloadComponents)
                ' The VC++ 2005 hash is read from the shared folder. Unlike the upgrade service,
                ' this runtime has no hard failure in local mode.
                VCRunTimeMD5Hash = DownloadStringFromCloud(BucketName, AwsSharedFolder & "/vcredist_x86.md5")
                ' When the runtime is missing from LocalInstallPath, local mode falls through to
                ' the cache check and then to a download instead of failing. The 2010 and 2022
                ' runtimes behave the same way.
                If LocalInstall = True AndAlso File.Exists(LocalInstallPath & "\" & VCRunTimeSetupFileName) Then
                    VCRunTimeSetupFilePath = LocalInstallPath & "\" & VCRunTimeSetupFileName
                    Trace.WriteLine("Found VC++ x86 library")
                ElseIf Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & VCRunTimeSetupFileName, VCRunTimeMD5Hash) = True Then
                    VCRunTimeSetupFilePath = InstallTempFolder & "\" & VCRunTimeSetupFileName
                    Trace.WriteLine("VC++ x86 library already downloaded")
                Else
                    'Display the Downloading Components Page
                    Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                    ' While the runtime downloads, the subtitle reuses the music server text; only
                    ' the step label names the runtime.
                    Me.SubTitle = TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")

                    'Download VC++ library
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingVC2005", "Downloading VC++ x86 Library...")
                    VCRunTimeSetupFilePath = InstallTempFolder & "\" & VCRunTimeSetupFileName
                    Application.DoEvents()

                    Trace.WriteLine("Downloading: lanralor-public:" & AwsSharedFolder & "/vcredist_x86.exe")

                    ' A failed download or a hash mismatch for a runtime aborts the run just like
                    ' a missing service package.
                    If DownloadFileFromCloud(BucketName, AwsSharedFolder & "/vcredist_x86.exe", VCRunTimeSetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(VCRunTimeSetupFilePath, VCRunTimeMD5Hash) = True Then
                        Trace.WriteLine("Successfully downloaded VC++ x86 library")
                    Else
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                        Trace.WriteLine("Failed to downloaded VC++ x86 library")
                        InstallErrors = True
                        Return
                    End If
                End If

                'Download the Microsoft VC++ 2010 library ... it is required to run LogMeIn
                VCRunTime2010MD5Hash = DownloadStringFromCloud(BucketName, AwsSharedFolder & "/vcredist_x86_2010.md5")
                ' Same fall-through as the 2005 runtime: local file first, then a verified cached
                ' copy, then a download.
                If LocalInstall = True AndAlso File.Exists(LocalInstallPath & "\" & VCRunTime2010SetupFileName) Then
                    VCRunTime2010SetupFilePath = LocalInstallPath & "\" & VCRunTime2010SetupFileName
                    Trace.WriteLine("Found VC++ 2010 library")
                ElseIf Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & VCRunTime2010SetupFileName, VCRunTime2010MD5Hash) = True Then
                    VCRunTime2010SetupFilePath = InstallTempFolder & "\" & VCRunTime2010SetupFileName
                    Trace.WriteLine("Latest VC++ 2010 library already downloaded")
                Else
                    'Display the Downloading Components Page
                    Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")

                    'Download VC++ 2010 library
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingVC2010", "Downloading VC++ 2010 Library...")
                    VCRunTime2010SetupFilePath = InstallTempFolder & "\" & VCRunTime2010SetupFileName
                    Application.DoEvents()

                    Trace.WriteLine("Downloading: lanralor-public:" & AwsSharedFolder & "/vcredist_x86_2010.exe")

                    If DownloadFileFromCloud(BucketName, AwsSharedFolder & "/vcredist_x86_2010.exe", VCRunTime2010SetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(VCRunTime2010SetupFilePath, VCRunTime2010MD5Hash) = True Then
                        Trace.WriteLine("Successfully downloaded VC++ 2010 library")
                    Else
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                        Trace.WriteLine("Failed to downloaded VC++ 2010 library")
                        InstallErrors = True
                        Return
                    End If
                End If

                'Download the Microsoft VC++ 2015-2022 library
                ProgressBarStart(ProcessStepEnum.DownloadComponents)
                ' The bar is restarted for the DownloadComponents step before each component
                ' group, so the bar shows per-component progress rather than a running total.
                VCRunTime2022MD5Hash = DownloadStringFromCloud(BucketName, AwsSharedFolder & "/vcredist_x86_2022.md5")
                If LocalInstall = True AndAlso File.Exists(LocalInstallPath & "\" & VCRunTime2022SetupFileName) Then
                    VCRunTime2022SetupFilePath = LocalInstallPath & "\" & VCRunTime2022SetupFileName
                    Trace.WriteLine("Found VC++ 2015-2022 library")
                ElseIf Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & VCRunTime2022SetupFileName, VCRunTime2022MD5Hash) = True Then
                    VCRunTime2022SetupFilePath = InstallTempFolder & "\" & VCRunTime2022SetupFileName
                    Trace.WriteLine("Latest VC++ 2015-2022 library already downloaded")
                Else
                    'Display the Downloading Components Page
                    Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")

                    'Download VC++ 2015-2022 library
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingVC2015", "Downloading VC++ 2015-2022 Library...")
                    VCRunTime2022SetupFilePath = InstallTempFolder & "\" & VCRunTime2022SetupFileName
                    Application.DoEvents()

                    Trace.WriteLine("Downloading: lanralor-public:" & AwsSharedFolder & "/vcredist_x86_2022.exe")

                    If DownloadFileFromCloud(BucketName, AwsSharedFolder & "/vcredist_x86_2022.exe", VCRunTime2022SetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(VCRunTime2022SetupFilePath, VCRunTime2022MD5Hash) = True Then
                        Trace.WriteLine("Successfully downloaded VC++ 2015-2022 library")
                    Else
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                        Trace.WriteLine("Failed to downloaded VC++ 2015-2022 library")
                        InstallErrors = True
                        Return
                    End If
                End If

                'Download the .msi to a temp folder
                WinServiceSetupFileName = "winservice.msi"

                ' The main Windows service package is required in both modes. Without it the run
                ' returns before anything is uninstalled.
                WinServiceMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/winservice.md5")

                'Download Music Server files
                ProgressBarStart(ProcessStepEnum.DownloadComponents)
                ' Unlike the runtimes, a missing winservice.msi in local mode is fatal and does
                ' not fall back to the cache or the bucket.
                If LocalInstall = True Then
                    'In local installation mode, see if the required file exists in the LocalInstallPath path
                    If File.Exists(LocalInstallPath & "\" & WinServiceSetupFileName) Then
                        WinServiceSetupFilePath = LocalInstallPath & "\" & WinServiceSetupFileName
                        Trace.WriteLine("Found LanraLor Windows Service Setup file")
                    Else
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_WinServiceFileNotFound", "Error winservice.msi files not found")
                        Trace.WriteLine("Failed to find LanraLor Multi-Room Music Server Service setup file(s)")
                        InstallErrors = True
                        Return
                    End If
                Else
                    'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                    'from a previous install
                    'If so, it will just use that as configured

                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & WinServiceSetupFileName, WinServiceMD5Hash) = True Then
                        ' A cached winservice.msi is reused when its MD5 matches. The later
                        ' install passes this path to msiexec /i.
                        WinServiceSetupFilePath = InstallTempFolder & "\" & WinServiceSetupFileName
                        Trace.WriteLine("Latest LanraLor Multi-Room Music Server msi file already downloaded")
                    Else
                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        Me.SubTitle = TranslationSvc.GetString("INS_DownloadingMusicServer", "Downloading LanraLor Multi-Room Music Server Service")

                        'Download Music Server files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingMusicServerStep", "Downloading LanraLor Multi-Room Music Server Service...")
                        WinServiceSetupFilePath = InstallTempFolder & "\" & WinServiceSetupFileName
                        Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/winservice.msi")

                        ' Download and verification are both required; the hash string is the one
                        ' fetched from the release folder.
                        If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/winservice.msi", WinServiceSetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(WinServiceSetupFilePath, WinServiceMD5Hash) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor Windows Service setup file")
                        Else
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                            Trace.WriteLine("Failed to downloaded LanraLor Multi-Room Music Server Service setup file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If

                ' The indexer is fetched only when InstallIndexerSvc is set. Its install step and
                ' its firewall port later check the same flag, so IndexerSetupFilePath is not used
                ' when the flag is off.
                If InstallIndexerSvc Then

                    IndexerSetupFileName = "indexer.msi"
                    ' The indexer hash is read from the release prefix, so it follows any
                    ' DownloadAWSPreFix override.
                    IndexerMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/indexer.md5")

                    'Download the Casa Indexer Svc
                    ProgressBarStart(ProcessStepEnum.DownloadComponents)
                    ' A missing indexer msi in local mode is fatal once the indexer has been
                    ' requested.
                    If LocalInstall = True Then
                        'In local installation mode, see if the required file exists in the LocalInstallPath path
                        If File.Exists(LocalInstallPath & "\" & IndexerSetupFileName) Then
                            IndexerSetupFilePath = LocalInstallPath & "\" & IndexerSetupFileName
                            Trace.WriteLine("Found LanraLor Indexer Service Setup file")
                        Else
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_IndexerServiceFileNotFound", "Error indexer.msi files not found")
                            Trace.WriteLine("Failed to find LanraLor Indexer Service setup file(s)")
                            InstallErrors = True
                            Return
                        End If
                    Else
                        'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                        'from a previous install
                        'If so, it will just use that as configured

                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & IndexerSetupFileName, IndexerMD5Hash) = True Then
                            ' Reuses a cached indexer.msi whose MD5 matches the fetched value.
                            IndexerSetupFilePath = InstallTempFolder & "\" & IndexerSetupFileName
                            Trace.WriteLine("Latest LanraLor Indexer Service msi file already downloaded")
                        Else
                            'Display the Downloading Components Page
                            Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            Me.SubTitle = TranslationSvc.GetString("INS_DownloadingIndexerService", "Downloading LanraLor Indexer Service")

                            'Download Indexer Service files
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingIndexerServiceStep", "Downloading LanraLor Indexer Service...")
                            IndexerSetupFilePath = InstallTempFolder & "\" & IndexerSetupFileName
                            Application.DoEvents()
                            Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/indexer.msi")

                            ' Both download and hash check must succeed; either failure sets
                            ' InstallErrors and returns.
                            If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/indexer.msi", IndexerSetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(IndexerSetupFilePath, IndexerMD5Hash) = True Then
                                Trace.WriteLine("Successfully downloaded LanraLor Indexer Service setup file")
                            Else
                                InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                                Trace.WriteLine("Failed to downloaded LanraLor Indexer Service setup file")
                                InstallErrors = True
                                Return
                            End If
                        End If
                    End If
                End If


                'Download and install Casa Knx Svc if required
                If InstallKNXSvc = True Then

                    ' The KNX package is fetched only when InstallKNXSvc is set, and the KNX
                    ' install step later checks the same flag.
                    CasaKnxSvcMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/CasaKnxSvc.md5")

                    'Download the Casa Knx Driver
                    ProgressBarStart(ProcessStepEnum.DownloadComponents)
                    ' A missing CasaKnxSvc.msi in local mode stops the run.
                    If LocalInstall = True Then
                        'In local installation mode, see if the required file exists in the LocalInstallPath path
                        If File.Exists(LocalInstallPath & "\" & CasaKnxSvcSetupFileName) Then
                            CasaKnxSvcSetupFilePath = LocalInstallPath & "\" & CasaKnxSvcSetupFileName
                            Trace.WriteLine("Found KNX Driver for LanraLor setup file")
                        Else
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_KNXServiceFileNotFound", "Error CasaKnxSvc.msi files not found")
                            Trace.WriteLine("Failed to find KNX Driver for LanraLor setup file")
                            InstallErrors = True
                            Return
                        End If
                    Else

                        'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                        'from a previous install
                        'If so, it will just use that as configured
                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & CasaKnxSvcSetupFileName, CasaKnxSvcMD5Hash) Then
                            ' This check compares the cache entry by truth value alone, without "=
                            ' True", which behaves the same as the other checks.
                            CasaKnxSvcSetupFilePath = InstallTempFolder & "\" & CasaKnxSvcSetupFileName
                            Trace.WriteLine("Latest KNX Driver for LanraLor msi file already downloaded")
                        Else
                            'Display the Downloading Components Page
                            Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            Me.SubTitle = TranslationSvc.GetString("INS_DownloadingKnxDriver", "Downloading KNX Driver for LanraLor")

                            'Download KNX Driver files
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingKnxDriverStep", "Downloading KNX Driver for LanraLor...")
                            CasaKnxSvcSetupFilePath = InstallTempFolder & "\" & CasaKnxSvcSetupFileName
                            Application.DoEvents()
                            Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/CasaKnxSvc.msi")

                            ' A failed download or a hash mismatch of the KNX package aborts the
                            ' run.
                            If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/CasaKnxSvc.msi", CasaKnxSvcSetupFilePath) AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(CasaKnxSvcSetupFilePath, CasaKnxSvcMD5Hash) Then
                                Trace.WriteLine("Successfully downloaded KNX Driver for LanraLor setup file")
                            Else
                                InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                                Trace.WriteLine("Failed to download KNX Driver for LanraLor setup file")
                                InstallErrors = True
                                Return
                            End If
                        End If
                    End If
                End If

                ' The music library server installer is gathered whether or not
                ' IsSqueezeBoxInstallationRequired is set, so a missing file aborts the run even
                ' when that server will not be installed. Only the install step checks the flag.
                SQServerMD5Hash = DownloadStringFromCloud(BucketName, AwsSharedFolder & "/lms_8_3_1.md5")
                'Download the LanraLor Lib Server
                ProgressBarStart(ProcessStepEnum.DownloadComponents)
                If LocalInstall = True Then
                    'In local installation mode, see if the required file exists in the LocalInstallPath path
                    If File.Exists(LocalInstallPath & "\" & SQServerSetupFileName) Then
                        ' This path is split later into folder and file name for RunInnoSetup.
                        SQServerSetupFilePath = LocalInstallPath & "\" & SQServerSetupFileName
                        Trace.WriteLine("Found SqueezeBox Server Setup file")
                    Else
                        ' The file name is formatted only into the fallback text; a translated
                        ' string for this key is shown without the substitution.
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_SqueezeBoxServerFileNotFound", String.Format("Error {0} file not found", SQServerSetupFileName))
                        Trace.WriteLine("Failed to find SqueezeBox Server Setup file")
                        InstallErrors = True
                        Return
                    End If
                Else
                    'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                    'from a previous install
                    'If so, it will just use that as configured
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & SQServerSetupFileName, SQServerMD5Hash) = True Then
                        SQServerSetupFilePath = InstallTempFolder & "\" & SQServerSetupFileName
                        Trace.WriteLine("Latest SqueezeBox Server Setup file already downloaded")
                    Else
                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        Me.SubTitle = TranslationSvc.GetString("INS_DownloadingSqueezeBoxServer", "Downloading SqueezeBox Server")

                        'Download SqueezeBox Server files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingSqueezeBoxServerStep", "Downloading SqueezeBox Server...")
                        SQServerSetupFilePath = InstallTempFolder & "\" & SQServerSetupFileName
                        Application.DoEvents()
                        Trace.WriteLine("Downloading: lanralor-public:" & AwsSharedFolder & "/" & SQServerSetupFileName)

                        ' The installer is fetched from the shared folder and verified against the
                        ' shared-folder MD5.
                        If DownloadFileFromCloud(BucketName, AwsSharedFolder & "/" & SQServerSetupFileName, SQServerSetupFilePath) AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(SQServerSetupFilePath, SQServerMD5Hash) Then
                            Trace.WriteLine("Successfully downloaded SqueezeBox Server Setup file")
                        Else
                            ' This failure message names the music library server, unlike the
                            ' generic text used for the other components.
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading SqueezeBox ... please try again later")
                            Trace.WriteLine("Failed to downloaded SqueezeBox Server Setup file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If


                'Download and install the CasaDev Tool if necessary
                If IsDevToolInstallationRequired Then

                    ' Developer tools are fetched only when IsDevToolInstallationRequired is set;
                    ' the same flag controls their uninstall and reinstall.
                    DevToolMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/CasaDev.md5")

                    'Download the LanraLor Dev Tool
                    ProgressBarStart(ProcessStepEnum.DownloadComponents)
                    If LocalInstall = True Then
                        'In local installation mode, see if the required file exists in the LocalInstallPath path
                        If File.Exists(LocalInstallPath & "\CasaDev.msi") Then
                            DevToolSetupFilePath = LocalInstallPath & "\CasaDev.msi"
                            Trace.WriteLine("Found CasaDev Setup file")
                        Else
                            'Only set a warning when the CasaDev setup file is missing
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_DevToolFileNotFound", "Error CasaDev.msi files not found")
                            Trace.WriteLine("Failed to find CasaDev Setup file")
                            ' A missing CasaDev.msi in local mode only raises a warning and the
                            ' run goes on, while a failed download further down is fatal.
                            InstallWarnings = True
                        End If
                    Else
                        'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                        'from a previous install
                        'If so, it will just use that as configured
                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\CasaDev.msi", DevToolMD5Hash) = True Then
                            ' Reuses the cached CasaDev.msi when its MD5 matches.
                            DevToolSetupFilePath = InstallTempFolder & "\CasaDev.msi"
                            Trace.WriteLine("Latest CasaDev Setup file already downloaded")
                        Else
                            'Display the Downloading Components Page
                            Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            Me.SubTitle = TranslationSvc.GetString("INS_DownloadingDevTool", "Downloading Developer Tools")

                            'Download Developer Tools files
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingDevToolStep", "Downloading Developer Tools...")
                            DevToolSetupFilePath = InstallTempFolder & "\CasaDev.msi"
                            Application.DoEvents()
                            Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/CasaDev.msi")

                            ' Download and verification must both succeed; otherwise the run
                            ' returns with InstallErrors set.
                            If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/CasaDev.msi", DevToolSetupFilePath) AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(DevToolSetupFilePath, DevToolMD5Hash) Then
                                Trace.WriteLine("Successfully downloaded CasaDev Setup file")
                            Else
                                InstallStepLbl.Text = TranslationSvc.GetString("INS_ErrorDownloadingSetupFiles", "Error downloading setup files ... please try again later")
                                Trace.WriteLine("Failed to downloaded CasaDev Setup file")
                                InstallErrors = True
                                Return
                            End If
                        End If
                    End If
                End If


                'Save of existing App Settings for Music Server Services
                If File.Exists(LanraLorSvcConfig) = True Then
                    ' The snapshots are taken here, before the uninstall block removes the old
                    ' service. They are written back only after the new Windows service msi
                    ' installs successfully. UninstallOnly runs never reach this block, so nothing
                    ' is saved for them.
                    LanraLorSvcAppSettings = Support.HelperFunctions.LoadAppSettings(LanraLorSvcConfig)
                End If

                If File.Exists(LanraLorZeroConfig) = True Then
                    ' The ZeroConfig helper's settings are kept separately and restored into the
                    ' config at the same path after the reinstall.
                    LanraLorZeroConfigAppSettings = Support.HelperFunctions.LoadAppSettings(LanraLorZeroConfig)
                End If

                If File.Exists(LanraLorIndexerConfig) Then
                    ' The indexer config is snapshotted whenever the file exists, whether or not
                    ' the indexer is being reinstalled.
                    LanraLorIndexerAppSettings = Support.HelperFunctions.LoadAppSettings(LanraLorIndexerConfig)
                End If

                If File.Exists(LanraLorHdlSvcConfig) Then
                    ' The HDL service config is snapshotted and restored by path; no install step
                    ' for it appears here.
                    LanraLorHdlSvcAppSettings = Support.HelperFunctions.LoadAppSettings(LanraLorHdlSvcConfig)
                End If

                If File.Exists(CasaKnxSvcConfig) Then
                    ' The KNX config snapshot is taken whether or not InstallKNXSvc is set.
                    CasaKnxSvcAppSettings = Support.HelperFunctions.LoadAppSettings(CasaKnxSvcConfig)
                End If

                If File.Exists(LanraLorPubNubRelaySettings) Then
                    ' The relay service config follows the same snapshot-and-restore rule as the
                    ' others.
                    LanraLorRelaySvcAppSettings = Support.HelperFunctions.LoadAppSettings(LanraLorPubNubRelaySettings)
                End If

                'Download and install Apple's Bonjour if we've determine that its necessary or not
                '--------------------------------------------------------------------------------
                If BonjourVersion Is Nothing Then

                    'Verify installation of the latest version using MD5 sig
                    'Download Bonjour
                    'If server has a 64 bit client, install 64 bit version of Bonjour

                    If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then

                        ' A BonjourVersion of Nothing is treated as "not installed". Only then is
                        ' a package chosen by platform; otherwise BonjourSetupFilePath stays
                        ' Nothing, and the later install step checks for that.
                        BonjourSetupFileName = "Bonjour64.msi"
                        ' The x64 hash is read from the release prefix, not the shared folder.
                        BonjourMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/Bonjour64.md5")
                        Trace.WriteLine("Installing 64-bit version of Bonjour")

                    Else

                        ' Non-x64 platforms get the 32-bit package and its own hash key.
                        BonjourSetupFileName = "Bonjour.msi"
                        BonjourMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/Bonjour.md5")
                        Trace.WriteLine("Installing 32-bit version of Bonjour")
                    End If

                    ' In local mode a missing Bonjour package is fatal when one is needed.
                    If LocalInstall = True Then
                        'In local installation mode, see if the required file exists in the LocalInstallPath path
                        If File.Exists(LocalInstallPath & "\" & BonjourSetupFileName) Then
                            ' The file name found here is formatted into the error text when it is
                            ' missing, for example "Error Bonjour64.msi file not found".
                            BonjourSetupFilePath = LocalInstallPath & "\" & BonjourSetupFileName
                            Trace.WriteLine("Found Bonjour installation file")
                        Else
                            InstallStepLbl.Text = String.Format(TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), BonjourSetupFileName)
                            Trace.WriteLine(String.Format("Failed to find {0} file", BonjourSetupFileName))
                            InstallErrors = True
                            Return
                        End If
                    Else
                        'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                        'from a previous install
                        'If so, it will just use that as configured
                        If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & BonjourSetupFileName, BonjourMD5Hash) = True Then
                            ' A cached package with a matching hash is reused.
                            BonjourSetupFilePath = InstallTempFolder & "\" & BonjourSetupFileName
                            Trace.WriteLine("Latest Bonjour msi file already downloaded")
                        Else
                            'Display the Downloading Components Page
                            Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                            Me.SubTitle = TranslationSvc.GetString("INS_DownloadingBonjour", "Downloading Apple Bonjour Installer")

                            'Download Bonjour files
                            InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingBonjourStep", "Downloading Apple Bonjour Installer...")
                            BonjourSetupFilePath = InstallTempFolder & "\" & BonjourSetupFileName

                            'HACK
                            ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                            Application.DoEvents()

                            Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/" & BonjourSetupFileName)

                            ' Download and MD5 must both succeed. This branch leaves the step
                            ' label unchanged on failure and only logs before returning.
                            If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/" & BonjourSetupFileName, BonjourSetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(BonjourSetupFilePath, BonjourMD5Hash) = True Then
                                Trace.WriteLine("Successfully downloaded Bonjour installation file")
                            Else
                                Trace.WriteLine("Failed to download Bonjour installation file")
                                InstallErrors = True
                                Return
                            End If
                        End If
                    End If
                Else
                    ' When BonjourVersion is set, nothing is fetched, and the later install step
                    ' is skipped because its path is Nothing.
                    Trace.WriteLine("Bonjour is already installed")
                End If

                'Download and install Web App MSI file
                'Verify installation of the latest version using MD5 sig
                'Download Web App
                'If server has a 64 bit client, install 64 bit version of Web App
                Dim WebAppSetupFileName As String

                'GUID1={63BF13FA-0CF9-4BCB-9DE5-6E6B6AE6D2EB}    20140825    LanraLor Web Application (latest)
                'GUID2={305CAE9E-6A42-4623-A27E-360FE633BCA2}    20100707    LanraLor Web Application (pre-May 2014)
                If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                    ' The x64 web application package and hash key are chosen here; the install
                    ' step later saves the version under the matching key "webservicex64".
                    WebAppSetupFileName = "webservicex64.msi"
                    WebAppMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/webservicex64.md5")
                    Trace.WriteLine("Installing 64-bit version of Web Application")
                Else
                    ' On other platforms "webservice.msi" is used, and "webservice" is the saved
                    ' version key.
                    WebAppSetupFileName = "webservice.msi"
                    WebAppMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/webservice.md5")
                End If
                ' A missing web application package in local mode aborts the run.
                If LocalInstall = True Then
                    'In local installation mode, see if the required file exists in the LocalInstallPath path
                    If File.Exists(LocalInstallPath & "\" & WebAppSetupFileName) Then
                        WebAppSetupFilePath = LocalInstallPath & "\" & WebAppSetupFileName
                        Trace.WriteLine("Found LanraLor Web Application file")
                    Else
                        InstallStepLbl.Text = String.Format(TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), WebAppSetupFileName)
                        Trace.WriteLine(String.Format("Failed to find {0} file", WebAppSetupFileName))
                        InstallErrors = True
                        Return
                    End If
                Else
                    'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                    'from a previous install
                    'If so, it will just use that as configured
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & WebAppSetupFileName, WebAppMD5Hash) = True Then
                        ' A cached web application msi is reused when its MD5 matches.
                        WebAppSetupFilePath = InstallTempFolder & "\" & WebAppSetupFileName
                        Trace.WriteLine("Latest LanraLor Web Application msi file already downloaded")
                    Else
                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        Me.SubTitle = TranslationSvc.GetString("INS_DownloadingWebApp", "Downloading LanraLor Web Application")

                        'Download Web Application files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingWebAppStep", "Downloading LanraLor Web Application...")
                        WebAppSetupFilePath = InstallTempFolder & "\" & WebAppSetupFileName

                        'HACK
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/" & WebAppSetupFileName)

                        ' Download and verification must both succeed; failure only logs and
                        ' returns, leaving the previous step text.
                        If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/" & WebAppSetupFileName, WebAppSetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(WebAppSetupFilePath, WebAppMD5Hash) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor Web Application file")
                        Else
                            Trace.WriteLine("Failed to download LanraLor Web Application file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If

                'Load LanraLor Web App's web.config file if it exists
                If LanraLorWebAppSettingsFile IsNot Nothing Then
                    If File.Exists(LanraLorWebAppSettingsFile) Then
                        ' web.config is read here, while the old web application is still
                        ' installed, because the uninstall step below removes it.
                        LanraLorIISAppSettings = Support.HelperFunctions.LoadAppSettings(LanraLorWebAppSettingsFile)
                    End If
                End If


                'Download and install Web App MSI file for the xml http request version
                'Verify installation of the latest version using MD5 sig
                WebAppSetupFileName2 = "casawebapp.msi"
                ' The single-page web package has no platform variant; its hash comes from the
                ' release prefix.
                WebAppMD5Hash2 = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/casawebapp.md5")
                ' A missing casawebapp.msi in local mode is fatal.
                If LocalInstall = True Then
                    'In local installation mode, see if the required file exists in the LocalInstallPath path
                    If File.Exists(LocalInstallPath & "\" & WebAppSetupFileName2) Then
                        WebAppSetupFilePath2 = LocalInstallPath & "\" & WebAppSetupFileName2
                        Trace.WriteLine("Found LanraLor Web Application file")
                    Else
                        InstallStepLbl.Text = String.Format(TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), WebAppSetupFileName2)
                        Trace.WriteLine(String.Format("Failed to find {0} file", WebAppSetupFileName2))
                        InstallErrors = True
                        Return
                    End If
                Else
                    'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                    'from a previous install
                    'If so, it will just use that as configured
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & WebAppSetupFileName2, WebAppMD5Hash2) = True Then
                        ' Reuses the cached casawebapp.msi when its hash matches.
                        WebAppSetupFilePath2 = InstallTempFolder & "\" & WebAppSetupFileName2
                        Trace.WriteLine("Latest LanraLor Web Application msi file already downloaded")
                    Else
                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        Me.SubTitle = TranslationSvc.GetString("INS_DownloadingWebApp", "Downloading LanraLor Single Page Web Application")

                        'Download Single Page Web Application files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingWebAppStep", "Downloading LanraLor Single Page Web Application...")
                        WebAppSetupFilePath2 = InstallTempFolder & "\" & WebAppSetupFileName2

                        'HACK
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/" & WebAppSetupFileName2)


                        ' A failed download or hash check of casawebapp.msi aborts the run.
                        If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/" & WebAppSetupFileName2, WebAppSetupFilePath2) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(WebAppSetupFilePath2, WebAppMD5Hash2) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor Single Page Web Application file")
                        Else
                            Trace.WriteLine("Failed to download LanraLor Single Page Web Application file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If


                'LanraLorX msi GUID: {FAAB74CC-185D-4A87-BB6C-D5092A68C3A2}

                'Download and install LanraLorX msi
                'Verify installation of the latest version using MD5 sig
                LanraLorXAppSetupFileName = "LanraLorX.msi"
                ' The LanraLorX package is gathered the same way: local file, verified cache, or
                ' download.
                LanraLorXAppMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/LanraLorX.md5")

                ' In local mode the LanraLorX package must be present, or the run stops.
                If LocalInstall = True Then
                    'In local installation mode, see if the required file exists in the LocalInstallPath path
                    If File.Exists(LocalInstallPath & "\" & LanraLorXAppSetupFileName) Then
                        LanraLorXAppSetupFilePath = LocalInstallPath & "\" & LanraLorXAppSetupFileName
                        Trace.WriteLine("Found LanraLor Web Application file")
                    Else
                        InstallStepLbl.Text = String.Format(TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), LanraLorXAppSetupFileName)
                        Trace.WriteLine(String.Format("Failed to find {0} file", LanraLorXAppSetupFileName))
                        InstallErrors = True
                        Return
                    End If
                Else
                    'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                    'from a previous install
                    'If so, it will just use that as configured
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & LanraLorXAppSetupFileName, LanraLorXAppMD5Hash) = True Then
                        ' A cached LanraLorX.msi is reused when its MD5 matches.
                        LanraLorXAppSetupFilePath = InstallTempFolder & "\" & LanraLorXAppSetupFileName
                        Trace.WriteLine("Latest LanraLorX Web Application msi file already downloaded")
                    Else
                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        Me.SubTitle = TranslationSvc.GetString("INS_DownloadingLanraLorXApp", "Downloading LanraLorX Web Application")

                        'Download LanraLorX Web Application files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingLanraLorXAppStep", "Downloading LanraLorX Web Application...")
                        LanraLorXAppSetupFilePath = InstallTempFolder & "\" & LanraLorXAppSetupFileName

                        'HACK
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/" & LanraLorXAppSetupFileName)


                        ' Download and hash must both succeed for LanraLorX.msi.
                        If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/" & LanraLorXAppSetupFileName, LanraLorXAppSetupFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(LanraLorXAppSetupFilePath, LanraLorXAppMD5Hash) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLorX Web Application file")
                        Else
                            Trace.WriteLine("Failed to download LanraLorX Web Application file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If

                'Download and install CasaSetup Web Setup
                'GUId3={BB3A352B-73D0-4D25-8C13-C7A48874FA46}   20100819    CasaSetup

                Dim CasaSetupFileName As String
                ' The Web Setup package and hash are chosen by platform. The saved version key
                ' later mirrors this choice: "CasaSetup64" or "CasaSetup".
                Dim CasaSetupMD5Hash As String


                ' PlatformType is asked again for each component instead of being cached, so every
                ' platform-specific pick uses the same test.
                If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                    CasaSetupFileName = "CasaSetup64.msi"
                    CasaSetupMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/CasaSetup64.md5")
                    Trace.WriteLine("Installing 64-bit version of Web Setup")
                Else
                    CasaSetupFileName = "CasaSetup.msi"
                    CasaSetupMD5Hash = DownloadStringFromCloud(BucketName, AwsDownloaFolder & "/CasaSetup.md5")
                End If


                ' A missing Web Setup package in local mode aborts the run.
                If LocalInstall = True Then
                    'In local installation mode, see if the required file exists in the LocalInstallPath path
                    If File.Exists(LocalInstallPath & "\" & CasaSetupFileName) Then
                        WebAppSetupInstallerFilePath = LocalInstallPath & "\" & CasaSetupFileName
                        Trace.WriteLine("Found LanraLor Web Setup file")
                    Else
                        InstallStepLbl.Text = String.Format(TranslationSvc.GetString("INS_ErrorFileNotFound", "Error {0} file not found"), CasaSetupFileName)
                        Trace.WriteLine(String.Format("Failed to find {0} file", CasaSetupFileName))
                        InstallErrors = True
                        Return
                    End If
                Else
                    'If the .msi doesn't exist in the LocalInstallPath path, check the InstallTempFolder temp folder to see if the current .msi
                    'from a previous install
                    'If so, it will just use that as configured
                    If Support.HelperFunctions.DidVerifyFileUsingMD5Hash(InstallTempFolder & "\" & CasaSetupFileName, CasaSetupMD5Hash) = True Then
                        ' A cached Web Setup package is reused when its MD5 matches.
                        WebAppSetupInstallerFilePath = InstallTempFolder & "\" & CasaSetupFileName
                        Trace.WriteLine("Latest LanraLor Web Setup msi file already downloaded")
                    Else
                        'Display the Downloading Components Page
                        Me.Title = TranslationSvc.GetString("INS_DownloadComponentsTitle", "Downloading Components")
                        Me.SubTitle = TranslationSvc.GetString("INS_DownloadingCasaSetup", "Downloading LanraLor Web Setup")

                        'Download Web Setup files
                        InstallStepLbl.Text = TranslationSvc.GetString("INS_DownloadingCasaSetupStep", "Downloading LanraLor Web Setup...")
                        WebAppSetupInstallerFilePath = InstallTempFolder & "\" & CasaSetupFileName

                        'HACK
                        ProgressBarUpdate(ProcessStepEnum.DownloadComponents, 40)
                        Application.DoEvents()

                        Trace.WriteLine("Downloading: lanralor-public:" & AwsDownloaFolder & "/" & CasaSetupFileName)


                        ' Download and verification of the Web Setup package must both succeed
                        ' before the run moves on to uninstalling.
                        If DownloadFileFromCloud(BucketName, AwsDownloaFolder & "/" & CasaSetupFileName, WebAppSetupInstallerFilePath) = True AndAlso Support.HelperFunctions.DidVerifyFileUsingMD5Hash(WebAppSetupInstallerFilePath, CasaSetupMD5Hash) = True Then
                            Trace.WriteLine("Successfully downloaded LanraLor Web Setup file")
                        Else
                            Trace.WriteLine("Failed to download LanraLor Web Setup file")
                            InstallErrors = True
                            Return
                        End If
                    End If
                End If
            End If

            'Before installing any new services, we need to remove any existing .msi's that might interfere with reinstallation
            'uninstall existing applications
            If UninstallOnly = True Or IsLanraLorServicePrevInstalled = True Or IsLanraLorWebSetupAppPrevInstalled = True Then

                ' The block is entered on UninstallOnly or when the service or Web Setup was
                ' installed before; Or evaluates all three flags. Each step inside checks its own
                ' flag, so, for example, the web application is removed only when this block is
                ' entered and IsLanraLorWebAppPrevInstalled is True.
                If IsLanraLorWebSetupAppPrevInstalled = True Then

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallCasaSetup", "Uninstalling LanraLor Web Setup")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallCasaSetupStep", "Uninstalling LanraLor Web Setup...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebSetupApp)
                    Application.DoEvents()

                    ' The stored previous version value is used as the product code. For example,
                    ' "/x " & "{…}" & " /quiet " gives "/x {…} /quiet ".
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebSetupApp, "/x " & LanraLorWebSetupAppPrevInstalledVersion & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Web Setup")
                        ' The ASP.NET temporary files for "casasetup" are cleared only after a
                        ' successful uninstall.
                        ClearAspNetTempFolder("casasetup")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Web Setup")
                        ' A failed uninstall sets InstallErrors to False and InstallWarnings to
                        ' True, so it does not stop the later Windows service install, which
                        ' checks InstallErrors = False.
                        InstallErrors = False
                        InstallWarnings = True
                    End If
                End If

                If IsLanraLorWebAppPrevInstalled = True Then

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallWebApp", "Uninstalling LanraLor Web Application")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallWebAppStep", "Uninstalling LanraLor Web Application...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebApp)
                    Application.DoEvents()

                    ' The web application's previous product code comes from
                    ' LanraLorWebAppPrevInstalledVersion. A failure is treated as a warning, as
                    ' above.
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebApp, "/x " & LanraLorWebAppPrevInstalledVersion & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Web Application")
                        ' On success the "lanralor" ASP.NET temp folder is cleared.
                        ClearAspNetTempFolder("lanralor")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Web Application")
                        InstallErrors = False
                        InstallWarnings = True
                    End If
                End If

                'When uninstalling LanraLorWeb2, we just need to get all installations of this program
                'and get the latest LanraLor Web2 GUID and locate the installation path.  Then we trigger the uninstallation
                If WebAppInstalledVersion = 2 Then


                    ' When WebAppInstalledVersion is 2, the single-page web application is removed
                    ' by LanraLorWebApp2GUID. This step reuses the UninstallLanraLorWebApp
                    ' progress step.
                    Trace.WriteLine("Uninstalling LanraLor Web App GUID: " & LanraLorWebApp2GUID)

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallWebApp", "Uninstalling LanraLor Single Page Web Application")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallWebAppStep", "Uninstalling LanraLor Single Page Web Application...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebApp)
                    Application.DoEvents()

                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebApp, "/x " & LanraLorWebApp2GUID & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Single Page Web Application")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Single Page Web Application")
                        ' As with the other web uninstalls, a failure becomes a warning and
                        ' InstallErrors is set to False.
                        InstallErrors = False
                        InstallWarnings = True
                    End If
                End If

                If IsLanraLorXWebAppInstalled = True Then
                    ' The LanraLorX removal uses LanraLorXWebAppGUID and shares the web
                    ' application progress step.
                    Trace.WriteLine("Uninstalling LanraLorX Web App GUID: " & LanraLorXWebAppGUID)

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallLanraLorXApp", "Uninstalling LanraLorX Web Application")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallLanraLorXAppStep", "Uninstalling LanraLorX Web Application...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWebApp)
                    Application.DoEvents()

                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWebApp, "/x " & LanraLorXWebAppGUID & msiParams) Then
                        Trace.WriteLine("Successfully Uninstalled LanraLorX Web Application")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLorX Web Application")
                        ' A LanraLorX uninstall failure is downgraded to a warning.
                        InstallErrors = False
                        InstallWarnings = True
                    End If
                End If

                'CasaDev GUID={39282460-C227-41F0-92CF-3CA2DBFC8EC7}
                'Uninstall the CasaDev application if its needs to be uninstalled and reinstalled
                If IsDevToolInstallationRequired AndAlso IsDevToolPrevInstalled Then

                    ' Developer tools are removed only when they were installed before and will be
                    ' reinstalled in this run.
                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallDevTool", "Uninstalling Developer Tools")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallDevToolStep", "Uninstalling Developer Tools...")
                    ProgressBarStart(ProcessStepEnum.UninstallDevTool)
                    Application.DoEvents()

                    If RunMSIExec(ProcessStepEnum.UninstallDevTool, "/x " & DevToolGUID & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled CasaDev Developer Tool")
                        ClearAspNetTempFolder("casadev")
                    Else
                        ' A developer tools uninstall failure is only logged; no error or warning
                        ' flag is set.
                        Trace.WriteLine("Failed to Uninstall CasaDev Developer Tool")
                    End If
                End If

                'Stop all running services before trying to uninstall them
                If Support.HelperFunctions.StopServices(DisableBonjour) = False Then
                    ' The services have to be stopped before their packages are uninstalled. A
                    ' failure here is fatal and returns, even though the web packages above may
                    ' already have been removed.
                    Trace.WriteLine("Failed to stop the LanraLor Multi-Room Music services. Try stopping these " & vbNewLine &
                                        "service manually using the 'Services' applet in the Administration Tools, then" & vbNewLine &
                                        "re-run the LanraLor install or uninstall application.")
                    InstallErrors = True
                    Return
                End If

                'Close Squeezebox before uninstall
                If IsSqueezeBoxInstallationRequired Then
                    ' When the music library server is going to be reinstalled, its service is
                    ' unregistered and its tray process is killed first.
                    UnRegisterService(SqueezeBoxServiceName)
                    KillProcess("SqueezeTray")
                End If

                ' The remaining service packages are removed in a fixed order: upgrade service,
                ' indexer, KNX and finally the main Windows service. Each failure is only logged.
                If IsLanraLorUpgradeSvcInstalled Then

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallUpgradeSvc", "Uninstalling LanraLor Upgrade Service")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallUpgradeSvcStep", "Uninstalling LanraLor Upgrade Service...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorUpgradeService)
                    Application.DoEvents()

                    ' A failed upgrade service uninstall is logged without setting InstallErrors
                    ' or InstallWarnings.
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorUpgradeService, "/x " & LanraLorUpgradeSvcGUID & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Upgrade Service")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Upgrade Service")
                    End If

                End If

                'Uninstall old Casa Indexer Service if exists
                If IsLanraLorIndexerPrevInstalled Then

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallIndexerService", "Uninstalling LanraLor Indexer Service")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallIndexerServiceStep", "Uninstalling LanraLor Indexer Service...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorIndexerService)
                    Application.DoEvents()

                    ' The old indexer is removed by LanraLorIndexerSvcGUID whenever it was
                    ' installed, whether or not it will be reinstalled.
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorIndexerService, "/x " & LanraLorIndexerSvcGUID & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Indexer Service")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Indexer Service")
                    End If

                End If

                If IsCasaKnxSvcPrevInstalled Then

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallKnxDriver", "Uninstalling KNX Driver for LanraLor")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallKnxDriverStep", "Uninstalling KNX Driver for LanraLor...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorKNXService)
                    Application.DoEvents()

                    ' The KNX package is removed whenever IsCasaKnxSvcPrevInstalled is set, even
                    ' when InstallKNXSvc is False and it will not come back.
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorKNXService, "/x " & CasaKnxSvcGUID & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled KNX Driver for LanraLor")
                    Else
                        Trace.WriteLine("Failed to Uninstall KNX Driver for LanraLor")
                    End If

                End If


                'Uninstall the Casa Svc Application if its necessary to stop and run uninstall again
                If IsLanraLorServicePrevInstalled Then

                    Me.Title = TranslationSvc.GetString("INS_UninstallComponentsTitle", "Uninstalling Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_UninstallMusicServer", "Uninstalling LanraLor Multi-Room Music Server Service")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_UninstallMusicServerStep", "Uninstalling LanraLor Multi-Room Music Server Service...")
                    ProgressBarStart(ProcessStepEnum.UninstallLanraLorWinService)
                    Application.DoEvents()

                    ' The main service is removed last, after the services it depends on were
                    ' stopped.
                    If RunMSIExec(ProcessStepEnum.UninstallLanraLorWinService, "/x " & LanraLorServiceGUID & msiParams) = True Then
                        Trace.WriteLine("Successfully Uninstalled LanraLor Multi-Room Music Server Service")
                    Else
                        Trace.WriteLine("Failed to Uninstall LanraLor Multi-Room Music Server Service")
                    End If

                    ' After the main service is gone, its old shortcuts are deleted and its
                    ' firewall app entries and ports are dropped. The install stage below adds
                    ' them back.
                    DeletePreviousShortcuts()

                    'Delete Firewall Ports and App Settings.  We deleted AppPool when deleted Web App and Web Setup.. not really sure how to deal with AppPool
                    'Probably should try and delete if we know the previous version is less than LanraLor 3.5
                    Support.HelperFunctions.DeleteLanraLorAppAndPorts()
                End If

            End If

            'Install .msi files
            If Not UninstallOnly Then

                ' The install stage runs only when the download stage completed. At this point
                ' each required setup path is set, because every missing file returned earlier.
                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")

                'Install LanraLor Upgrade Service
                'LanraLorUpgradeSvc GUID={7754C3A8-9A42-4E3D-AE8E-4E411922AB58}
                If UpgradeSvcSetupFilePath IsNot Nothing Then

                    ' Any run that reaches this point without UninstallOnly has
                    ' UpgradeSvcSetupFilePath set, because the download stage either set it or
                    ' returned.
                    Me.SubTitle = TranslationSvc.GetString("INS_InstallUpgradeSvc", "Installing LanraLor Upgrade Service")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallUpgradeSvcStep", "Installing LanraLor Upgrade Service...")
                    ProgressBarStart(ProcessStepEnum.InstallCasaUpgradeService)
                    Application.DoEvents()

                    ' msiParams is " /quiet ", so the result looks like " /quiet  /L*
                    ' "<AllUsersApplicationData>\Log\UpgradeSvcInstall.log"". /L* asks msiexec to
                    ' write a full log to that file.
                    Dim sParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\UpgradeSvcInstall.log"""

                    ' The msi path is wrapped in quotes so that folders with spaces reach msiexec
                    ' as one argument.
                    If RunMSIExec(ProcessStepEnum.InstallCasaUpgradeService, "/i """ & UpgradeSvcSetupFilePath & """" & sParams) Then
                        Trace.WriteLine("Successfully installed LanraLor Upgrade Service")
                    Else
                        Trace.WriteLine("Failed to install LanraLor Upgrade Service")
                        ' A failed upgrade service install is a warning, not an error.
                        InstallWarnings = True
                    End If
                End If

                If InstallKNXSvc = True Then
                    Me.SubTitle = TranslationSvc.GetString("INS_InstallKnxDriver", "Installing KNX Driver for LanraLor")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallKnxDriverStep", "Installing KNX Driver for LanraLor...")
                    ProgressBarStart(ProcessStepEnum.InstallLanraLorKNXService)
                    Application.DoEvents()

                    Dim sParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\CasaKnxSvcInstall.log"""

                    ' The KNX package is installed before the main service.
                    If RunMSIExec(ProcessStepEnum.InstallLanraLorKNXService, "/i """ & CasaKnxSvcSetupFilePath & """" & sParams) = True Then
                        Trace.WriteLine("Successfully installed KNX Driver for LanraLor")
                        ' The saved version key matches the package base name, for example
                        ' "CasaKnxSvc".
                        SaveLatestVersionInstalled("CasaKnxSvc")
                    Else
                        ' A KNX install failure sets InstallErrors to False, which keeps the main
                        ' Windows service install below enabled.
                        InstallErrors = False
                        InstallWarnings = True
                        Trace.WriteLine("Failed to install KNX Driver for LanraLor")
                    End If
                End If


                If InstallIndexerSvc = True Then
                    Me.SubTitle = TranslationSvc.GetString("INS_InstallIndexerService", "Installing LanraLor Indexer Service")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallIndexerServiceStep", "Installing LanraLor Indexer Service...")
                    ProgressBarStart(ProcessStepEnum.InstallLanraLorIndexerService)
                    Application.DoEvents()

                    Dim sParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\IndexerServiceInstall.log"""

                    ' The indexer installs with its own log file under
                    ' AllUsersApplicationData\Log.
                    If RunMSIExec(ProcessStepEnum.InstallLanraLorIndexerService, "/i """ & IndexerSetupFilePath & """" & sParams) = True Then
                        Trace.WriteLine("Successfully installed LanraLor Indexer service")
                        ' On success the indexer version is saved under the key "indexer".
                        SaveLatestVersionInstalled("indexer")
                    Else
                        ' An indexer install failure is a warning only.
                        InstallWarnings = True
                        Trace.WriteLine("Failed to install LanraLor Indexer service")
                    End If
                End If

                'Run VCRedist and register the DLLs regardless if there is a new Server version or not
                Me.SubTitle = TranslationSvc.GetString("INS_InstallMusicServer", "Installing LanraLor Multi-Room Music Server Service")
                ' The subtitle and step label are set before the InstallErrors check, so they show
                ' even when the main install is skipped.
                InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallMusicServerStep", "Installing LanraLor Multi-Room Music Server Service...")
                ProgressBarStart(ProcessStepEnum.InstallLanraLorWinService)
                Application.DoEvents()

                ' InstallErrors can only be True here if it was already True when the method
                ' started and no later step set it to False, because every failure above that set
                ' it also returned.
                If InstallErrors = False Then

                    ' The runtimes and DLL registration run before the service msi and receive
                    ' InstallTempFolder as their folder.
                    RunVCRedistAndRegDll(InstallTempFolder)

                    ' The main service log is written to WinServiceInstall.log.
                    Dim sParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WinServiceInstall.log"""

                    ' Everything from DLL registration to the settings merge and file copies
                    ' depends on this msi succeeding. A failure skips all of it without setting
                    ' any flag.
                    If RunMSIExec(ProcessStepEnum.InstallLanraLorWinService, "/i """ & WinServiceSetupFilePath & """" & sParams) = True Then

                        'Run RegisterDlls ... perhaps once... and then in RebuildLanraLor also
                        RegisterLanraLorHwDll()

                        'Flag the Music Server service as installed
                        InstalledWinService = True
                        ' InstalledWinService has just been set, so other wizard code can tell the
                        ' main service is in place.
                        Trace.WriteLine("Successfully installed Music Server service")
                        ' The main service version is saved under the key "winservice", the same
                        ' base name as the msi and its .md5 key.
                        SaveLatestVersionInstalled("winservice")

                        ' CreateControlModulesFromTemplates returns the number of modules copied,
                        ' and that number is logged.
                        Trace.WriteLine(String.Format("Copied {0} Control Modules from Templates folder", CreateControlModulesFromTemplates()))

                        'Add Logon as Service Privilege to LanraLor User
                        If Support.HelperFunctions.SetLogonAsServicePrivilege(DomainNameTB.Text & "\" & UserNameTB.Text) Then
                            ' The account is built from the wizard's domain and user boxes; for
                            ' example, domain "HOME" and user "casa" give "HOME\casa".
                            Trace.WriteLine("Successfully added 'Logon as Service' privilege to User: " & DomainNameTB.Text & "\" & UserNameTB.Text)
                        Else
                            Trace.WriteLine("Failed to add 'Logon as Service' privilege to User: " & DomainNameTB.Text & "\" & UserNameTB.Text)
                            ' Failing to grant the logon right is only a warning; the install goes
                            ' on.
                            InstallWarnings = True
                        End If

                        'Configure the Windows Update Service if we are installing on a CasaServer or a MusicBox PC
                        If My.Computer.Name.ToLower = "casaserver" OrElse My.Computer.Name.ToLower = "musicbox" Then

                            'If we're on Windows 10, set the Windows Update service to start automatically so
                            'these PC's can install and restart after then install the Microsoft Cumulative updates
                            If Support.HelperFunctions.IsWindows10OrGreater() Then

                                ' The Windows Update changes apply only when the lower-cased
                                ' computer name is exactly "casaserver" or "musicbox". On Windows
                                ' 10 or later the wuauserv service is set to auto start and then
                                ' started, and the start result is not checked.
                                If ChangeServiceStartMode("wuauserv", "auto") = True Then
                                    Trace.WriteLine("Successfully set Windows Update Service config to Automatic")
                                Else
                                    Trace.WriteLine("Failed to change Windows Update Service config")
                                End If

                                'Start the Windows Update service when we're on a CasaServer or MusicBox.  This will allow us
                                'to apply existing Microsoft Updates when installing or update LanraLor programs
                                StartService("wuauserv", Nothing)

                            Else
                                'If we're not on Windows 10, stop and disable the service so
                                'these PC's will not slow down when applying Microsoft updates when installing or update LanraLor programs.
                                Support.HelperFunctions.StopService("wuauserv", Nothing)
                                ' On older systems the service is stopped first and then set to
                                ' disabled, so it does not run again before the next reboot.
                                If ChangeServiceStartMode("wuauserv", "disabled") = True Then
                                    Trace.WriteLine("Successfully disabled Windows Update Service")
                                Else
                                    Trace.WriteLine("Failed to disable Windows Update Service")
                                End If

                            End If
                        End If

                        'For Windows Server 2003 we need to add an override speaker count app settings because we are on multiple NICs
                        If Support.HelperFunctions.IsWinServer2003() Then
                            ' A new list is created when no previous service config existed, so
                            ' the override can still be written into the fresh config.
                            If LanraLorSvcAppSettings Is Nothing Then LanraLorSvcAppSettings = New SortedList(Of String, String)
                            Support.HelperFunctions.UpdateAppSettings(LanraLorSvcAppSettings, "OverrideSpeakerCount", "True")
                            ' OverrideSpeakerCount is written as the string "True", the form the
                            ' appSettings list stores.
                            Trace.WriteLine("Windows Server 2003 Detected: Setting OverrideSpeakerCount to True")
                        End If

                        'If the LanraLorSvcAppSettings settings has an app setting called "ZeroConfigWrapperType" remove it as we no longer use it
                        'in LanraLor Version 4.
                        If Not LanraLorSvcAppSettings Is Nothing AndAlso LanraLorSvcAppSettings.ContainsKey("ZeroConfigWrapperType") Then
                            ' The obsolete key is removed from the snapshot before the merge, so
                            ' it is not carried into the new config.
                            LanraLorSvcAppSettings.Remove("ZeroConfigWrapperType")
                            Trace.WriteLine("Deleted ZeroConfigWrapperType AppSetting")
                        End If

                        'Merge old appsettings back into new appsettings
                        Support.HelperFunctions.UpdateAppSettingsSection(LanraLorSvcConfig, LanraLorSvcAppSettings)
                        ' Each snapshot is written into the matching freshly installed config, and
                        ' a snapshot that is Nothing is passed through as is. The service config
                        ' is merged first, so the later copy to config.bak captures the merged
                        ' settings rather than the msi's defaults.
                        Support.HelperFunctions.UpdateAppSettingsSection(LanraLorIndexerConfig, LanraLorIndexerAppSettings)
                        Support.HelperFunctions.UpdateAppSettingsSection(LanraLorZeroConfig, LanraLorZeroConfigAppSettings)
                        Support.HelperFunctions.UpdateAppSettingsSection(LanraLorHdlSvcConfig, LanraLorHdlSvcAppSettings)
                        Support.HelperFunctions.UpdateAppSettingsSection(CasaKnxSvcConfig, CasaKnxSvcAppSettings)
                        Support.HelperFunctions.UpdateAppSettingsSection(LanraLorPubNubRelaySettings, LanraLorRelaySvcAppSettings)

                        'Make sure the Event Log is set to overwrite the oldest entry once it reaches its max size
                        If Support.HelperFunctions.ChangeApplicationLogOverflowAction(OverflowAction.OverwriteAsNeeded) Then
                            ' The Application event log is set to overwrite the oldest entries
                            ' when it is full; failure is only logged.
                            Trace.WriteLine("Successfully updated Application Log overflow action to 'Overwrite As Needed'")
                        Else
                            Trace.WriteLine("Failed to change Application Log overflow action to 'Overwrite As Needed'")
                        End If

                        'Copy sample prayer files to the LanraLor data store
                        CopyFiles(InstallPath & "\Prayers", "*.xml", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Prayers\Custom")

                        'Copy the device images
                        CopyFiles(InstallPath & "\Images\ExternalDevices", "*.*", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Images\Devices")

                        'Copy the Audio files
                        CopyFiles(InstallPath & "\Audio", "*.*", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData)

                        'Copy default LanraLor Svc App Settings to a backup file
                        CopyFile(InstallPath & "\LanraLorSvc.exe.config", InstallPath & "\config.bak", True)

                        'Copy the default LanraLor Equalizer file to the AllUserData folder
                        CopyFile(InstallPath & "\Equalizer\ax-eq-default.json", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\ax-eq.json", False)

                        'Copy the Airable Config file to the AllUserData
                        CopyFile(InstallPath & "\Airable.json", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Airable.json", True)

                        'Copy the TTS voices file to the AllUserData
                        CopyFile(InstallPath & "\TTS\voices.json", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\voices.json", True)

                        'Copy the Default Image Categories Files
                        CopyFiles(InstallPath & "\Images\Categories", "*.*", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Images\Categories")

                    End If

                End If

                'Register WCF with IIS
                'If this PC hasn't registered WCF with IIS, make sure we do so before we get too far into the install process.
                'Windows XP, Vista, Win7, Win8, service their internal IIS differently this code attempts to accommodate them
                'https://msdn.microsoft.com/en-us/library/aa751879.aspx
                InstallStepLbl.Text = TranslationSvc.GetString("INS_RegisterWCFStep", "Registering WCF with IIS...")
                ' WCF and ASP.NET registration runs whether or not the main service installed.
                Application.DoEvents()

                ' RegisteredWCFwithIIS is set True whenever a registration path succeeds, so code
                ' reading it later skips this block.
                If RegisteredWCFwithIIS = False Then
                    Trace.WriteLine("WCF has not been registered with IIS")

                    'If LanraLor runs on Windows 10, we don't need to install and IIS registration code
                    If Support.HelperFunctions.IsWindows10OrGreater() Then
                        ' Windows 10 is tested first because IsWindows8OrGreater and
                        ' IsWindows7OrGreater are also True there. On Windows 10 the flag is set
                        ' without running anything.
                        Trace.WriteLine("Ignore registering WCF with IIS")
                        RegisteredWCFwithIIS = True
                    ElseIf Support.HelperFunctions.IsWindows8OrGreater() Then


                        'Microsoft change the way WCF with .Net 4.5+ installs
                        Dim features As New List(Of String) From {
                              "WCF-HTTP-Activation45",             ' Windows Communication Foundation HTTP Activation
                              "WCF-Pipe-Activation45",             ' Windows Communication Foundation Pipe Activation
                              "WCF-TCP-Activation45",              ' Windows Communication Foundation TCP Activation
                              "NetFx4Extended-ASPNET45",           ' Microsoft .NET Framework 4.X.X with ASP.NET 4.X.X (one per major version)
                              "IIS-ASPNET45",                      ' Microsoft .NET Extensibility 4.X.X
                              "IIS-NetFxExtensibility45"           ' ASP.NET 4.X
                        }

                        ' On Windows 8 and later, the six optional features are requested
                        ' together. The flag is set only when InstallFeature reports success for
                        ' the list.
                        If InstallFeature(features) = True Then
                            Trace.WriteLine("Successfully enabled WCF and ASP.Net in IIS")
                            RegisteredWCFwithIIS = True
                        Else
                            Trace.WriteLine("Failed to enable WCF Http Activation45")
                        End If

                    ElseIf Support.HelperFunctions.IsWindows7OrGreater() Then
                        ' Windows 7 needs only the WCF HTTP activation feature.
                        Dim features As New List(Of String) From {
                              "WCF-HTTP-Activation"              ' Windows Communication Foundation HTTP Activation
                             }

                        ' The flag is set only when that single feature is enabled.
                        If InstallFeature(features) = True Then
                            Trace.WriteLine("Successfully enabled WCF Http Activation")
                            RegisteredWCFwithIIS = True
                        Else
                            Trace.WriteLine("Failed to enable WCF Http Activation")
                        End If
                    Else
                        ' Run ServiceModelReg -i to register WCF with IIS
                        If RunServiceModelReg(" -i -x", ProcessStepEnum.RegisterWCFwithIIS) Then
                            ' On older systems the registration chain is: ServiceModelReg "-i -x",
                            ' then ASP.NET registration, then, on pre-Vista systems or Server
                            ' 2003, the .svc script maps at "W3SVC/1/ROOT". Each step runs only
                            ' after the one before it succeeds, and only the first step sets the
                            ' flag.
                            Trace.WriteLine("WCF successfully registered WCF with IIS")
                            RegisteredWCFwithIIS = True

                            'If we successful, will want to register ASP.Net with IIS as well
                            If RunASPNet_RegIIS(ProcessStepEnum.RegisterWCFwithIIS) Then
                                Trace.WriteLine("Successfully registered ASP.Net with IIS")

                                'If we successfully register ASP.Net with IIS, we'll register the .svc extension with WCF in the next step.
                                If (Support.HelperFunctions.IsWindowsVistaOrGreater() = False) Or Support.HelperFunctions.IsWinServer2003() Then

                                    'On All OS's except Windows Vista, Windows 7, Windows 8 and Windows 10, let the installer register the .svc and .disco extensions with IIS
                                    If RunServiceModelReg(" -s:W3SVC/1/ROOT -v", ProcessStepEnum.RegisterWCFwithIIS) Then
                                        ' A script-map failure is only logged; the WCF flag stays
                                        ' True.
                                        Trace.WriteLine("Successfully registered SVC script maps with IIS")
                                    Else
                                        Trace.WriteLine("Failed to register SVC script maps with IIS")
                                    End If
                                End If
                            Else
                                ' An ASP.NET registration failure is logged and the script-map
                                ' step is skipped.
                                Trace.WriteLine("Failed to register ASP.Net with IIS")
                            End If


                        Else
                            ' When ServiceModelReg fails, the flag stays False, so a later run
                            ' tries again.
                            Trace.WriteLine("WCF failed to register WCF with IIS")
                        End If
                    End If
                Else
                    Trace.WriteLine("WCF is already registered with IIS")
                End If

                'Register json and otf mimetypes in iis
                CheckIISForJsonAndOtfMimeTypes()


                'Install the new Web Setup
                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                ' The Web Setup package is installed next; its path is always set in runs that
                ' reach this point.
                Me.SubTitle = TranslationSvc.GetString("INS_InstallCasaSetup", "Installing LanraLor Web Setup")
                InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallCasaSetupStep", "Installing LanraLor Web Setup...")
                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebSetupApp)
                Application.DoEvents()

                ' The pool name keeps its own double quotes because it contains spaces and is
                ' passed as the msiexec property TARGETAPPPOOL="ASP.NET v4.0".
                Dim TargetAppPoolName = """ASP.NET v4.0"""

                If Support.HelperFunctions.IsWindowsVistaOrGreater() Then
                    ' On Vista or later the custom pool is created if it is missing and then
                    ' checked again. If it exists, "LanraLorAppPool" is used. If creation failed,
                    ' Windows 8 or later falls back to "ASP.NET v4.0 DefaultAppPool", and Vista or
                    ' 7 keep "ASP.NET v4.0". Pre-Vista systems also keep "ASP.NET v4.0".
                    If Not Support.HelperFunctions.IsLanraLorAppPoolAvailable() Then
                        Support.HelperFunctions.CreateLanraLorAppPool()
                    End If
                    If Support.HelperFunctions.IsLanraLorAppPoolAvailable() Then
                        TargetAppPoolName = """LanraLorAppPool"""
                    ElseIf Support.HelperFunctions.IsWindows8OrGreater() Then
                        TargetAppPoolName = """ASP.NET v4.0 DefaultAppPool"""
                    End If
                End If

                ' Example result: " /quiet  /L*
                ' "<AllUsersApplicationData>\Log\WebSetupInstall.log"
                ' TARGETAPPPOOL="LanraLorAppPool"".
                Dim myParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WebSetupInstall.log"" " & "TARGETAPPPOOL=" & TargetAppPoolName

                ' Web package install failures are only logged and set no error or warning flag.
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebSetupApp, "/i """ & WebAppSetupInstallerFilePath & """" & myParams) Then
                    Trace.WriteLine("Successfully Installed LanraLor Web Setup")

                    ' The saved version key follows the same platform test that chose the package,
                    ' for example "CasaSetup64" on x64.
                    If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                        SaveLatestVersionInstalled("CasaSetup64")
                    Else
                        SaveLatestVersionInstalled("CasaSetup")
                    End If
                Else
                    ' A failed Web Setup install leaves the saved version unchanged.
                    Trace.WriteLine("Failed to Install LanraLor Web Setup")
                End If

                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                Me.SubTitle = TranslationSvc.GetString("INS_InstallWebApp", "Installing LanraLor Web Application")
                InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallWebAppStep", "Installing LanraLor Web Application...")
                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebApp)
                Application.DoEvents()

                ' The first web application gets the same pool, with its own log file name.
                myParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WebServiceInstall.log"" " & "TARGETAPPPOOL=" & TargetAppPoolName

                ' WebAppSetupFilePath points at the package picked for the platform earlier.
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebApp, "/i """ & WebAppSetupFilePath & """" & myParams) = True Then
                    Trace.WriteLine("Successfully Installed LanraLor Web Service")

                    'Save the version of the installed web service
                    If Support.HelperFunctions.PlatformType() = Support.HelperFunctions.PlatformTypeEnum.x64 Then
                        ' The version key mirrors the x64 file name, "webservicex64".
                        SaveLatestVersionInstalled("webservicex64")
                    Else
                        SaveLatestVersionInstalled("webservice")
                    End If

                Else
                    Trace.WriteLine("Failed to Install LanraLor Web Service")
                End If

                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                Me.SubTitle = TranslationSvc.GetString("INS_InstallWebApp", "Installing LanraLorX Web Application")
                InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallWebAppStep", "Installing LanraLorX Web Application...")
                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebApp)
                Application.DoEvents()

                ' The single-page web application installs from WebAppSetupFilePath2 into the same
                ' pool, and its version is saved under "casawebapp".
                myParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\WebAppInstall.log"" " & "TARGETAPPPOOL=" & TargetAppPoolName
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebApp, "/i """ & WebAppSetupFilePath2 & """" & myParams) = True Then
                    Trace.WriteLine("Successfully Installed LanraLor Single Page Web")
                    SaveLatestVersionInstalled("casawebapp")
                Else
                    ' A failure here is only logged.
                    Trace.WriteLine("Failed to Install LanraLor Single Page Web")
                End If

                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                Me.SubTitle = TranslationSvc.GetString("INS_InstallLanraLorXWebApp", "Installing LanraLorX Web Application")
                InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallLanraLorXWebAppStep", "Installing LanraLorX Web Application...")
                ProgressBarStart(ProcessStepEnum.InstallLanraLorWebApp)
                Application.DoEvents()

                ' LanraLorX installs last of the web packages, into the same pool, with its own
                ' log.
                myParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\LanraLorXInstall.log"" " & "TARGETAPPPOOL=" & TargetAppPoolName
                If RunMSIExec(ProcessStepEnum.InstallLanraLorWebApp, "/i """ & LanraLorXAppSetupFilePath & """" & myParams) Then
                    Trace.WriteLine("Successfully Installed LanraLorX Web App")
                    ' The version is saved under the key "LanraLorX", matching the msi base name.
                    SaveLatestVersionInstalled("LanraLorX")
                Else
                    Trace.WriteLine("Failed to Install LanraLorX Web App")
                End If

                'Consider installing an upgrade to SplashTop
                If IsSplashtopUpdateRequired() Then
                    ' IsSplashtopUpdateRequired is checked at run time. This step reuses the
                    ' InstallDevTool progress step and shows the translated texts for these keys.
                    Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_InstallTeamViewerTool", "Installing Splashtop Remote Access Software")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallTeamViewerToolStep", "Installing Splashtop...")
                    ProgressBarStart(ProcessStepEnum.InstallDevTool)
                    Application.DoEvents()

                    ' InstallSplashtop's result is not checked.
                    InstallSplashtop()
                End If


                'Install the CasaDev.msi
                If IsDevToolInstallationRequired Then

                    ' Developer tools are installed only when required, using the same pool
                    ' property as the web packages.
                    Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                    Me.SubTitle = TranslationSvc.GetString("INS_InstallDevTool", "Installing Developer Tools")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallDevToolStep", "Installing Developer Tools...")
                    ProgressBarStart(ProcessStepEnum.InstallDevTool)
                    Application.DoEvents()

                    myParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\CasaDevInstall.log"" " & "TARGETAPPPOOL=" & TargetAppPoolName
                    ' On success the installed version is recorded as DevToolVersion; a failure is
                    ' only logged.
                    If RunMSIExec(ProcessStepEnum.InstallDevTool, "/i """ & DevToolSetupFilePath & """" & myParams) = True Then
                        DevToolInstalledVersion = DevToolVersion
                        Trace.WriteLine("Successfully Installed Developer Tools")
                    Else
                        Trace.WriteLine("Failed to Install Developer Tools")
                    End If
                End If

                'Configure the Log4Net Configuration File
                SetupLog4NetConfig()

                'Open LanraLor Firewall Ports
                If Support.HelperFunctions.OpenFirewallPort2("LanraLor HTTP Port", 80, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' OpenFirewallPort2 takes a rule name, a port, True for TCP or False for UDP
                    ' (as the log texts show), and the inbound direction. Each failure is only
                    ' logged.
                    Trace.WriteLine("Successfully added TCP Port 80 to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 80 to list of excluded firewall ports")
                End If

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor REST Services", 8735, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Port 8735 is opened for the REST services whether or not the service install
                    ' succeeded.
                    Trace.WriteLine("Successfully added TCP Port 8735 (used by LanraLor REST Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8735 (used by LanraLor REST Services) to list of excluded firewall ports")
                End If

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Upgrade REST Services", 8736, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Port 8736 serves the upgrade service's REST endpoints.
                    Trace.WriteLine("Successfully added TCP Port 8736 (used by LanraLor Upgrade REST Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8736 (used by LanraLor Upgrade REST Services) to list of excluded firewall ports")
                End If

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Monitoring Services", 8732, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Port 8732 is opened for the monitoring services.
                    Trace.WriteLine("Successfully added TCP Port 8732 (used by LanraLor Web Monitoring Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8732 (used by LanraLor Web Monitoring Services) to list of excluded firewall ports")
                End If


                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Web Services", 8731, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Port 8731 is opened for the web services.
                    Trace.WriteLine("Successfully added TCP Port 8731 (used by LanraLor Web Services) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 8731 (used by LanraLor Web Services) to list of excluded firewall ports")
                End If

                If InstallIndexerSvc Then
                    ' The indexer port 20321 is opened only when the indexer was requested, while
                    ' the KNX port 20323 below is opened whether or not InstallKNXSvc is set.
                    If Support.HelperFunctions.OpenFirewallPort2("LanraLor Indexer Service", 20321, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                        Trace.WriteLine("Successfully added TCP Port 20321 (used by LanraLor Indexer Service) to list of excluded firewall ports")
                    Else
                        Trace.WriteLine("Failed to add TCP Port 20321 (used by LanraLor Indexer Service) to list of excluded firewall ports")
                    End If
                End If

                If Support.HelperFunctions.OpenFirewallPort2("LanraLor ZeroConfig Helper Service", 20322, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Port 20322 is opened for the ZeroConfig helper over TCP.
                    Trace.WriteLine("Successfully added TCP Port 20322 (used by LanraLor ZeroConfig Helper Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 20322 (used by LanraLor ZeroConfig Helper Service) to list of excluded firewall ports")
                End If

                If Support.HelperFunctions.OpenFirewallPort2("KNX Driver for LanraLor", 20323, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' Port 20323 is opened even in runs that skip the KNX package.
                    Trace.WriteLine("Successfully added TCP Port 20323 (used by KNX Driver for LanraLor) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 20323 (used by KNX Driver for LanraLor) to list of excluded firewall ports")
                End If

                'Open UDP port 6784
                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Multicast Notification Service", 6784, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' False selects UDP for the multicast notification port 6784.
                    Trace.WriteLine("Successfully added UDP Port 6784 (used by LanraLor Multicast Notification Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDB Port 6784 (used by LanraLor Multicast Notification Service) to list of excluded firewall ports")
                End If

                'Open UDP port 19681
                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Multicast Discovery Service", 19681, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' UDP port 19681 is opened for multicast discovery.
                    Trace.WriteLine("Successfully added UDP Port 19681 (used by LanraLor Multicast Discovery Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDB Port 19681 (used by LanraLor Multicast Discovery Service) to list of excluded firewall ports")
                End If

                'Open TCP Port 20789 inbound for the LanraLor Pub/Nub Relay Svc
                If Support.HelperFunctions.OpenFirewallPort2("LanraLor Alexa/PubNub Relay Service", 20789, True, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' TCP port 20789 is opened inbound for the relay service.
                    Trace.WriteLine("Successfully added TCP Port 20789 (used by LanraLor Alexa/PubNub Relay Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add TCP Port 20789 (used by LanraLor Alexa/PubNub Relay Service) to list of excluded firewall ports")
                End If

                'Open UDP Port 6000 inbound for the Hdl Gateway
                If Support.HelperFunctions.OpenFirewallPort2("LanraLor HDL Service", 6000, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' UDP port 6000 is opened inbound for the HDL gateway.
                    Trace.WriteLine("Successfully added UDP Port 6000 (used by LanraLor HDL Service) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDP Port 6000 (used by LanraLor HDL Service) to list of excluded firewall ports")
                End If

                'Open UDP port 9131
                If Support.HelperFunctions.OpenFirewallPort2("LanraLor iTach Port", 9131, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' The two device ports 9131 and 9132 are opened as UDP.
                    Trace.WriteLine("Successfully added UDP Port 9131 (used by Global Cache iTach) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDP Port 9131 (used by Global Cache iTach) to list of excluded firewall ports")
                End If

                'Open UDP port 9132
                If Support.HelperFunctions.OpenFirewallPort2("LanraLor iTach Notification Port", 9132, False, Support.HelperFunctions.OpenPortDirectionEnum.Allow_IN) Then
                    ' The notification port 9132 is also UDP.
                    Trace.WriteLine("Successfully added UDP Port 9132 (used by Global Cache iTach for Notification) to list of excluded firewall ports")
                Else
                    Trace.WriteLine("Failed to add UDP Port 9132 (used by Global Cache iTach for Notification) to list of excluded firewall ports")
                End If

                'Add the LanraLor applications to the firewall
                Support.HelperFunctions.AddLanraLorAppsToFirewall(InstallPath)


                'Copy our modified web.config file into the LanraLor IIS path
                LanraLorWebAppSettingsFile = Nothing

                ' The earlier path is reset and the IIS location looked up again, because the
                ' reinstalled packages decide where web.config now lives. If no IIS path is found,
                ' no settings are restored and no OEM images are copied.
                If (Support.HelperFunctions.GetLanraLorIISPath() IsNot Nothing) Then
                    LanraLorWebAppSettingsFile = Support.HelperFunctions.GetLanraLorIISPath() & "\web.config"

                    ' On pre-Vista systems or Server 2003, xpweb.config replaces the msi's
                    ' web.config; on Server 2008, whs28kweb.config does; on other systems the
                    ' installed file is kept. The replacement happens before the settings restore,
                    ' so the restored values go into the file actually used.
                    If Support.HelperFunctions.IsWindowsVistaOrGreater() = False Or Support.HelperFunctions.IsWinServer2003() Then

                        Dim xpwebconfig As String = Support.HelperFunctions.GetLanraLorIISPath() & "\xpweb.config"

                        If File.Exists(xpwebconfig) Then
                            Try
                                ' Copy failures are caught and logged, so an unreadable or locked
                                ' file does not stop the run.
                                File.Copy(xpwebconfig, LanraLorWebAppSettingsFile, True)
                                Trace.WriteLine("Sucessfully copied xpweb.config to web.config")
                            Catch ex As Exception
                                Trace.WriteLine("Failed to copy xpweb.config to web.config: " & ex.ToString)
                            End Try
                        End If

                    ElseIf Support.HelperFunctions.IsWinServer2008() Then

                        Dim whs28kwebconfig As String = Support.HelperFunctions.GetLanraLorIISPath() & "\whs28kweb.config"

                        If File.Exists(whs28kwebconfig) Then
                            Try
                                ' The Server 2008 copy follows the same overwrite-and-log rule.
                                File.Copy(whs28kwebconfig, LanraLorWebAppSettingsFile, True)
                                Trace.WriteLine("Sucessfully copied whs28kweb.config to web.config")
                            Catch ex As Exception
                                Trace.WriteLine("Failed to copy whs28kweb.config to web.config: " & ex.ToString)
                            End Try
                        End If
                    End If


                    'Restore any prev. Web App App Settings
                    If LanraLorWebAppSettings IsNot Nothing Then
                        ' With OEM settings present, they are merged with the IIS snapshot from
                        ' before the uninstall; otherwise the IIS snapshot alone is written. When
                        ' neither exists, Nothing is passed to the helper.
                        Support.HelperFunctions.UpdateAppSettingsSection(LanraLorWebAppSettingsFile, Support.HelperFunctions.MergeAppSettings(LanraLorWebAppSettings, LanraLorIISAppSettings))
                    Else
                        Support.HelperFunctions.UpdateAppSettingsSection(LanraLorWebAppSettingsFile, LanraLorIISAppSettings)
                    End If

                    'Copy OEM Overlay Image in to Web Application if this is an OEM install
                    If oemVendor IsNot Nothing Then
                        ' File.Exists returns False for Nothing, so images not found in local mode
                        ' are skipped. File.Copy is not wrapped in its own Try here, so a copy
                        ' exception goes to the outer Catch and marks the run failed.
                        If File.Exists(OemImage) Then
                            ' Images land in "<IIS path>\Images" with vendor-prefixed names, for
                            ' example "Acme_Watermark.png".
                            Dim TargetFile = Support.HelperFunctions.GetLanraLorIISPath() & "\Images\" & oemVendor & "_Watermark.png"
                            File.Copy(OemImage, TargetFile, True)
                            Trace.WriteLine("Successfully copied OEM image file")
                        End If

                        If File.Exists(OemLogoImage) Then
                            ' The logo keeps its vendor-prefixed name so the web application can
                            ' find it.
                            Dim TargetFile = Support.HelperFunctions.GetLanraLorIISPath() & "\Images\" & oemVendor & "_Logo.png"
                            File.Copy(OemLogoImage, TargetFile, True)
                            Trace.WriteLine("Successfully copied OEM logo file")
                        End If

                        If File.Exists(OemBackground) Then
                            ' The background image is copied with an overwrite, like the other
                            ' two.
                            Dim TargetFile = Support.HelperFunctions.GetLanraLorIISPath() & "\Images\" & oemVendor & "_Background.jpg"
                            File.Copy(OemBackground, TargetFile, True)
                            Trace.WriteLine("Successfully copied OEM background image file")
                        End If
                    End If

                End If
            End If

            'Finally may need to update LanraLor USB Keypad Hub Driver
            'Install this driver if necessary
            If Not UninstallOnly Then

                ' The driver steps run after the web configuration and are skipped on
                ' uninstall-only runs.
                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")

                'Install the LanraLor USB Keypad Driver if Necessary
                'Version 1.3 is considered the first officially stable version of the driver
                If KeypadDriverVersion > InstalledKeypadDriver Then
                    ' The keypad driver is installed only when the bundled KeypadDriverVersion is
                    ' greater than the recorded one. For example, 1.3 against a recorded 1.2
                    ' installs it, while 1.3 against 1.3 skips it.
                    Me.SubTitle = TranslationSvc.GetString("INS_InstallKeypad", "Installing LanraLor USB Keypad Hub Driver")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallKeypadStep", "Installing LanraLor USS Keypad Hub Driver...")
                    ProgressBarStart(ProcessStepEnum.InstallLanraLorDrivers)
                    Application.DoEvents()

                    ' RunDriverInstall is given the relative folder "Keypads\INF".
                    If RunDriverInstall("Keypads\INF") = True Then
                        ' The recorded version is updated only on success, so a failed run tries
                        ' again next time.
                        InstalledKeypadDriver = KeypadDriverVersion
                        Trace.WriteLine("Successfully installed LanraLor USB Keypad Hub Driver")
                    Else
                        ' A driver failure sets InstallErrors without returning, so the later
                        ' steps still run.
                        InstallErrors = True
                        Trace.WriteLine("Failed to install LanraLor USB Keypad Hub  Driver")
                    End If
                End If

                If TriggerDriverVersion > InstalledTriggerDriver Then
                    ' The trigger card driver uses the same translation keys as the keypad step,
                    ' so a translated text for those keys would be shown here too.
                    Me.SubTitle = TranslationSvc.GetString("INS_InstallKeypad", "Installing LanraLor Trigger Card Driver")
                    InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallKeypadStep", "Installing LanraLor Trigger Card Driver...")
                    ProgressBarStart(ProcessStepEnum.InstallLanraLorDrivers)
                    Application.DoEvents()

                    ' The trigger card driver installs from "Triggers\INF" under the same version
                    ' rule as the keypad driver.
                    If RunDriverInstall("Triggers\INF") = True Then
                        InstalledTriggerDriver = TriggerDriverVersion
                        Trace.WriteLine("Successfully installed LanraLor Trigger Card Driver")
                    Else
                        ' A trigger card driver failure is an error, but the run continues.
                        InstallErrors = True
                        Trace.WriteLine("Failed to install LanraLor Trigger Card Driver")
                    End If
                End If
            End If

            'Install Bonjour if necessary
            If Not UninstallOnly AndAlso BonjourVersion Is Nothing AndAlso BonjourSetupFilePath IsNot Nothing Then

                ' Bonjour is installed only when it was not detected and a package path was set
                ' during the download stage.
                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                Me.SubTitle = TranslationSvc.GetString("INS_InstallBonjour", "Installing Apple Bonjour")
                InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallBonjourStep", "Installing Apple Bonjour...")
                ProgressBarStart(ProcessStepEnum.InstallBonjour)
                Application.DoEvents()

                ' Bonjour installs quietly with a full log in Bonjour.log.
                Dim myParams = msiParams & " /L* """ & My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData & "\Log\Bonjour.log"""
                If RunMSIExec(ProcessStepEnum.InstallBonjour, "/i """ & BonjourSetupFilePath & """" & myParams) Then
                    ' A failure is only logged.
                    Trace.WriteLine("Successfully Installed Bonjour")
                Else
                    Trace.WriteLine("Failed to Install Bonjour")
                End If
            End If

            'Install SquuezeBox Server if it doesn't exist
            If Not UninstallOnly AndAlso IsSqueezeBoxInstallationRequired Then

                ' The music library server is installed only when IsSqueezeBoxInstallationRequired
                ' is set, even though its file was gathered in every run.
                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                Me.SubTitle = TranslationSvc.GetString("INS_InstallSqueezeBox", "Installing SqueezeBox Server")
                InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallSqueezeBoxStep", "Installing SqueezeBox Server...")
                ProgressBarStart(ProcessStepEnum.InstallSqueezeBox)
                Application.DoEvents()

                ' These are switches for the RunInnoSetup installer. The log path is formatted in
                ' without quotes, for example "/LOG=<AllUsersApplicationData>\Log\SqueezeBox.log".
                Dim myParams = String.Format(" /SP- /VERYSILENT /SUPPRESSMSGBOXES /LOG={0}\Log\SqueezeBox.log /NOCANCEL /CLOSEAPPLICATIONS", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData)
                ' The installer is given its file name and its folder separately, the folder being
                ' taken from the chosen setup path.
                If RunInnoSetup(ProcessStepEnum.InstallSqueezeBox, SQServerSetupFileName, Path.GetDirectoryName(SQServerSetupFilePath), myParams) = True Then
                    Trace.WriteLine("Successfully Installed SqueezeBox Server")
                Else
                    ' ConfigureSqueezeBox, the service registration under SqueezeBoxServiceName
                    ' and the update of SqueezeBoxInstalledVersion all run after this, whether or
                    ' not RunInnoSetup succeeded.
                    Trace.WriteLine("Failed to Install SqueezeBox Server")
                End If

                'Configure squeezebox
                ConfigureSqueezeBox()

                'Register LanraLor Squeezebox service with service control manager
                RegisterService(Support.HelperFunctions.GetProgramFilesDirectory(True) & "\Squeezebox\server\SqueezeSvr.exe", SqueezeBoxServiceName, "SqueezeBox")

                'Save installed version for upgrades
                SqueezeBoxInstalledVersion = SqueezeBoxVersion

            End If

            'Create Start Menu Subfolder with Casa Stuff
            If Not UninstallOnly Then
                ' Install runs create the uninstall entry and shortcuts; uninstall-only runs
                ' delete the old shortcuts instead.
                CreateUninstallApp()
            Else
                ' Uninstall-only runs reach this point after the uninstall block, which only
                ' deletes shortcuts when the main service had been installed.
                DeletePreviousShortcuts()
            End If

            'Install Windows 10 Update ?
            If InstallWin10Patch Then

                ' The Windows 10 patch step checks only InstallWin10Patch, not UninstallOnly.
                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                Me.SubTitle = TranslationSvc.GetString("INS_InstallWin10Update", "Installing Windows 10 Update")
                Me.InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallWin10UpdateStep", "Downloading Windows Update ... Don't turn your computer off")
                ProgressBarStart(ProcessStepEnum.InstallWin10Patch)
                Application.DoEvents()

                ' DownloadWin10Patch returns the file name, which is passed straight to
                ' RunWin10Patch without a check.
                Dim filename As String = DownloadWin10Patch()
                ' This reuses the translation key from the download step, so a translated text for
                ' that key appears in both places.
                Me.InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallWin10UpdateStep", "Windows Update can take 30 minutes ... Don't turn your computer off")
                Application.DoEvents()
                RunWin10Patch(filename)
            End If

            'If the Latest DotNet Version is required, then install it at the end of install
            'requires restart
            If InstallLatestDotNetVersionRequired() Then

                ' InstallLatestDotNetVersionRequired is called here at the end of the run and is
                ' not gated by UninstallOnly.
                Me.Title = TranslationSvc.GetString("INS_InstallComponentsTitle", "Installing Components")
                Me.SubTitle = TranslationSvc.GetString("INS_InstallLatestDotNet", "Installing Latest .Net Framework")

                Me.InstallStepLbl.Text = TranslationSvc.GetString("INS_InstallLatestDotNetStep", "Installing Latest .Net Framework ... Please wait")
                ProgressBarStart(ProcessStepEnum.InstallLatestDotNet)
                Application.DoEvents()
                ' InstallLatestDotNet's result is not checked, and SaveInstallSettings still runs
                ' after it.
                InstallLatestDotNet()
            End If

        Catch ex As Exception
            ' Only the exception message is logged, not the stack trace.
            Trace.WriteLine("The Following Exception Occurred During Installation: " & ex.Message)
            ' The one-second pause and the DoEvents calls give the UI time to repaint before the
            ' failure page is shown.
            Thread.Sleep(1000)
            Application.DoEvents()
            InstallErrors = True
            ' The completion label is set before switching pages, so the completion page opens
            ' showing the failure text.
            CompleteStatusLbl.Text = TranslationSvc.GetString("INS_InstallFailed", "Installation Failed")
            ' After jumping to the completion page, the code leaves the Catch and still runs
            ' SaveInstallSettings and the progress-bar fill.
            SetPage(CurrentPage.CompleteInstall)
            Application.DoEvents()
        End Try

        'Save most of the Install Settings to the registry
        SaveInstallSettings()

        'Make sure we set the status bar to 100% before we finish up installing
        Me.InstallProgressPB.Value = Me.InstallProgressPB.Maximum

    End Sub

#End Region

End Class
