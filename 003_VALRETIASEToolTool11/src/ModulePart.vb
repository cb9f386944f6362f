' Checks that a draft is linked to exactly one model and reads surface-symbol settings from that
' model's custom properties. IsModelLinkOK checks how many links there are and what type the link
' is, and accepts an assembly link only when the tool configuration allows it. For a part link it
' succeeds only if the model holds at least one of the two configured properties. getPartInfos
' reads the same two properties through the same helper, so the same empty-property rule applies,
' and it expects IsModelLinkOK to have passed first.
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIA.Framework.Text

Friend Module ModulePart

    Private Property NameUngekennzOberflaechen() As String

    ''' <summary>
    ''' Returns True only when the draft has one model link and that link is acceptable.
    ''' ErrorMessage is set on every False result and shown in a message box only when ShowMessages
    ''' is True. IsAsmLink is reset first, so it reports the link type even when an assembly link is
    ''' rejected.
    ''' </summary>
    Friend Function IsModelLinkOK(ByVal objDraft As SolidEdgeDraft_VALRETIA.DraftDocument, _
                         ByVal ToolConfig As ToolGlobalPreferences, _
                         ByVal ToolNLS As NLS, _
                         ByVal ShowMessages As Boolean, _
                         ByRef IsAsmLink As Boolean, _
                         ByRef ErrorMessage As String) As Boolean
        Dim mlType As Integer
        Dim modelLinks As SolidEdgeDraft_VALRETIA.ModelLinks = Nothing
        Dim thismodellink As SolidEdgeDraft_VALRETIA.ModelLink = Nothing
        IsAsmLink = False

        ' can the tool be started ? is a part or assembly active ?
        modelLinks = objDraft.ModelLinks
        If modelLinks.Count = 0 Then
            ErrorMessage = ToolNLS.GetNLString("MessageText.No3DLink")
            If ShowMessages Then
                MsgBox(ErrorMessage)
            End If
            Return False
        ElseIf modelLinks.Count > 1 Then
            ErrorMessage = ToolNLS.GetNLString("MessageText.TooManyLinks")
            If ShowMessages Then
                MsgBox(ErrorMessage)
            End If
            Return False
        Else
            ' COM collections are indexed from 1, so Item(1) is the single link confirmed by the
            ' count checks above.
            thismodellink = modelLinks.Item(1)
            mlType = thismodellink.ModelType
            If mlType = SolidEdgeDraft_VALRETIA.ModelLinkTypeConstants.igAssemblyModel Then
                IsAsmLink = True
                If ToolConfig.AllowAssemblyDrawings Then
                    Return True
                Else
                    ErrorMessage = ToolNLS.GetNLString("MessageText.NoAsmLink")
                    If ShowMessages Then
                        MsgBox(ErrorMessage)
                    End If
                    Return False
                End If
            Else
                Dim UngekennzOberflaechen As String = ""
                Dim PlaceholderSymbols As List(Of String) = Nothing
                ' The property values read here are only checked for presence; this method passes
                ' back nothing but the Boolean and, on failure, the message.
                Dim retValue As Boolean = getUngekennzeichneteOberflaechen(DirectCast(thismodellink.ModelDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), _
                                                    ToolNLS, ToolConfig.PropertyNameForDefaultSymbol, ToolConfig.PropertyNameForPlaceholders, _
                                                    UngekennzOberflaechen, PlaceholderSymbols, ErrorMessage)
                If Not retValue And ShowMessages Then
                    MsgBox(ErrorMessage)
                End If
                Return retValue
            End If

        End If
    End Function

    Friend Function getPartInfos(ByVal objDraft As SolidEdgeDraft_VALRETIA.DraftDocument, _
                         ByVal ToolConfig As ToolGlobalPreferences, _
                         ByVal ToolNLS As NLS, _
                         ByRef UngekennzOberflaechen As String, _
                         ByRef PlaceholderSymbols As List(Of String), _
                         ByRef ErrorMessage As String) As Boolean
        ' Takes the first model link without checking the count, so it relies on the draft having
        ' at least one link; run IsModelLinkOK first.
        Return getUngekennzeichneteOberflaechen(DirectCast(objDraft.ModelLinks.Item(1).ModelDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), _
                                             ToolNLS, ToolConfig.PropertyNameForDefaultSymbol, ToolConfig.PropertyNameForPlaceholders, _
                                             UngekennzOberflaechen, PlaceholderSymbols, ErrorMessage)
    End Function

    Private Function getUngekennzeichneteOberflaechen(ByVal objPart As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, ByVal MyLang As NLS, _
        ByVal NameUngekennzOberflaechen As String, ByVal NamePlaceholderSymbol As String, _
        ByRef UngekennzOberflaechen As String, ByRef PlaceholderSymbols As List(Of String), ByRef ErrorMessage As String) As Boolean

        ' Both property values are trimmed, so whitespace-only values count as empty. The
        ' placeholder list gets at most one entry, the whole trimmed property text. An empty first
        ' property with a non-empty second one still succeeds, with a one-entry list.
        UngekennzOberflaechen = GetDocCustomProperty(objPart, NameUngekennzOberflaechen).Trim
        PlaceholderSymbols = New List(Of String)
        Dim ph As String = GetDocCustomProperty(objPart, NamePlaceholderSymbol).Trim
        If Not String.IsNullOrEmpty(ph) Then PlaceholderSymbols.Add(ph)
        If UngekennzOberflaechen <> "" Or PlaceholderSymbols.Count > 0 Then
            Return True
        Else
            ' The message is formatted with both property names so the user sees which properties
            ' were looked up.
            ErrorMessage = MyLang.GetNLString("MessageText.NoValuesInModel", , NameUngekennzOberflaechen, NamePlaceholderSymbol)
            Return False
        End If

    End Function

End Module
