' Stand-in for the Solid Edge host (2D objects on a sheet): text boxes, points, lines, surface finish
' symbols, dimensions and groups, kept in memory and readable back. Coordinates are sheet
' coordinates in metres, x to the right and y up. An object added to a group leaves its sheet
' collection and is reached through the group; deleting a group deletes its members.
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeFramework_VALRETIA

Namespace SolidEdgeFrameworkSupport_VALRETIA

    Public Enum TextPlacementTypeConstants
        igTextBoxType = 1
        igTextStringType = 2
    End Enum

    Public Enum DimDispTypeConstants
        igDimDisplayTypeNominal = 1
        igDimDisplayTypeTolerance = 2
        igDimDisplayTypeClassfit = 3
        igDimDisplayTypeLimits = 4
        igDimDisplayTypeBasic = 5
        igDimDisplayTypeReference = 6
        igDimDisplayTypeBlank = 8
        igDimDisplayTypeClassPlusMinus = 9
    End Enum

    ''' <summary>Something drawn on a sheet: held by a sheet collection or by a group.</summary>
    Public MustInherit Class SheetObject
        Friend Holder As IList
        Public Property Parent As Object
        Public Property Layer As String = ""

        Public MustOverride ReadOnly Property Type As ObjectType
        ''' <summary>Left, bottom, right, top.</summary>
        Friend MustOverride Function Box() As Double()
        Friend MustOverride Sub Shift(ByVal dX As Double, ByVal dY As Double)

        ''' <summary>The extent as minimum x, minimum y, maximum x, maximum y.</summary>
        Public Sub Range(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double)
            Dim b As Double() = Box()
            x1 = b(0) : y1 = b(1) : x2 = b(2) : y2 = b(3)
        End Sub

        Public Sub Move(ByVal FromX As Double, ByVal FromY As Double, ByVal ToX As Double, ByVal ToY As Double)
            Shift(ToX - FromX, ToY - FromY)
        End Sub

        Public Overridable Sub Delete()
            If Holder IsNot Nothing Then Holder.Remove(Me)
            Holder = Nothing
        End Sub
    End Class

    Public Class SheetList(Of T As SheetObject)
        Inherits SEList(Of T)
        Friend Sheet As Object

        Protected Function Place(ByVal x As T) As T
            x.Parent = Sheet
            x.Holder = Items
            Items.Add(x)
            Return x
        End Function
    End Class

    Public Class GeometryStyle2d
        Public Property LinearColor As Integer
        Public Property Width As Double
    End Class

    Public Class DimStyle
        Public Property Name As String = "Normal"
        Public Property Font As String = "Arial"
        Public Property Height As Double = 0.0035
    End Class

    Public Class TextEdit
        Public Property Font As String = "Arial"
        Public Property TextSize As Double = 0.0035
        Public Property Color As Integer
        Public Property UnderLine As Boolean
    End Class

    Public Class TextBoxes
        Inherits SheetList(Of TextBox)

        Public Function Add(ByVal x As Double, ByVal y As Double, Optional ByVal z As Double = 0) As TextBox
            Return Place(New TextBox With {.x = x, .y = y})
        End Function
    End Class

    ''' <summary>An object placed by one point, x and y; moving it moves that point.</summary>
    Public MustInherit Class PlacedObject
        Inherits SheetObject
        Public Property x As Double
        Public Property y As Double

        Friend Overrides Sub Shift(ByVal dX As Double, ByVal dY As Double)
            x += dX
            y += dY
        End Sub
    End Class

    ''' <summary>
    ''' A text placed by its origin, the top left corner. Its measured size follows from the text:
    ''' each character 0.6 and each line 1.0 of TextSize, both times TextScale. A box of
    ''' igTextBoxType keeps a Width or Height set on it.
    ''' </summary>
    Public Class TextBox
        Inherits PlacedObject
        Private _Width As Double
        Private _Height As Double

        Public Property Text As String = ""
        Public Property TextScale As Double = 1
        Public Property BorderOffset As Double
        Public Property PlacementType As TextPlacementTypeConstants = TextPlacementTypeConstants.igTextBoxType
        Public ReadOnly Property Edit As New TextEdit

        Public Overrides ReadOnly Property Type As ObjectType
            Get
                Return ObjectType.igTextBox
            End Get
        End Property

        Private ReadOnly Property Lines As String()
            Get
                Return Text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
            End Get
        End Property

        Public Property Width As Double
            Get
                If _Width > 0 And PlacementType = TextPlacementTypeConstants.igTextBoxType Then Return _Width
                ' The size here comes from character counts and fixed factors, not from measuring
                ' the rendered font as the host does, so Edit.Font has no effect on it.
                Return Lines.Max(Function(l) l.Length) * 0.6 * Edit.TextSize * TextScale
            End Get
            Set(value As Double)
                _Width = value
            End Set
        End Property

        Public Property Height As Double
            Get
                If _Height > 0 And PlacementType = TextPlacementTypeConstants.igTextBoxType Then Return _Height
                Return Lines.Length * Edit.TextSize * TextScale
            End Get
            Set(value As Double)
                _Height = value
            End Set
        End Property

        Public Sub SetOrigin(ByVal x As Double, ByVal y As Double)
            Me.x = x
            Me.y = y
        End Sub

        Friend Overrides Function Box() As Double()
            Return {x, y - Height, x + Width, y}
        End Function
    End Class

    Public Class Points2d
        Inherits SheetList(Of Point2d)

        Public Function Add(ByVal x As Double, ByVal y As Double) As Point2d
            Return Place(New Point2d With {.x = x, .y = y})
        End Function
    End Class

    Public Class Point2d
        Inherits PlacedObject
        Public ReadOnly Property Style As New GeometryStyle2d

        Public Overrides ReadOnly Property Type As ObjectType
            Get
                Return ObjectType.igPoint2d
            End Get
        End Property

        Public Sub GetPoint(ByRef x As Double, ByRef y As Double)
            x = Me.x
            y = Me.y
        End Sub

        Friend Overrides Function Box() As Double()
            Return {x, y, x, y}
        End Function
    End Class

    Public Class Lines2d
        Inherits SheetList(Of Line2d)

        Public Function AddBy2Points(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Line2d
            Dim NewLine As New Line2d
            NewLine.SetStartPoint(x1, y1)
            NewLine.SetEndPoint(x2, y2)
            Return Place(NewLine)
        End Function
    End Class

    Public Class Line2d
        Inherits SheetObject
        Private _P As Double() = {0, 0, 0, 0}
        Public ReadOnly Property Style As New GeometryStyle2d

        Public Overrides ReadOnly Property Type As ObjectType
            Get
                Return ObjectType.igLine2d
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt((_P(2) - _P(0)) ^ 2 + (_P(3) - _P(1)) ^ 2)
            End Get
        End Property

        Public Sub GetStartPoint(ByRef x As Double, ByRef y As Double)
            x = _P(0) : y = _P(1)
        End Sub

        Public Sub GetEndPoint(ByRef x As Double, ByRef y As Double)
            x = _P(2) : y = _P(3)
        End Sub

        Public Sub SetStartPoint(ByVal x As Double, ByVal y As Double)
            _P(0) = x : _P(1) = y
        End Sub

        Public Sub SetEndPoint(ByVal x As Double, ByVal y As Double)
            _P(2) = x : _P(3) = y
        End Sub

        Friend Overrides Function Box() As Double()
            Return {Math.Min(_P(0), _P(2)), Math.Min(_P(1), _P(3)), Math.Max(_P(0), _P(2)), Math.Max(_P(1), _P(3))}
        End Function

        Friend Overrides Sub Shift(ByVal dX As Double, ByVal dY As Double)
            _P = {_P(0) + dX, _P(1) + dY, _P(2) + dX, _P(3) + dY}
        End Sub
    End Class

    Public Class SurfaceFinishSymbols
        Inherits SheetList(Of SurfaceFinishSymbol)

        ''' <summary>A symbol whose tip sits on the terminator point and follows it when it moves.</summary>
        Public Function AddByTerminator(ByVal Terminator As Object, ByVal x As Double, ByVal y As Double) As SurfaceFinishSymbol
            Dim NewSymbol As New SurfaceFinishSymbol With {.Terminator = TryCast(Terminator, Point2d), .TipX = x, .TipY = y}
            Return Place(NewSymbol)
        End Function
    End Class

    ''' <summary>
    ''' The symbol's extent, for Style.Height h: from h left of the tip to 2 h right of it plus its
    ''' longest text at 0.6 h a character, and from the tip up 3 h.
    ''' </summary>
    Public Class SurfaceFinishSymbol
        Inherits SheetObject
        Friend Terminator As Point2d
        Friend TipX As Double
        Friend TipY As Double

        Public Property Leader As Boolean = True
        Public Property SurfaceFinishSymbol As DimSurfTextureSymTypeConstants = DimSurfTextureSymTypeConstants.igDimSurfaceTexureBasic
        Public Property SurfaceLaySymbol As DimSurfTextureLaySymTypeConstants = DimSurfTextureLaySymTypeConstants.igDimSurfTextureIsBlank
        Public Property SamplingLength As String = ""
        Public Property RoughnessWidthCutOff As String = ""
        Public Property Requirements As String = ""
        Public Property ProductionMethod As String = ""
        Public Property MaximumRoughnessValue As String = ""
        Public Property MinimumRoughnessValue As String = ""
        Public Property MachiningAllowance As String = ""
        Public Property CompressSymbolSize As Boolean
        Public ReadOnly Property Style As New DimStyle

        Public Overrides ReadOnly Property Type As ObjectType
            Get
                Return ObjectType.igSurfaceFinishTexture
            End Get
        End Property

        Friend Overrides Function Box() As Double()
            ' This extent is an estimate from Style.Height and the text lengths; the host takes
            ' the extent from the symbol it actually draws.
            Dim x As Double = TipX
            Dim y As Double = TipY
            If Terminator IsNot Nothing Then Terminator.GetPoint(x, y)
            Dim h As Double = Style.Height
            Dim Longest As Integer = 0
            For Each t As String In {SamplingLength, RoughnessWidthCutOff, Requirements, ProductionMethod, MaximumRoughnessValue, MinimumRoughnessValue, MachiningAllowance}
                For Each l As String In t.Split(CChar(vbCr), CChar(vbLf))
                    Longest = Math.Max(Longest, l.Length)
                Next
            Next
            Return {x - h, y, x + 2 * h + Longest * 0.6 * h, y + 3 * h}
        End Function

        Friend Overrides Sub Shift(ByVal dX As Double, ByVal dY As Double)
            If Terminator IsNot Nothing Then
                Terminator.Move(0, 0, dX, dY)
            Else
                TipX += dX
                TipY += dY
            End If
        End Sub
    End Class

    Public Class Dimensions
        Inherits SheetList(Of Dimension)

        ''' <summary>A length dimension of a line: its value is the line's length.</summary>
        Public Function AddLength(ByVal Object1 As Object) As Dimension
            Dim Measured As Line2d = CType(Object1, Line2d)
            ' Value is copied once from the line's length and does not follow later SetStartPoint
            ' or SetEndPoint calls, whereas the host's dimension stays attached to its geometry.
            Return Place(New Dimension With {.Measured = Measured, .Value = Measured.Length})
        End Function
    End Class

    ''' <summary>
    ''' A dimension: its value in metres, its display type, and its tolerances and fit classes as
    ''' the texts the host shows.
    ''' </summary>
    Public Class Dimension
        Inherits SheetObject
        Friend Measured As Line2d

        Public Property Value As Double
        Public Property DisplayType As DimDispTypeConstants = DimDispTypeConstants.igDimDisplayTypeNominal
        Public Property PrimaryUpperTolerance As String = ""
        Public Property PrimaryLowerTolerance As String = ""
        Public Property HoleClassString As String = ""
        Public Property ShaftClassString As String = ""
        Public Property PrefixString As String = ""
        Public Property SuffixString As String = ""
        Public ReadOnly Property Style As New DimStyle

        Public Overrides ReadOnly Property Type As ObjectType
            Get
                Return ObjectType.igDimension
            End Get
        End Property

        Friend Overrides Function Box() As Double()
            ' The extent is only that of the measured line, without the dimension text and the
            ' extension lines that the host includes in a dimension's range.
            Return Measured.Box()
        End Function

        Friend Overrides Sub Shift(ByVal dX As Double, ByVal dY As Double)
            Measured.Move(0, 0, dX, dY)
        End Sub
    End Class

    Public Class Groups
        Inherits SheetList(Of Group)

        Public Function Add(Optional ByVal UserDefinedName As String = "") As Group
            Return Place(New Group With {.UserDefinedName = UserDefinedName})
        End Function
    End Class

    ''' <summary>A named group; Item and Count give its members, Range their common extent.</summary>
    Public Class Group
        Inherits SheetObject
        Public Property UserDefinedName As String = ""
        Public ReadOnly Property Members As New SEList(Of SheetObject)

        Public Overrides ReadOnly Property Type As ObjectType
            Get
                Return ObjectType.igGroup
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Members.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
            Get
                Return Members(Index)
            End Get
        End Property

        Public Sub AddToGroup(ByVal NumberOfObjects As Integer, ByVal Objects As Array)
            For i As Integer = 0 To NumberOfObjects - 1
                Dim Member As SheetObject = CType(Objects(i), SheetObject)
                If Member.Holder IsNot Nothing Then Member.Holder.Remove(Member)
                Member.Holder = Members.Items
                Members.Items.Add(Member)
            Next
        End Sub

        Friend Overrides Function Box() As Double()
            If Count = 0 Then Return {0, 0, 0, 0}
            Dim b As Double() = {Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue}
            For Each m As SheetObject In Members
                Dim mb As Double() = m.Box()
                b = {Math.Min(b(0), mb(0)), Math.Min(b(1), mb(1)), Math.Max(b(2), mb(2)), Math.Max(b(3), mb(3))}
            Next
            Return b
        End Function

        Friend Overrides Sub Shift(ByVal dX As Double, ByVal dY As Double)
            For Each m As SheetObject In Members
                If Not (TypeOf m Is SurfaceFinishSymbol AndAlso Members.Items.Contains(CType(m, SurfaceFinishSymbol).Terminator)) Then m.Shift(dX, dY)
            Next
        End Sub

        Public Overrides Sub Delete()
            For Each m As SheetObject In Members
                m.Delete()
            Next
            MyBase.Delete()
        End Sub
    End Class

End Namespace
