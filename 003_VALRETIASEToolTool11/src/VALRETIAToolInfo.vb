Imports System.reflection
Imports VALRETIA.Framework.Text
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.SETool.Tool11.ToolBase

Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    Private _ToolName As String = "Surface Texture Summary"
    Private _ToolDescription As String = "Generates a summary of surface texture symbols on the drawing"

    Private _NLS As NLS
    Private _culture As String
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        If _NLS Is Nothing Then
            _NLS = New NLS()
            _culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If
        Return _culture
    End Function
    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        'only reassign, if somebody asks for the language befor we assigned one the first time
        If _NLS Is Nothing Then
            _NLS = New NLS()
        End If
        _culture = SetMyLanguage(Language)
    End Sub
    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return ToolBase.MY_SHORT_NAME
    End Function
    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        Return _ToolName
    End Function
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function
    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return ToolBase.MY_TOOL_INDEX
    End Function
    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return ToolBase.MY_TOOL_UID
    End Function
    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return ToolBase.MY_SE_VERSION
    End Function

    Private Function SetMyLanguage(Culture As String) As String
        'do not put a blank in the culture name as is used to query if a language is set..
        _NLS.LangFilePath = ""
        _NLS.AppName = ToolBase.MY_SHORT_NAME
        _NLS.LangFilePath = Tool11.ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        SetMyLanguage = _NLS.Language
        If _NLS.LastError <> "" Then
            MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, _ToolName)
            If Culture <> MY_TOOL_DEFAULT_LANGUAGE Then
                'fall back and try with the default language
                _NLS.Language = MY_TOOL_DEFAULT_LANGUAGE
                If _NLS.LastError <> "" Then
                    MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.Exclamation, _ToolName)
                    'This may not happen!!!
                    Return "" 'or throw an exception
                End If
                SetMyLanguage = MY_TOOL_DEFAULT_LANGUAGE
            Else
                'stay with the default language even if an error occured
            End If
        End If
        'Update the tools infos
        Dim RC As Integer

        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then
            _ToolName = ToolBase.MY_NAME
        End If
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then
            _ToolDescription = ToolBase.MY_DESC
        End If

    End Function
    Private Sub ShowLangFileError(RC As Integer, Tip As String, ByRef FoundError As Boolean)
        Dim Msg As String = ""
        'Language RC: 0 = no error, 1 = key not found, 2 = substitute error, 3 = value error
        If RC <> 0 Then
            If RC = 1 Then
                Msg = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                Msg = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                Msg = "Value error: " & Tip
            End If
            MsgBox(Msg, MsgBoxStyle.Exclamation, ToolBase.MY_NAME)
            FoundError = True
        End If
    End Sub

End Class
