''' <summary>
''' Choosing a language re-labels the wizard and GetString answers in it.
''' </summary>
Public Class LanguageTests
    Inherits WizardTestBase

    <Fact>
    Public Sub ChoosingGermanRelabelsTheWizard()
        Dim wiz As Wizard = StartWizard()
        Try
            ' Selecting an item alone relabels the form at once, with no button click.
            wiz.LanguageCB.SelectedItem = "Deutsch"

            Assert.Equal("Weiter", wiz.NextCMD.Text)
            Assert.Equal("Willkommen", wiz.TitleLbl.Text)
            ' Some texts are the same in both languages.
            Assert.Equal("LanraLor Install v5", wiz.SubtitleLbl.Text)
            Assert.Equal("Installation fehlgeschlagen", Languages.TranslationSvc.GetString("INS_InstallFailed", "Installation Failed"))
            ' For this key, GetString returns the same text as the default passed as its second
            ' argument.
            Assert.Equal("Uninstalling SqueezeBox", Languages.TranslationSvc.GetString("INS_UninstallSqueezeBox", "Uninstalling SqueezeBox"))

            wiz.LanguageCB.SelectedItem = "English"
            Assert.Equal("Next", wiz.NextCMD.Text)
        Finally
            ' English is restored even if an assert fails, so other tests see English labels.
            wiz.LanguageCB.SelectedItem = "English"
        End Try
    End Sub

End Class
