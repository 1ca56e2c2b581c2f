''' <summary>
''' The steps of InstallApplications in the order they run; the progress bar moves over
''' TOTAL_NUMSTEPS of them.
''' </summary>
Public Enum ProcessStepEnum
    DownloadOemCustomizationFiles
    DownloadComponents
    UninstallLanraLorWebSetupApp
    UninstallLanraLorWebApp
    UninstallDevTool
    UninstallLanraLorUpgradeService
    UninstallLanraLorIndexerService
    UninstallLanraLorKNXService
    UninstallLanraLorWinService
    InstallCasaUpgradeService
    InstallLanraLorKNXService
    InstallLanraLorIndexerService
    InstallLanraLorWinService
    RegisterWCFwithIIS
    InstallLanraLorWebSetupApp
    InstallLanraLorWebApp
    InstallDevTool
    InstallLanraLorDrivers
    InstallBonjour
    InstallWin10Patch
    InstallLatestDotNet
    UninstallSqueezeBox
End Enum

