' Grants the log-on-as-a-service right to an account through the Windows LSA API.
' SetLogonAsServicePrivilege turns the account name into a SID with two LookupAccountName calls,
' the first only to learn the buffer sizes. It then opens the local policy, adds the right and
' closes the policy handle in a Finally. Each failure is traced and returned as False rather than
' thrown.
Imports System.Runtime.InteropServices

Namespace Support

    Partial Public Class HelperFunctions

        ''' <summary>
        ''' Access rights asked of LsaOpenPolicy, combined with Or when the policy is opened.
        ''' </summary>
        Private Const POLICY_CREATE_ACCOUNT As Integer = &H10
        Private Const POLICY_LOOKUP_NAMES As Integer = &H800

        ''' <summary>
        ''' Sequential layout keeps the native field order so an array of these can be marshalled to
        ''' LsaAddAccountRights; Length and MaximumLength count bytes, not characters.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure LSA_UNICODE_STRING
            Public Length As UShort
            Public MaximumLength As UShort
            <MarshalAs(UnmanagedType.LPWStr)> Public Buffer As String
        End Structure

        ''' <summary>
        ''' Passed to LsaOpenPolicy with every field left zero.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure LSA_OBJECT_ATTRIBUTES
            Public Length As Integer
            Public RootDirectory As IntPtr
            Public ObjectName As IntPtr
            Public Attributes As Integer
            Public SecurityDescriptor As IntPtr
            Public SecurityQualityOfService As IntPtr
        End Structure

        ''' <summary>
        ''' SetLastError lets Marshal.GetLastWin32Error read this call's failure code for the trace.
        ''' </summary>
        <DllImport("advapi32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Private Shared Function LookupAccountName(ByVal systemName As String, ByVal accountName As String, ByVal sid As Byte(), ByRef sidSize As Integer,
                                                  ByVal domainName As System.Text.StringBuilder, ByRef domainSize As Integer, ByRef use As Integer) As Boolean
        End Function

        ''' <summary>
        ''' The LSA calls return NTSTATUS values where 0 is success; LsaNtStatusToWinError turns a
        ''' nonzero one into a Win32 error number for the trace.
        ''' </summary>
        <DllImport("advapi32.dll")>
        Private Shared Function LsaOpenPolicy(ByVal systemName As IntPtr, ByRef attributes As LSA_OBJECT_ATTRIBUTES, ByVal access As Integer, ByRef policy As IntPtr) As UInteger
        End Function

        <DllImport("advapi32.dll")>
        Private Shared Function LsaAddAccountRights(ByVal policy As IntPtr, ByVal sid As Byte(), ByVal rights As LSA_UNICODE_STRING(), ByVal count As Integer) As UInteger
        End Function

        <DllImport("advapi32.dll")>
        Private Shared Function LsaClose(ByVal policy As IntPtr) As UInteger
        End Function

        <DllImport("advapi32.dll")>
        Private Shared Function LsaNtStatusToWinError(ByVal status As UInteger) As Integer
        End Function

        ''' <summary>
        ''' Grants account (DOMAIN\user) the right to log on as a service, so the LanraLor services can
        ''' run under it.
        ''' </summary>
        Public Shared Function SetLogonAsServicePrivilege(ByVal account As String) As Boolean
            Try
                Dim sidSize As Integer = 0, domainSize As Integer = 0, use As Integer
                ' Called with null buffers and zero sizes so it writes the needed SID and domain
                ' sizes into sidSize and domainSize; its return value is ignored.
                LookupAccountName(Nothing, account, Nothing, sidSize, Nothing, domainSize, use)
                ' Math.Max keeps both buffers at least one element long when the sizing call
                ' reported zero, so the second lookup still gets real buffers and reports its own
                ' failure.
                Dim sid(Math.Max(sidSize, 1) - 1) As Byte
                Dim domain As New System.Text.StringBuilder(Math.Max(domainSize, 1))
                If Not LookupAccountName(Nothing, account, sid, sidSize, domain, domainSize, use) Then
                    Trace.WriteLine("Unknown account " & account & ", error " & Marshal.GetLastWin32Error())
                    Return False
                End If

                Dim attributes As New LSA_OBJECT_ATTRIBUTES
                Dim policy As IntPtr
                ' IntPtr.Zero as the system name opens the policy of the local machine.
                Dim status As UInteger = LsaOpenPolicy(IntPtr.Zero, attributes, POLICY_CREATE_ACCOUNT Or POLICY_LOOKUP_NAMES, policy)
                If status <> 0 Then
                    Trace.WriteLine("LsaOpenPolicy failed, error " & LsaNtStatusToWinError(status))
                    Return False
                End If
                Try
                    Const right As String = "SeServiceLogonRight"
                    ' Length is in bytes without the terminator and MaximumLength includes it, so
                    ' the 19 characters of "SeServiceLogonRight" give 38 and 40.
                    Dim rights() As LSA_UNICODE_STRING = {New LSA_UNICODE_STRING With {.Buffer = right, .Length = CUShort(right.Length * 2), .MaximumLength = CUShort((right.Length + 1) * 2)}}
                    status = LsaAddAccountRights(policy, sid, rights, 1)
                    If status <> 0 Then Trace.WriteLine("LsaAddAccountRights failed, error " & LsaNtStatusToWinError(status))
                    ' Returning inside the Try still runs the Finally, so the policy handle is
                    ' closed whether the right was added or not.
                    Return status = 0
                Finally
                    LsaClose(policy)
                End Try
            Catch ex As Exception
                ' Any exception from marshalling or the lookups ends as False, so callers never
                ' see a throw.
                Trace.WriteLine("Exception granting Logon as Service to " & account & ": " & ex.ToString())
                Return False
            End Try
        End Function

    End Class

End Namespace
