' Runs CloudStorage's two download paths against the S3 endpoint the tests use. DownloadString
' returns an object's text. DownloadFile writes the object to disk and raises DownloadProgress as
' it goes. On a missing key, both calls raise DownloadError instead of throwing, and they return
' Nothing or False.
Imports LanraLor.CloudStorage

''' <summary>
''' CloudStorage against the S3 stand-in.
''' </summary>
Public Class CloudStorageTests

    Private Const Bucket As String = "lanralor-public"

    <Fact>
    Public Sub DownloadStringReturnsTheObjectsText()
        Dim storage As New CloudStorage
        Dim md5 As String = storage.DownloadString(Bucket, "applications/release5/winservice.md5")
        ' Only the shape is checked: 32 lowercase hex digits, the text form of an MD5 digest.
        Assert.Matches("^[0-9a-f]{32}$", md5)
    End Sub

    <Fact>
    Public Sub DownloadFileWritesTheObjectAndReportsRunningTotals()
        Dim storage As New CloudStorage
        Dim progress As New List(Of Long)
        AddHandler storage.DownloadProgress, Sub(text, bytesRead, totalBytes)
                                                 Assert.Equal("winservice.msi", text)
                                                 progress.Add(bytesRead)
                                                 Assert.Equal(31L, totalBytes)
                                             End Sub
        Dim target As String = Path.GetTempFileName()
        Try
            Assert.True(storage.DownloadFile(Bucket, "applications/release5/winservice.msi", target, "winservice.msi"))
            Assert.Equal("stand-in package winservice.msi", File.ReadAllText(target))
            ' For this 31-byte object the handler fires twice, each time with the full 31. So
            ' bytesRead is a running total, not a per-chunk count, and a listener must accept a
            ' repeated final value.
            Assert.Equal({31L, 31L}, progress)
        Finally
            File.Delete(target)
        End Try
    End Sub

    <Fact>
    Public Sub MissingObjectRaisesDownloadError()
        Dim storage As New CloudStorage
        Dim errors As New List(Of String)
        AddHandler storage.DownloadError, Sub(info) errors.Add(info)

        Assert.Null(storage.DownloadString(Bucket, "applications/release5/nothing.md5"))
        Assert.False(storage.DownloadFile(Bucket, "applications/release5/nothing.msi", Path.Combine(Path.GetTempPath(), "nothing.msi"), "nothing.msi"))
        ' Each failed call raises the event once: one for the string download and one for the file
        ' download.
        Assert.Equal(2, errors.Count)
    End Sub

End Class
