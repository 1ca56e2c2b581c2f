Imports System.IO

Namespace Languages

    ''' <summary>
    ''' The wizard's texts in the languages that ship beside the program: one plain file per
    ''' language, Languages\&lt;code&gt;.txt, with "key=value" lines; LanguageName names the language.
    ''' </summary>
    Public Class TranslationSvc

        Private Shared ReadOnly _tables As New SortedList(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
        Private Shared _current As Dictionary(Of String, String)

        Public Sub New()
            _tables.Clear()
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages")
            If Directory.Exists(folder) Then
                For Each tableFile As String In Directory.GetFiles(folder, "*.txt")
                    Dim table As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each line As String In File.ReadAllLines(tableFile, System.Text.Encoding.UTF8)
                        Dim pos As Integer = line.IndexOf("="c)
                        If pos > 0 AndAlso Not line.StartsWith("#") Then table(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
                    Next
                    _tables(Path.GetFileNameWithoutExtension(tableFile)) = table
                Next
            End If
            Dim code As String = Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName
            SetLanguage(If(_tables.ContainsKey(code), code, "en"))
        End Sub

        ''' <summary>
        ''' The language codes of the tables found, in order.
        ''' </summary>
        Public ReadOnly Property LanguageCodes As IList(Of String)
            Get
                Return _tables.Keys
            End Get
        End Property

        Public Shared Property CurrentLanguage As String

        Public Function GetLanguageName(ByVal code As String) As String
            Dim name As String = Nothing
            If _tables.ContainsKey(code) AndAlso _tables(code).TryGetValue("LanguageName", name) Then Return name
            Return code
        End Function

        Public Sub SetLanguage(ByVal code As String)
            CurrentLanguage = code
            _current = Nothing
            If _tables.ContainsKey(code) Then _current = _tables(code)
        End Sub

        ''' <summary>
        ''' The current language's text for key, or defaultText when its table lacks the key.
        ''' </summary>
        Public Shared Function GetString(ByVal key As String, ByVal defaultText As String) As String
            Dim text As String = Nothing
            If _current IsNot Nothing AndAlso _current.TryGetValue(key, text) Then Return text.Replace("\n", vbCrLf)
            Return defaultText
        End Function

    End Class

End Namespace
