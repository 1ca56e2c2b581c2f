Namespace Support

    ''' <summary>
    ''' Checks the service account the user typed in the wizard.
    ''' </summary>
    Public Class LanraLorAccountManager

        ''' <summary>
        ''' True when the account can log on. The token is released straight away.
        ''' </summary>
        Public Function VerifyAccount(ByVal imp As Impersonate, ByVal domain As String, ByVal userName As String, ByVal password As String) As Boolean
            If String.IsNullOrEmpty(userName) Then Return False
            Try
                Dim ok As Boolean = imp.ImpersonateValidUser(userName, domain, password)
                imp.UndoImpersonation()
                Trace.WriteLine("Verify account " & domain & "\" & userName & ": " & ok)
                Return ok
            Catch ex As Exception
                Trace.WriteLine("Exception verifying account " & domain & "\" & userName & ": " & ex.ToString())
                Return False
            End Try
        End Function

    End Class

End Namespace
