''' <summary>
''' Auto dock: the table is placed on top of the title block, flush with the right edge of the
''' drawing frame. Frame and title block are the lines of the visible background sheet: the frame
''' is their extent, the title block's top the highest horizontal line that ends at the frame's
''' right edge without spanning the frame, in the frame's lower half. Without background lines the
''' sheet's edges less the bottom right offsets are used.
''' </summary>
Module AutoDock

    Public Sub GetAutoDockPosition(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal TabAttributes As TolTableProperties,
                                   ByRef OffsetX As Double, ByRef OffsetY As Double, ByVal TableHeight As Double, ByVal TableWidth As Double)
        Const EPS As Double = 0.000001
        Dim ThisSetup As SolidEdgeDraft_VALRETIA.SheetSetup = ThisSheet.SheetSetup
        Dim FrameRight As Double = ThisSetup.SheetWidth - TabAttributes.TablePreferences.RightB
        Dim DockY As Double = TabAttributes.TablePreferences.BottomR
        ReleaseCOM(ThisSetup)

        If ThisSheet.BackgroundVisible Then
            Dim Lines As SolidEdgeFrameworkSupport_VALRETIA.Lines2d = ThisSheet.Background.Lines2d
            If Lines.Count > 0 Then
                Dim Ranges As New List(Of Double())
                For i As Integer = 1 To Lines.Count
                    Dim R(3) As Double
                    Lines.Item(i).Range(R(0), R(1), R(2), R(3))
                    Ranges.Add(R)
                Next
                Dim FrameLeft As Double = Ranges.Min(Function(r) r(0))
                Dim FrameBottom As Double = Ranges.Min(Function(r) r(1))
                Dim FrameTop As Double = Ranges.Max(Function(r) r(3))
                FrameRight = Ranges.Max(Function(r) r(2))
                DockY = FrameBottom
                For Each R As Double() In Ranges
                    If Math.Abs(R(3) - R(1)) < EPS AndAlso Math.Abs(R(2) - FrameRight) < EPS AndAlso R(0) > FrameLeft + EPS AndAlso
                       R(1) < (FrameBottom + FrameTop) / 2 AndAlso R(1) > DockY Then
                        DockY = R(1)
                    End If
                Next
            End If
        End If

        ' The lower right corner is (FrameRight, DockY); the start is the reference corner's.
        Select Case TabAttributes.SelectPosWPF
            Case TolTablePreferences.TablePosition.BottomRight
                OffsetX = FrameRight
                OffsetY = DockY
            Case TolTablePreferences.TablePosition.BottomLeft
                OffsetX = FrameRight - TableWidth
                OffsetY = DockY
            Case TolTablePreferences.TablePosition.TopRight
                OffsetX = FrameRight
                OffsetY = DockY + TableHeight - TabAttributes.TablePreferences.CellHeight
            Case TolTablePreferences.TablePosition.TopLeft
                OffsetX = FrameRight - TableWidth
                OffsetY = DockY + TableHeight - TabAttributes.TablePreferences.CellHeight
        End Select
    End Sub

End Module
