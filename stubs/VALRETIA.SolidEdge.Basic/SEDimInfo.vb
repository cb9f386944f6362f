' Stand-in for the maker's dimension readers VALRETIA.SolidEdge.Basic.SEDimInfo, SEDimTolInfo and
' SEDimTolInfoEx, which can't be had. Only the members that the parts call. Values are kept in
' metres and shown in millimetres with the decimals set in the shared members.
Imports SolidEdgeFrameworkSupport_VALRETIA

Namespace VALRETIA.SolidEdge.Basic

    ''' <summary>A dimension's value and its texts.</summary>
    Public Class SEDimInfo
        Public Shared Property ValueDecimals As Integer = 2
        Public Shared Property ShowTrailingZeros As Boolean = True

        ''' <summary>Value in metres.</summary>
        Public Property Value As Double
        ''' <summary>The value as the host shows it: prefix, value and suffix.</summary>
        Public Property DimValueDisplayed As String = ""

        Public ReadOnly Property DimValueString As String
            Get
                Return FormatMM(Value, ValueDecimals, False)
            End Get
        End Property

        ''' <summary>Metres shown in millimetres; with Signed a "+" before values above zero.</summary>
        Protected Shared Function FormatMM(ByVal Metres As Double, ByVal Decimals As Integer, ByVal Signed As Boolean) As String
            Dim Text As String = Math.Round(Metres * 1000, Decimals).ToString("F" & Decimals.ToString, CultureInfo.InvariantCulture)
            If Not ShowTrailingZeros AndAlso Text.Contains(".") Then Text = Text.TrimEnd("0"c).TrimEnd("."c)
            If Text.TrimStart("-"c).Trim("0"c, "."c) = "" Then Text = Text.TrimStart("-"c)
            If Signed AndAlso Math.Round(Metres * 1000, Decimals) > 0 Then Text = "+" & Text
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' A dimension's tolerances or fit class, with its deviations and limits. A class's deviations
    ''' come from the classes file SEClassesFile: lines "class;above mm;up to mm;upper µm;lower µm".
    ''' </summary>
    Public Class SEDimTolInfo
        Inherits SEDimInfo

        ''' <summary>Which class of a fit (hole/shaft, as "H7/g6") is read.</summary>
        Public Enum ToleranceClassReadMode
            HoleClass = 0
            ShaftClass = 1
        End Enum

        Public Shared Property SEClassesFile As String = ""
        ''' <summary>Tolerance texts with a unit ("10 µm", "0.01 mm") are read as well.</summary>
        Public Shared Property ProcessUnitTolerances As Boolean
        Public Shared Property ToleranceDecimals As Integer = 3
        Public Shared Property LimitDecimals As Integer = 3

        Public Property HasTolerance As Boolean
        Public Property HasClass As Boolean
        Public Property HasHoleShaftClass As Boolean
        Public Property [Class] As String = ""
        Public Property StyleName As String = ""
        ''' <summary>Deviations in metres; Nothing when not known.</summary>
        Public Property UpperTol As Double?
        Public Property LowerTol As Double?

        Public ReadOnly Property UpperTolString As String
            Get
                Return If(UpperTol.HasValue, FormatMM(UpperTol.Value, ToleranceDecimals, True), "")
            End Get
        End Property

        Public ReadOnly Property LowerTolString As String
            Get
                Return If(LowerTol.HasValue, FormatMM(LowerTol.Value, ToleranceDecimals, True), "")
            End Get
        End Property

        Public ReadOnly Property UpperLimitString As String
            Get
                Return If(UpperTol.HasValue, FormatMM(Value + UpperTol.Value, LimitDecimals, False), "")
            End Get
        End Property

        Public ReadOnly Property LowerLimitString As String
            Get
                Return If(LowerTol.HasValue, FormatMM(Value + LowerTol.Value, LimitDecimals, False), "")
            End Get
        End Property

        ''' <summary>A tolerance text in metres: millimetres, or with ProcessUnitTolerances a number and unit.</summary>
        Protected Shared Function ParseTolerance(ByVal Text As String) As Double?
            Dim T As String = Text.Trim.Replace(",", ".").Replace(" ", "")
            Dim Factor As Double = 0.001
            If ProcessUnitTolerances Then
                For Each U As KeyValuePair(Of String, Double) In {New KeyValuePair(Of String, Double)("µm", 0.000001),
                    New KeyValuePair(Of String, Double)("um", 0.000001), New KeyValuePair(Of String, Double)("mm", 0.001)}
                    If T.EndsWith(U.Key) Then
                        T = T.Substring(0, T.Length - U.Key.Length)
                        Factor = U.Value
                        Exit For
                    End If
                Next
            End If
            Dim Number As Double
            If Not Double.TryParse(T, NumberStyles.Float, CultureInfo.InvariantCulture, Number) Then Return Nothing
            Return Number * Factor
        End Function

        ''' <summary>Deviations of a class at a nominal size from SEClassesFile; False when not listed.</summary>
        Protected Function ReadClassDeviations(ByVal ClassName As String) As Boolean
            If Not File.Exists(SEClassesFile) Then Return False
            ' Rounded, so that a size computed as 50.00000000000001 falls in the band up to 50.
            Dim SizeMM As Double = Math.Round(Value * 1000, 6)
            For Each Line As String In File.ReadAllLines(SEClassesFile)
                Dim F() As String = Line.Split(";"c)
                If Line.StartsWith("#") Or F.Length < 5 Then Continue For
                If F(0).Trim <> ClassName Then Continue For
                If SizeMM > Val(F(1)) And SizeMM <= Val(F(2)) Then
                    UpperTol = Val(F(3)) / 1000000
                    LowerTol = Val(F(4)) / 1000000
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    ''' <summary>SEDimTolInfo read from a dimension on a sheet.</summary>
    Public Class SEDimTolInfoEx
        Inherits SEDimTolInfo

        ''' <param name="ReadClassFile">A class's deviations are read from SEClassesFile.</param>
        Public Sub New(ByVal ThisDim As Dimension, ByVal ReadClassFile As Boolean, ByVal ReadMode As ToleranceClassReadMode)
            Value = ThisDim.Value
            StyleName = ThisDim.Style.Name
            DimValueDisplayed = ThisDim.PrefixString & (Value * 1000).ToString("0.###", CultureInfo.InvariantCulture) & ThisDim.SuffixString
            Select Case ThisDim.DisplayType
                Case DimDispTypeConstants.igDimDisplayTypeTolerance, DimDispTypeConstants.igDimDisplayTypeLimits
                    UpperTol = ParseTolerance(ThisDim.PrimaryUpperTolerance)
                    LowerTol = ParseTolerance(ThisDim.PrimaryLowerTolerance)
                    HasTolerance = UpperTol.HasValue And LowerTol.HasValue
                Case DimDispTypeConstants.igDimDisplayTypeClassfit, DimDispTypeConstants.igDimDisplayTypeClassPlusMinus
                    HasHoleShaftClass = ThisDim.HoleClassString <> "" And ThisDim.ShaftClassString <> ""
                    If ReadMode = ToleranceClassReadMode.ShaftClass Or ThisDim.HoleClassString = "" Then
                        [Class] = ThisDim.ShaftClassString
                    Else
                        [Class] = ThisDim.HoleClassString
                    End If
                    HasClass = [Class] <> ""
                    If HasClass And ReadClassFile Then ReadClassDeviations([Class])
            End Select
        End Sub
    End Class

End Namespace
