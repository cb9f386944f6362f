' Stand-in for the maker's table class VALRETIA.SolidEdge.Basic.SE_Table, which can't be had.
' Only the members that the parts call. It draws a table of lines and text boxes on a sheet as one
' named group: a header block (first line, and a second language line below it) and the rows,
' starting at a reference corner; it finds, measures and deletes that group again.
Imports VALRETIA.Framework.Text

Namespace VALRETIA.SolidEdge.Basic

    Public Class SE_Table

        Public Enum ETablePosition
            TopLeft
            TopRight
            BottomLeft
            BottomRight
        End Enum

        Public Enum HeaderDisplayType
            HeaderTop
            HeaderBottom
        End Enum

        Public Enum ETextHAlign
            Left
            Center
            Right
        End Enum

        Public Class HeaderInfo
            ''' <summary>Language key of the column: Header1 for the first.</summary>
            Public Property Key As String
            Public Property Text As String = ""
            Public Property SecondText As String = ""
            Public Property Width As Double = 0.02
            Public Property Show As Boolean = True
            Public Property TextHAlign As ETextHAlign = ETextHAlign.Left
        End Class

        Public Class CellInfo
            ''' <summary>A half cell holds two lines split by vbLf, one in each half of the row.</summary>
            Public Property Text As String = ""
            Public Property IsHalf As Boolean
        End Class

        Public Class RowInfo
            Public Property Height As Double
            Public Property RowCells As New List(Of CellInfo)
        End Class

        Private _Headers As New List(Of HeaderInfo)
        Private _Rows As New List(Of RowInfo)
        ' Area of the table last drawn or found: left, bottom, right, top.
        Private _Area() As Double

        Public Property LayerName As String = ""
        Public Property GroupName As String = "Table"
        Public Property HeaderHeight As Double = 0.006
        Public Property RowHeight As Double = 0.006
        Public Property SecondHeaderHeight As Double = 0.004
        Public Property SecondTextScale As Double = 0.7
        Public Property SecondLanguage As String = ""
        Public Property UseSecondHeaderLine As Boolean
        Public Property DoMultipleLanguages As Boolean
        Public Property PrimaryLanguage As String = ""
        Public Property SecondaryLanguageList As New List(Of String)
        Public Property AllowTableMove As Boolean = True
        Public Property Padding As Double = 0.0005
        Public Property Font As String = "Arial"
        Public Property FontSize As Double = 0.0035
        Public Property FontColor As String = "Black"
        Public Property LineColor As String = "Black"
        Public Property LineWidth As Double = 0.00025
        Public Property ReferencePointPosition As ETablePosition
        Public Property HeaderDisplay As HeaderDisplayType
        ''' <summary>
        ''' Reference corner: X is the left or right edge; Y is the bottom edge for bottom corners,
        ''' and the top edge less one RowHeight for top corners.
        ''' </summary>
        Public Property StartX As Double
        Public Property StartY As Double

        Public ReadOnly Property Headers As List(Of HeaderInfo)
            Get
                Return _Headers
            End Get
        End Property

        ''' <summary>Setting the count adds or removes columns at the end.</summary>
        Public Property ColumnCount As Integer
            Get
                Return _Headers.Count
            End Get
            Set(value As Integer)
                While _Headers.Count < value
                    _Headers.Add(New HeaderInfo With {.Key = "Header" & (_Headers.Count + 1).ToString})
                End While
                If _Headers.Count > value Then _Headers.RemoveRange(value, _Headers.Count - value)
            End Set
        End Property

        ''' <summary>Width of the shown columns.</summary>
        Public ReadOnly Property Width As Double
            Get
                Return _Headers.Where(Function(h) h.Show).Sum(Function(h) h.Width)
            End Get
        End Property

        ''' <summary>Height of the table with RowCount rows of RowHeight.</summary>
        Default Public ReadOnly Property Height(ByVal RowCount As Integer) As Double
            Get
                Return HeaderBlockHeight() + RowCount * RowHeight
            End Get
        End Property

        Private Function HeaderBlockHeight() As Double
            Return HeaderHeight + If(UseSecondHeaderLine, SecondHeaderHeight, 0)
        End Function

        Public Sub ClearRows()
            _Rows.Clear()
        End Sub

        Public Function AddRow() As RowInfo
            Dim NewRow As New RowInfo With {.Height = RowHeight}
            For i As Integer = 1 To ColumnCount
                NewRow.RowCells.Add(New CellInfo)
            Next
            _Rows.Add(NewRow)
            Return NewRow
        End Function

#Region "Table on the sheet"

        Private Function FindGroup(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet) As SolidEdgeFrameworkSupport_VALRETIA.Group
            Dim SheetGroups As SolidEdgeFrameworkSupport_VALRETIA.Groups = ThisSheet.Groups
            For i As Integer = SheetGroups.Count To 1 Step -1
                If SheetGroups.Item(i).UserDefinedName = GroupName Then Return SheetGroups.Item(i)
            Next
            Return Nothing
        End Function

        Public Function FindTableOnSheet(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet) As Boolean
            Return FindGroup(ThisSheet) IsNot Nothing
        End Function

        ''' <summary>Takes the area of the table found on the sheet; keeps the last one if none.</summary>
        Public Sub GetExistingTableArea(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet)
            Dim Found As SolidEdgeFrameworkSupport_VALRETIA.Group = FindGroup(ThisSheet)
            If Found IsNot Nothing Then
                Dim Area(3) As Double
                Found.Range(Area(0), Area(1), Area(2), Area(3))
                _Area = Area
            End If
        End Sub

        ''' <summary>The start of the reference corner from the area held; unchanged without one.</summary>
        Public Sub GetTableStartFromCurrentArea()
            If _Area Is Nothing Then Return
            StartX = If(IsRight(), _Area(2), _Area(0))
            StartY = If(IsTop(), _Area(3) - RowHeight, _Area(1))
        End Sub

        Public Sub DeleteTable(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet)
            Dim Found As SolidEdgeFrameworkSupport_VALRETIA.Group = FindGroup(ThisSheet)
            While Found IsNot Nothing
                Found.Delete()
                Found = FindGroup(ThisSheet)
            End While
        End Sub

        Private Function IsTop() As Boolean
            Return ReferencePointPosition = ETablePosition.TopLeft Or ReferencePointPosition = ETablePosition.TopRight
        End Function

        Private Function IsRight() As Boolean
            Return ReferencePointPosition = ETablePosition.TopRight Or ReferencePointPosition = ETablePosition.BottomRight
        End Function

        ''' <summary>
        ''' Draws the table as the group GroupName, in place of a table of that name already on the
        ''' sheet. Rows(0) lies next to the reference corner. Returns "" or, in multi-language mode,
        ''' the header translations that were not found.
        ''' </summary>
        Public Function DrawTable(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet) As String
            Dim Warning As String = ""
            DeleteTable(ThisSheet)
            If DoMultipleLanguages AndAlso UseSecondHeaderLine Then Warning = TranslateHeaders()

            Dim Columns As List(Of HeaderInfo) = _Headers.Where(Function(h) h.Show).ToList
            Dim Body As New List(Of RowInfo)(_Rows)
            If Not IsTop() Then Body.Reverse()
            Dim TotalHeight As Double = HeaderBlockHeight() + Body.Sum(Function(r) r.Height)
            Dim Left As Double = If(IsRight(), StartX - Width, StartX)
            Dim Top As Double = If(IsTop(), StartY + RowHeight, StartY + TotalHeight)
            _Area = New Double() {Left, Top - TotalHeight, Left + Width, Top}

            Dim TableGroup As SolidEdgeFrameworkSupport_VALRETIA.Group = ThisSheet.Groups.Add(GroupName)
            Dim Items As New List(Of Object)
            Dim Y As Double = Top
            If HeaderDisplay = HeaderDisplayType.HeaderBottom Then Y = Top - TotalHeight + HeaderBlockHeight()
            ' Header block
            Dim X As Double = Left
            For Each Column As HeaderInfo In Columns
                AddText(ThisSheet, Items, Column.Text, X, Y - HeaderHeight, Column.Width, HeaderHeight, Column.TextHAlign, FontSize)
                If UseSecondHeaderLine Then AddText(ThisSheet, Items, Column.SecondText, X, Y - HeaderBlockHeight(), Column.Width, SecondHeaderHeight, Column.TextHAlign, FontSize * SecondTextScale)
                X += Column.Width
            Next
            AddLine(ThisSheet, Items, Left, Y - HeaderBlockHeight(), Left + Width, Y - HeaderBlockHeight())
            ' Rows
            Y = If(HeaderDisplay = HeaderDisplayType.HeaderTop, Top - HeaderBlockHeight(), Top)
            For Each Row As RowInfo In Body
                X = Left
                For c As Integer = 0 To _Headers.Count - 1
                    If Not _Headers(c).Show Then Continue For
                    Dim Cell As CellInfo = Row.RowCells(c)
                    If Cell.IsHalf Then
                        Dim Halves() As String = Cell.Text.Split(CChar(vbLf))
                        AddText(ThisSheet, Items, Halves(0), X, Y - Row.Height / 2, _Headers(c).Width, Row.Height / 2, _Headers(c).TextHAlign, FontSize * SecondTextScale)
                        If Halves.Length > 1 Then AddText(ThisSheet, Items, Halves(1), X, Y - Row.Height, _Headers(c).Width, Row.Height / 2, _Headers(c).TextHAlign, FontSize * SecondTextScale)
                    Else
                        AddText(ThisSheet, Items, Cell.Text, X, Y - Row.Height, _Headers(c).Width, Row.Height, _Headers(c).TextHAlign, FontSize)
                    End If
                    X += _Headers(c).Width
                Next
                Y -= Row.Height
                AddLine(ThisSheet, Items, Left, Y, Left + Width, Y)
            Next
            ' Top edge (each band drew its lower edge) and column lines
            AddLine(ThisSheet, Items, Left, Top, Left + Width, Top)
            X = Left
            AddLine(ThisSheet, Items, X, Top, X, Top - TotalHeight)
            For Each Column As HeaderInfo In Columns
                X += Column.Width
                AddLine(ThisSheet, Items, X, Top, X, Top - TotalHeight)
            Next

            TableGroup.AddToGroup(Items.Count, Items.ToArray)
            Return Warning
        End Function

        ''' <summary>A text box in the cell whose lower left corner is (CellX, CellY), centred in height.</summary>
        Private Sub AddText(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal Items As List(Of Object), ByVal Text As String,
                            ByVal CellX As Double, ByVal CellY As Double, ByVal CellWidth As Double, ByVal CellHeight As Double,
                            ByVal Align As ETextHAlign, ByVal Size As Double)
            If String.IsNullOrEmpty(Text) Then Return
            Dim Box As SolidEdgeFrameworkSupport_VALRETIA.TextBox = ThisSheet.TextBoxes.Add(CellX, CellY, 0)
            Box.Text = Text
            Box.Edit.Font = Font
            Box.Edit.TextSize = Size
            Box.Edit.Color = ColorOf(FontColor)
            Box.Layer = LayerName
            Dim X As Double = CellX + Padding
            If Align = ETextHAlign.Right Then X = CellX + CellWidth - Padding - Box.Width
            If Align = ETextHAlign.Center Then X = CellX + (CellWidth - Box.Width) / 2
            ' The origin is the box's top left corner.
            Box.SetOrigin(X, CellY + (CellHeight + Box.Height) / 2)
            Items.Add(Box)
        End Sub

        Private Sub AddLine(ByVal ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal Items As List(Of Object), ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double)
            Dim Line As SolidEdgeFrameworkSupport_VALRETIA.Line2d = ThisSheet.Lines2d.AddBy2Points(X1, Y1, X2, Y2)
            Line.Style.Width = LineWidth
            Line.Style.LinearColor = ColorOf(LineColor)
            Line.Layer = LayerName
            Items.Add(Line)
        End Sub

        ''' <summary>A colour name ("Black", "Red") as the host's RGB value.</summary>
        Private Shared Function ColorOf(ByVal Name As String) As Integer
            Dim C As Drawing.Color = Drawing.Color.FromName(Name)
            Return RGB(C.R, C.G, C.B)
        End Function

        ''' <summary>
        ''' Second header line in all SecondaryLanguageList languages, joined by " / ": each shown header's
        ''' key is looked up in the language file of each language, of the application whose file
        ''' for PrimaryLanguage gives the header's text (Languages folder beside the program).
        ''' </summary>
        Private Function TranslateHeaders() As String
            Dim Missing As New List(Of String)
            Dim LangPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages")
            For Each Header As HeaderInfo In _Headers.Where(Function(h) h.Show)
                Dim AppName As String = FindApplication(LangPath, Header)
                Dim Texts As New List(Of String)
                For Each Lang As String In SecondaryLanguageList
                    If Lang.Trim = "" Or Lang.Trim = PrimaryLanguage Then Continue For
                    Dim RC As Integer = 1
                    Dim Text As String = ""
                    If AppName <> "" Then
                        Dim LangNls As New NLS(AppName, Lang.Trim, LangPath)
                        If LangNls.LastError = "" Then Text = LangNls.GetNLString("Table." & Header.Key, RC)
                    End If
                    If RC = 0 Then Texts.Add(Text) Else Missing.Add(Lang.Trim & ": " & Header.Text)
                Next
                Header.SecondText = String.Join(" / ", Texts)
            Next
            Return String.Join(vbLf, Missing)
        End Function

        Private Function FindApplication(ByVal LangPath As String, ByVal Header As HeaderInfo) As String
            If Not Directory.Exists(LangPath) Then Return ""
            For Each LangFile As String In Directory.GetFiles(LangPath, "*_lan_" & PrimaryLanguage & ".txt")
                Dim Name As String = Path.GetFileName(LangFile)
                Dim AppName As String = Name.Substring(0, Name.Length - ("_lan_" & PrimaryLanguage & ".txt").Length)
                Dim RC As Integer
                If New NLS(AppName, PrimaryLanguage, LangPath).GetNLString("Table." & Header.Key, RC) = Header.Text AndAlso RC = 0 Then Return AppName
            Next
            Return ""
        End Function

#End Region

    End Class

End Namespace
