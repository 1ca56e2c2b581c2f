' Checks Windows credentials with LogonUser and keeps the resulting token handle in the instance
' until UndoImpersonation closes it. ImpersonateValidUser first releases any token from an earlier
' call, so one instance holds at most one handle at a time.
Imports System.Runtime.InteropServices

Namespace Support

    ''' <summary>
    ''' Logs a Windows account on through LogonUser and holds the token until UndoImpersonation.
    ''' The token is not applied to the thread; a successful logon is what proves the account.
    ''' </summary>
    Public Class Impersonate

        ''' <summary>
        ''' Interactive logon with the default provider, so the account must be allowed to log on
        ''' locally for the check to pass.
        ''' </summary>
        Private Const LOGON32_LOGON_INTERACTIVE As Integer = 2
        Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0

        Private token As IntPtr = IntPtr.Zero

        <DllImport("advapi32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Private Shared Function LogonUser(ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String,
                                          ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean
        End Function

        <DllImport("kernel32.dll", SetLastError:=True)>
        Private Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
        End Function

        ''' <summary>
        ''' A failed logon is traced with its Win32 error and returned as False, not thrown.
        ''' </summary>
        Public Function ImpersonateValidUser(ByVal userName As String, ByVal domain As String, ByVal password As String) As Boolean
            UndoImpersonation()
            Try
                If LogonUser(userName, domain, password, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, token) Then
                    Return True
                End If
                Trace.WriteLine("LogonUser failed for " & domain & "\" & userName & ", error " & Marshal.GetLastWin32Error())
            Catch ex As Exception
                Trace.WriteLine("Exception logging on " & domain & "\" & userName & ": " & ex.ToString())
            End Try
            ' Reset so that after a failed call UndoImpersonation has no handle to close.
            token = IntPtr.Zero
            Return False
        End Function

        Public Sub UndoImpersonation()
            ' Zero means no handle is held, so calling this twice, or before any logon, does
            ' nothing.
            If token <> IntPtr.Zero Then
                CloseHandle(token)
                token = IntPtr.Zero
            End If
        End Sub

    End Class

End Namespace
