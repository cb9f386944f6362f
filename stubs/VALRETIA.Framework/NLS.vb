' Stand-in for the maker's language-file reader VALRETIA.Framework.Text.NLS, which can't be had.
' Only the members that the parts call.
'
' File format: one UTF-8 text file per application and culture, <AppName>_lan_<culture>.txt,
' in LangFilePath. Each line is Key=Text; blank lines and lines starting with # or ; are
' skipped. In a text, {0}, {1}, ... are replaced by the arguments of GetNLString, and \n
' stands for a line break.

Namespace VALRETIA.Framework.Text

    Public Class NLS

        ''' <summary>Return codes of GetNLString and GetNLInt.</summary>
        Public Const RC_OK As Integer = 0
        Public Const RC_KEY_NOT_FOUND As Integer = 1
        Public Const RC_SUBSTITUTE_ERROR As Integer = 2
        Public Const RC_VALUE_ERROR As Integer = 3

        Private ReadOnly _Texts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private _Language As String = ""

        Public Property AppName As String = ""
        Public Property LangFilePath As String = ""
        Public Property LastError As String = ""

        Public Sub New()
        End Sub

        Public Sub New(appName As String, language As String, langFilePath As String)
            Me.AppName = appName
            Me.LangFilePath = langFilePath
            Me.Language = language
        End Sub

        ''' <summary>Setting the culture loads its file; LastError tells why it could not.</summary>
        Public Property Language As String
            Get
                Return _Language
            End Get
            Set(value As String)
                _Language = value
                Load()
            End Set
        End Property

        Private Sub Load()
            _Texts.Clear()
            LastError = ""
            Dim fileName As String = Path.Combine(LangFilePath, AppName & "_lan_" & _Language & ".txt")
            Try
                For Each line As String In File.ReadAllLines(fileName, System.Text.Encoding.UTF8)
                    Dim trimmed As String = line.Trim()
                    If trimmed = "" OrElse trimmed.StartsWith("#") OrElse trimmed.StartsWith(";") Then Continue For
                    Dim pos As Integer = trimmed.IndexOf("="c)
                    If pos <= 0 Then Continue For
                    _Texts(trimmed.Substring(0, pos).Trim()) = trimmed.Substring(pos + 1).Trim().Replace("\n", vbCrLf)
                Next
            Catch ex As Exception
                LastError = ex.Message
            End Try
        End Sub

        ''' <summary>
        ''' The text of a key with {0}, {1}, {2} filled by the arguments given. A missing key gives
        ''' RC 1 and the key itself; a placeholder without an argument gives RC 2 and the unfilled text.
        ''' </summary>
        Public Function GetNLString(key As String, Optional ByRef rc As Integer = 0, Optional arg0 As String = Nothing, Optional arg1 As String = Nothing, Optional arg2 As String = Nothing) As String
            Dim args As New List(Of String)
            For Each arg As String In {arg0, arg1, arg2}
                If arg Is Nothing Then Exit For
                args.Add(arg)
            Next
            Return GetNLString(key, rc, args.ToArray())
        End Function

        ''' <summary>The same, with the arguments in an array.</summary>
        Public Function GetNLString(key As String, ByRef rc As Integer, ParamArray args() As String) As String
            Dim text As String = Nothing
            If Not _Texts.TryGetValue(key, text) Then
                rc = RC_KEY_NOT_FOUND
                Return key
            End If
            rc = RC_OK
            If args.Length = 0 Then Return text
            Try
                Return String.Format(text, args)
            Catch ex As FormatException
                rc = RC_SUBSTITUTE_ERROR
                Return text
            End Try
        End Function

        ''' <summary>The integer value of a key; a text that is no number gives RC 3 and 0.</summary>
        Public Function GetNLInt(key As String, Optional ByRef rc As Integer = 0) As Integer
            Dim text As String = GetNLString(key, rc)
            If rc <> RC_OK Then Return 0
            Dim value As Integer
            If Integer.TryParse(text, value) Then Return value
            rc = RC_VALUE_ERROR
            Return 0
        End Function

    End Class

End Namespace
