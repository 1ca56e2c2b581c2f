' Pins down three HelperFunctions rules using temporary files. UpdateAppSettings adds a key to an
' in-memory sorted list, and UpdateAppSettingsSection then writes that list into a config file's
' appSettings. MergeAppSettings lets its first argument win on keys that both lists share.
' DidVerifyFileUsingMD5Hash compares a file's digest with hash text.
Imports Install.Support

''' <summary>
''' The rules the install rests on: saved app settings going back into a config file, OEM settings
''' winning a merge, and the MD5 check of downloaded files.
''' </summary>
Public Class HelperFunctionsTests

    <Fact>
    Public Sub SavedSettingsUpdateAddAndKeepTheFilesOthers()
        Dim config As String = Path.GetTempFileName()
        Try
            File.WriteAllText(config, "<configuration><appSettings><add key=""LicenseKey"" value=""new-default"" /><add key=""Port"" value=""8735"" /></appSettings></configuration>")
            Dim saved As New SortedList(Of String, String) From {{"LicenseKey", "ABC-123"}}
            ' Activated is absent from the file, so the write must overwrite LicenseKey and also
            ' insert a new entry.
            HelperFunctions.UpdateAppSettings(saved, "Activated", "True")

            Assert.True(HelperFunctions.UpdateAppSettingsSection(config, saved))

            Dim result As SortedList(Of String, String) = HelperFunctions.LoadAppSettings(config)
            ' The keys come back in sorted order because the result is a SortedList. Port, which
            ' the saved list never mentions, survives the write.
            Assert.Equal({"Activated", "LicenseKey", "Port"}, result.Keys)
            Assert.Equal("ABC-123", result("LicenseKey"))
            Assert.Equal("8735", result("Port"))
            ' A missing config file gives Nothing, not an empty list.
            Assert.Null(HelperFunctions.LoadAppSettings(config & ".missing"))
        Finally
            File.Delete(config)
        End Try
    End Sub

    <Fact>
    Public Sub OemSettingsWinTheMerge()
        Dim oem As New SortedList(Of String, String) From {{"Title", "Acme Home"}}
        Dim iis As New SortedList(Of String, String) From {{"Title", "LanraLor"}, {"Port", "80"}}

        Dim merged As SortedList(Of String, String) = HelperFunctions.MergeAppSettings(oem, iis)

        Assert.Equal("Acme Home", merged("Title"))
        Assert.Equal("80", merged("Port"))
        ' The merge returns a new list: the second argument still holds its own Title afterwards.
        Assert.Equal("LanraLor", iis("Title"))
        ' A Nothing second argument is accepted, and the result then carries the first argument's
        ' settings.
        Assert.Equal("Acme Home", HelperFunctions.MergeAppSettings(oem, Nothing)("Title"))
    End Sub

    <Fact>
    Public Sub Md5CheckMatchesHashTextAndRejectsMissingFileOrHash()
        Dim setupFile As String = Path.GetTempFileName()
        Try
            File.WriteAllText(setupFile, "stand-in package winservice.msi")
            ' Hash text in uppercase, followed by two spaces, a file name and a line feed, still
            ' matches the file.
            Assert.True(HelperFunctions.DidVerifyFileUsingMD5Hash(setupFile, "C887CF07D9A6A8BB75E5DE7110FD0EF9  winservice.msi" & vbLf))
            Assert.False(HelperFunctions.DidVerifyFileUsingMD5Hash(setupFile, "00000000000000000000000000000000"))
            ' A Nothing hash and a missing file both give False rather than an exception.
            Assert.False(HelperFunctions.DidVerifyFileUsingMD5Hash(setupFile, Nothing))
            Assert.False(HelperFunctions.DidVerifyFileUsingMD5Hash(setupFile & ".missing", "c887cf07d9a6a8bb75e5de7110fd0ef9"))
        Finally
            File.Delete(setupFile)
        End Try
    End Sub

End Class
