''' <summary>
''' Rebuilds a grouped row of surface finish symbols on the active draft sheet. The row holds the
''' default symbol, then, if getSymbols finds any on the sheet, those symbols sorted inside
''' parentheses; each placeholder is followed by "=" and its matching symbol or "??".
''' DrawSymbolsOnActiveSheet reads the old group's position, deletes that group, fixes a start point
''' and calls CreateSymbolGroup. CreateSymbolGroup places each item through the two helpers, which
''' return the drawn width ByRef so a shared x position can advance by width plus gap. An offset
''' stored on the sheet lets a moved group be redrawn where it was left.
''' </summary>
Module ModuleDrawSymbols

    Friend Sub DrawSymbolsOnActiveSheet(ByVal oDraft As SolidEdgeDraft_VALRETIA.DraftDocument, ByVal DefaultSymbol As SurfFinishSymb, ByVal PlaceholderTexts As List(Of String))

        Dim StartPoint As VALRETIA.Framework.Geometry.Point2D = Nothing
        Dim GroupUtil As SEGroup = New SEGroup(VALRETIATool.ToolOptions.GlobalConfig.GroupName)
        Dim colSymbols As Dictionary(Of String, SurfFinishSymb)
        ' Symbols matched to the placeholder texts; CreateSymbolGroup looks them up by
        ' PlaceholderKey and may add a default entry to this list.
        Dim placeholderSymbols As List(Of SurfFinishSymb) = SurfFinishSymb.GetSymbolsForPlaceholders(PlaceholderTexts)

        Dim CurrentConfig As ToolGlobalPreferences = VALRETIATool.ToolOptions.GlobalConfig
        Dim ThisSheet As SolidEdgeDraft_VALRETIA.Sheet = oDraft.ActiveSheet

        ' Liste aller symbole
        colSymbols = getSymbols(ThisSheet, VALRETIATool.ToolOptions.GlobalConfig)

        ' The old group's position has to be read before DeleteGroup removes it; when it comes
        ' back Nothing, the paper-size start point is used instead.
        StartPoint = GroupUtil.GetSymbolGroupPosition(ThisSheet)

        GroupUtil.DeleteGroup(ThisSheet)
        oDraft.SelectSet.RemoveAll()

        ' The offset saved by the previous run is added to the group's position to recover that
        ' run's start point. Example: a start of (0.10, 0.05) read back at (0.09, 0.04) stored
        ' (0.01, 0.01); if the group was then moved to (0.20, 0.04), this run starts at (0.21,
        ' 0.05).
        Dim posDiff As VALRETIA.Framework.Geometry.Point2D = VALRETIATool.ToolOptions.ReadAttributesFromSheet(Of VALRETIA.Framework.Geometry.Point2D)(ThisSheet, "SymColDefault", "SymbolPosDiff")
        If StartPoint IsNot Nothing Then
            If posDiff IsNot Nothing Then
                StartPoint.x = StartPoint.x + posDiff.x
                StartPoint.y = StartPoint.y + posDiff.y
            End If
        Else
            StartPoint = GetStartPointFromPaperSize(ThisSheet)
        End If

        CreateSymbolGroup(ThisSheet, _
                          GroupUtil, _
                          DefaultSymbol, _
                          colSymbols, _
                          StartPoint, _
                          placeholderSymbols, _
                          CurrentConfig.DoCommas, _
                          CurrentConfig.Gap1, _
                          CurrentConfig.Gap2)

        Dim posEndPoint As VALRETIA.Framework.Geometry.Point2D = GroupUtil.GetSymbolGroupPosition(ThisSheet)
        ' With no group drawn there is no position to read back, and no offset is stored.
        If posEndPoint IsNot Nothing Then
            ' Differenz zum daum der Symboloberganges speichern
            Dim newPosDiff As New VALRETIA.Framework.Geometry.Point2D
            ' Start minus read-back position is stored, which is exactly what the addition above
            ' undoes on the next run.
            newPosDiff.x = StartPoint.x - posEndPoint.x
            newPosDiff.y = StartPoint.y - posEndPoint.y
            VALRETIATool.ToolOptions.SaveAttributesToSheet(ThisSheet, "SymColDefault", "SymbolPosDiff", newPosDiff)
        End If
        ReleaseCOM(ThisSheet)
        CurrentConfig = Nothing
    End Sub


    Private Sub CreateSymbolGroup(ByVal thisSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                  ByVal GroupUtil As SEGroup, _
                                  ByVal DefaultSymbol As SurfFinishSymb, _
                                  ByVal colSymbols As Dictionary(Of String, SurfFinishSymb), _
                                  ByVal StartPoint As VALRETIA.Framework.Geometry.Point2D, _
                                  ByVal PlaceholderSymbols As List(Of SurfFinishSymb), _
                                  ByVal ShowCommas As Boolean, _
                                  ByVal Gap1 As Double, _
                                  ByVal Gap2 As Double)

        ' Delta zwischen Verschiedenen Elementen
        Dim vector As VALRETIA.Framework.Geometry.Point2D = New VALRETIA.Framework.Geometry.Point2D(StartPoint)

        ' Width and DeltaX receive each helper's results ByRef; vector is a separate Point2D, so
        ' advancing it leaves StartPoint unchanged for the caller's offset calculation.
        Dim Width As Double
        Dim DeltaX As Double

        ' Sizes scale with TextSize relative to 2.5: at TextSize 2.5 the brackets get size 6.5 at
        ' Y offset 10, and "=", "," and "??" get size 5 at offset 10 - 3 = 7.
        Dim Textsize As Double = VALRETIATool.ToolOptions.GlobalConfig.TextSize / 2.5 * 6.5
        Dim TextSizeSymbol As Double = VALRETIATool.ToolOptions.GlobalConfig.TextSize / 2.5 * 10
        Dim Commasize As Double = VALRETIATool.ToolOptions.GlobalConfig.TextSize / 2.5 * 5
        Dim CommaOffsetY As Double = TextSizeSymbol - VALRETIATool.ToolOptions.GlobalConfig.TextSize / 2.5 * 3

        Dim CurrentGroup As SolidEdgeFrameworkSupport_VALRETIA.Group = Nothing
        Dim tempList As List(Of SurfFinishSymb)

        ' Without a group nothing is drawn, and the caller then reads back no position.
        CurrentGroup = GroupUtil.AddGroup(thisSheet)
        If CurrentGroup Is Nothing Then
            Exit Sub
        End If
        ' Bezugselemente erfzeugen
        CreateSymbolAddtoGroup(thisSheet, CurrentGroup, DefaultSymbol, vector, Width, DeltaX)
        ' The default symbol comes first with Gap1 after it; every later item is followed by Gap2.
        ' Example: start x 0.10, width 0.012 and Gap1 0.003 put the next item at 0.115.
        vector.x += (Width + Gap1)

        tempList = colSymbols.Values.ToList
        ' Sorting uses SurfFinishSymb's own comparison; brackets are drawn only when at least one
        ' sheet symbol exists.
        tempList.Sort()
        If tempList.Count > 0 Then
            CreateTextBoxAddtoGroup(thisSheet, CurrentGroup, "(", Textsize, vector, TextSizeSymbol, Width)
            vector.x += (Width + Gap2)

            For n As Integer = 0 To tempList.Count - 1
                CreateSymbolAddtoGroup(thisSheet, CurrentGroup, tempList.Item(n), vector, Width, DeltaX)
                vector.x += (Width + Gap2)
                thisSheet.Application.DoIdle()

                If tempList.Item(n).IsPlaceholder Then
                    CreateTextBoxAddtoGroup(thisSheet, CurrentGroup, "=", Commasize, vector, CommaOffsetY, Width)
                    vector.x += (Width + Gap2)
                    ' The default entry goes into the caller's list, so later placeholders in this
                    ' loop compare against it instead of adding another.
                    If PlaceholderSymbols.Count = 0 Then
                        PlaceholderSymbols.Add(New SurfFinishSymb)
                        PlaceholderSymbols.Item(0).SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureRemovalRequired
                        PlaceholderSymbols.Item(0).SamplingLength = "Rz10"

                    End If

                    Dim i As Integer
                    For i = 0 To PlaceholderSymbols.Count - 1
                        If tempList.Item(n).PlaceholderKey = PlaceholderSymbols.Item(i).PlaceholderKey Then
                            CreateSymbolAddtoGroup(thisSheet, CurrentGroup, PlaceholderSymbols.Item(i), vector, Width, DeltaX)
                            vector.x += (Width + Gap2)
                            Exit For
                        End If
                    Next
                    ' After Exit For, i keeps the matching index; only a search without a match
                    ' ends with i equal to Count, e.g. 2 for two entries, and then "??" is drawn.
                    If i = PlaceholderSymbols.Count Then
                        CreateTextBoxAddtoGroup(thisSheet, CurrentGroup, "??", Commasize, vector, CommaOffsetY, Width)
                        vector.x += (Width + Gap2)
                    End If
                End If

                ' Commas go between items only, never after the last one.
                If n < tempList.Count - 1 Then
                    If ShowCommas Then
                        CreateTextBoxAddtoGroup(thisSheet, CurrentGroup, ",", Commasize, vector, CommaOffsetY, Width)
                        vector.x += (Width + Gap2)
                    End If

                End If
            Next
            ' The closing bracket's width is not added, since nothing follows it.
            CreateTextBoxAddtoGroup(thisSheet, CurrentGroup, ")", Textsize, vector, TextSizeSymbol, Width)
        End If
        ReleaseCOM(CurrentGroup)
    End Sub

    Private Sub CreateTextBoxAddtoGroup(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                        ByVal oThisGroup As SolidEdgeFrameworkSupport_VALRETIA.Group, _
                                        ByVal strTextContent As String, _
                                        ByVal dTextSize As Double, _
                                        ByVal Start As VALRETIA.Framework.Geometry.Point2D, _
                                        ByVal OffsetY As Double, _
                                        ByRef Width As Double)

        ' Two slots are declared but only slot 0 is filled, and AddToGroup is given a count of 1.
        Dim textbox(1) As SolidEdgeFrameworkSupport_VALRETIA.TextBox
        Dim Textboxes As SolidEdgeFrameworkSupport_VALRETIA.TextBoxes

        Textboxes = ThisSheet.TextBoxes
        textbox(0) = Textboxes.Add(Start.x, Start.y + OffsetY)
        textbox(0).Edit.UnderLine = False
        textbox(0).TextScale = 1
        textbox(0).Text = strTextContent
        textbox(0).PlacementType = SolidEdgeFrameworkSupport_VALRETIA.TextPlacementTypeConstants.igTextStringType
        textbox(0).Edit.Font = VALRETIATool.ToolOptions.GlobalConfig.Font
        textbox(0).Edit.TextSize = dTextSize
        textbox(0).SetOrigin(Start.x, Start.y + OffsetY)
        oThisGroup.AddToGroup(1, textbox)
        Dim Left As Double
        Dim Top As Double
        Dim Right As Double
        Dim Bottom As Double
        ' The range is read after text, font and size are set, so Width is the final extent the
        ' caller adds to x.
        textbox(0).Range(Left, Top, Right, Bottom)

        Width = Right - Left

    End Sub


    Private Sub CreateSymbolAddtoGroup(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, _
                                       ByVal oThisGroup As SolidEdgeFrameworkSupport_VALRETIA.Group, _
                                       ByVal ThisSymbol As SurfFinishSymb, _
                                       ByVal Start As VALRETIA.Framework.Geometry.Point2D, _
                                       ByRef Width As Double, _
                                       ByRef DeltaX As Double)

        Dim TextPoint(1) As SolidEdgeFrameworkSupport_VALRETIA.Point2d
        Dim TextSymbol(1) As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbol
        Dim SymbolText As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbols
        Dim TextPoints As SolidEdgeFrameworkSupport_VALRETIA.Points2d

        TextPoints = ThisSheet.Points2d
        SymbolText = ThisSheet.SurfaceFinishSymbols

        ' The white point is the terminator that AddByTerminator attaches the symbol to, and it is
        ' grouped along with the symbol.
        TextPoint(0) = TextPoints.Add(Start.x, Start.y)
        TextPoint(0).Style.LinearColor = RGB(255, 255, 255)
        oThisGroup.AddToGroup(1, TextPoint)

        TextSymbol(0) = SymbolText.AddByTerminator(TextPoint(0), Start.x, Start.y)
        TextSymbol(0).Leader = False
        ' Types
        TextSymbol(0).SurfaceFinishSymbol = ThisSymbol.SurfaceFinishSymbol
        ' Sampling length abhängig vom Typ lesen
        If ThisSymbol.SamplingLength = "" Then
            ' With no SamplingLength only a non-empty cutoff is copied; a SamplingLength without
            ' cutoff goes into Requirements, and only when both exist are both fields set.
            If ThisSymbol.RoughnessWidthCutOff <> "" Then
                TextSymbol(0).RoughnessWidthCutOff = ThisSymbol.RoughnessWidthCutOff
            End If
        Else
            If ThisSymbol.RoughnessWidthCutOff = "" Then
                TextSymbol(0).Requirements = ThisSymbol.SamplingLength
            Else
                TextSymbol(0).SamplingLength = ThisSymbol.SamplingLength
                TextSymbol(0).RoughnessWidthCutOff = ThisSymbol.RoughnessWidthCutOff
            End If
        End If
        ' Empty text fields are skipped, leaving the new symbol's own values.
        If ThisSymbol.ProductionMethod <> "" Then
            TextSymbol(0).ProductionMethod = ThisSymbol.ProductionMethod
        End If
        If ThisSymbol.MaximumRoughnessValue <> "" Then
            TextSymbol(0).MaximumRoughnessValue = ThisSymbol.MaximumRoughnessValue
        End If
        If ThisSymbol.MinimumRoughnessValue <> "" Then
            TextSymbol(0).MinimumRoughnessValue = ThisSymbol.MinimumRoughnessValue
        End If
        If ThisSymbol.MachiningAllowance <> "" Then
            TextSymbol(0).MachiningAllowance = ThisSymbol.MachiningAllowance
        End If
        TextSymbol(0).SurfaceLaySymbol = ThisSymbol.SurfaceLaySymbol

        TextSymbol(0).Style.Font = VALRETIATool.ToolOptions.GlobalConfig.Font
        TextSymbol(0).Style.Height = VALRETIATool.ToolOptions.GlobalConfig.TextSize
        oThisGroup.AddToGroup(1, TextSymbol)

        Dim Left As Double
        Dim Top As Double
        Dim Right As Double
        Dim Bottom As Double
        ' Width covers the finished symbol. DeltaX is how far Start lies right of its left edge:
        ' Start.x 0.100 and Left 0.095 give 0.005, and the terminator moves from 0.100 to 0.105.
        TextSymbol(0).Range(Left, Top, Right, Bottom)
        Width = Right - Left
        DeltaX = Start.x - Left
        TextPoint(0).Move(Start.x, Start.y, Start.x + DeltaX, Start.y)
        ReleaseCOM(TextPoints)
        ReleaseCOM(SymbolText)

    End Sub


    ''' <summary>
    ''' Looks up the start point configured for the sheet's SheetSizeOption; with no match, or any
    ''' exception during lookup, Start is returned as the parameterless constructor left it.
    ''' SheetSetup is released in Finally on every path.
    ''' </summary>
    Public Function GetStartPointFromPaperSize(ByVal thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As VALRETIA.Framework.Geometry.Point2D
        Dim Start As VALRETIA.Framework.Geometry.Point2D = New VALRETIA.Framework.Geometry.Point2D
        Dim thisSheetSetup As SolidEdgeDraft_VALRETIA.SheetSetup

        thisSheetSetup = thisSheet.SheetSetup
        Try
            With thisSheetSetup
                Dim startPoint As ToolGlobalPreferences.PaperSizeStartPoint = VALRETIATool.ToolOptions.GlobalConfig.StartPos.LookupByPaperSize(.SheetSizeOption)
                If startPoint IsNot Nothing Then
                    Start.x = startPoint.StartX
                    Start.y = startPoint.StartY
                End If
            End With
        Catch ex As Exception

        Finally
            ReleaseCOM(thisSheetSetup)
        End Try


        Return Start
    End Function
End Module
