Imports System.IO
Imports Amazon
Imports Amazon.S3
Imports Amazon.S3.Model

Namespace Global.LanraLor.CloudStorage

Public Class CloudStorage

    Dim _accessKeyID As String = "YOUR_ACCESS_KEY_ID"
    Dim _secretAccessKeyID As String = "YOUR_SECRET_ACCESS_KEY"
    Dim _client As AmazonS3Client = Nothing
    ''' <summary>
    ''' Each read in DownloadFile asks for up to this many bytes, which is 32768.
    ''' </summary>
    Const DownloadBlockSize As Integer = &H8000

    ''' <summary>
    ''' BytesRead is the running total written so far, not the size of the last chunk, so handlers
    ''' can compare it directly with TotalBytes.
    ''' </summary>
    Public Event DownloadProgress(ByVal ProgressText As String, ByVal BytesRead As Long, ByVal TotalBytes As Long)
    ''' <summary>
    ''' Receives the full exception text, including the stack trace, from either download method.
    ''' </summary>
    Public Event DownloadError(ByVal ErrorInfo As String)

    Sub New()
        ' One client is built per instance from the two credential fields, and both download
        ' methods share it.
        ' The S3ServiceURL setting of the app's .config, when present, points the client at another endpoint.
        Dim serviceURL As String = System.Configuration.ConfigurationManager.AppSettings("S3ServiceURL")
        If serviceURL IsNot Nothing Then
            _client = CType(AWSClientFactory.CreateAmazonS3Client(_accessKeyID, _secretAccessKeyID, New AmazonS3Config With {.ServiceURL = serviceURL, .ForcePathStyle = True, .SignatureVersion = "4"}), AmazonS3Client)
            Return
        End If
        _client = CType(AWSClientFactory.CreateAmazonS3Client(_accessKeyID, _secretAccessKeyID), AmazonS3Client)
    End Sub

    Public Function DownloadString(ByVal SourceBucket As String, ByVal SourceKey As String) As String
        Try
            Dim TotalBytes As Long = 0

            ' A metadata request runs first to learn the object's size; a size of zero skips the
            ' download and the method returns Nothing without raising an error.
            Dim MetadataResponse As GetObjectMetadataResponse = _client.GetObjectMetadata(New GetObjectMetadataRequest With {.BucketName = SourceBucket, .Key = SourceKey})
            TotalBytes = MetadataResponse.ContentLength

            If TotalBytes > 0 Then
                Using ObjectResponse As GetObjectResponse = _client.GetObject(New GetObjectRequest With {.BucketName = SourceBucket, .Key = SourceKey})
                    Using ObjectResponseStream As Stream = ObjectResponse.ResponseStream
                        ' The buffer's upper bound is TotalBytes - 1, so its length matches the
                        ' object exactly; for 10 bytes, the indexes are 0 to 9.
                        Dim Buffer() As Byte = New Byte(CInt(TotalBytes - 1)) {}
                        Dim BytesRead As Integer = 0
                        Dim ChunkRead As Integer
                        Do
                            ' Read may return fewer bytes than requested, so each pass continues
                            ' at offset BytesRead. The loop stops at end of stream (0) or when the
                            ' buffer is full.
                            ChunkRead = ObjectResponseStream.Read(Buffer, BytesRead, CInt(TotalBytes) - BytesRead)
                            BytesRead += ChunkRead
                        Loop While ChunkRead > 0 AndAlso BytesRead < TotalBytes
                        ' If the stream ends early, nothing is returned and no error event is
                        ' raised.
                        If (BytesRead = TotalBytes) Then
                            ' ASCII decoding turns any byte above 127 into '?'.
                            Return System.Text.Encoding.ASCII.GetString(Buffer, 0, BytesRead)
                        End If
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' Exceptions never reach the caller; it sees Nothing while handlers get the details.
            RaiseEvent DownloadError(ex.ToString())
        End Try
        Return Nothing
    End Function

    Public Function DownloadFile(ByVal SourceBucket As String, ByVal SourceKey As String, ByVal DestPath As String, ByVal ProgressText As String) As Boolean
        ' The result stays False unless bytes were actually written.
        DownloadFile = False
        Try
            Dim TotalBytes As Long = 0
            Dim BytesDownloaded As Long = 0

            Dim MetadataResponse As GetObjectMetadataResponse = _client.GetObjectMetadata(New GetObjectMetadataRequest With {.BucketName = SourceBucket, .Key = SourceKey})
            TotalBytes = MetadataResponse.ContentLength

            If TotalBytes > 0 Then
                Using ObjectResponse As GetObjectResponse = _client.GetObject(New GetObjectRequest With {.BucketName = SourceBucket, .Key = SourceKey})
                    If (Not ObjectResponse.ResponseStream Is Nothing) Then
                        Using ObjectResponseStream As Stream = ObjectResponse.ResponseStream
                            ' FileMode.Create truncates any existing file. If an exception occurs
                            ' later, the partly written file remains at DestPath.
                            Using DestFileStream As New FileStream(DestPath, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                                Dim Buffer() As Byte = New Byte(DownloadBlockSize) {}

                                Dim BytesRead As Integer = 0
                                Do
                                    ' The final read returns 0 and still raises one progress event
                                    ' with the unchanged total. For 70000 bytes, reads of 32768,
                                    ' 32768, 4464 and 0 produce four events.
                                    BytesRead = ObjectResponseStream.Read(Buffer, 0, DownloadBlockSize)
                                    DestFileStream.Write(Buffer, 0, BytesRead)
                                    BytesDownloaded += BytesRead
                                    RaiseEvent DownloadProgress(ProgressText, BytesDownloaded, TotalBytes)
                                Loop While (BytesRead > 0)
                                DestFileStream.Flush()
                                ' Success means at least one byte was written; the count is not
                                ' compared with TotalBytes.
                                If (BytesDownloaded > 0) Then
                                    DownloadFile = True
                                End If
                            End Using
                        End Using
                    End If
                End Using
            End If
        Catch ex As Exception
            RaiseEvent DownloadError(ex.ToString())
        End Try
    End Function

End Class

End Namespace
