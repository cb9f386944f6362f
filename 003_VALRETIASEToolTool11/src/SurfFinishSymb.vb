' Holds one surface finish symbol as plain values, either copied from a Solid Edge symbol by
' ReadValues or parsed from option text by GetSymbolFromString, which GetSymbolsForPlaceholders
' runs for each entry of a list of placeholder definitions. ReadValues also decides whether a
' drawn symbol is a placeholder and normalizes its roughness text through GetRoughnessFromString.
' Key, ToString and the = operator identify a symbol by the same type and text fields, and only
' after a ReadValues run that finished. CompareTo orders symbols by roughness measure type and
' value.
Imports System.Text.RegularExpressions
Imports System.Globalization

Public Class SurfFinishSymb
    Implements IComparable

    ''' <summary>
    ''' Set only at the end of a ReadValues run that raised no error; until then Key is empty and =
    ''' returns False. GetSymbolFromString does not set it, so symbols built only from text keep an
    ''' empty Key.
    ''' </summary>
    Private _ValidSymbol As Boolean = False
    Private _isPlaceholder As Boolean = False

    ''' <summary>
    ''' A single lower-case letter linking a symbol to a placeholder definition, "?" for a
    ''' one-character requirement that is not a lower-case letter, or empty.
    ''' </summary>
    Private _PlaceholderKey As String
    Private _SurfaceFinishSymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTexureBasic
    Private _SurfaceLaySymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants = SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants.igDimSurfTextureIsBlank
    Private _IsCompact As Boolean

    ''' <summary>
    ''' ReadValues checks for placeholders, and CompareTo compares, only while this is 4; any other
    ''' value makes CompareTo throw NotImplementedException.
    ''' </summary>
    Private _ISOVersion As Integer = 4

    ''' <summary>
    ''' Holds the measure name found by GetRoughnessFromString, such as "Ra" or "Rzmax", or the
    ''' whole text when parsing failed; CompareTo orders by it.
    ''' </summary>
    Private _RoughnessMeasureType As String
    ''' <summary>
    ''' Numeric roughness parsed from the text, with the unit left to the caller; 0 when nothing
    ''' could be parsed.
    ''' </summary>
    Private _RoughnessValue As Double
    ''' <summary>
    ''' After parsing, holds the normalized roughness text and, for text input, an optional second
    ''' line joined with vbCr.
    ''' </summary>
    Private _SamplingLength As String = ""
    Private _RoughnessWidthCutOff As String = ""
    Private _ProductionMethod As String = ""
    Private _MaximumRoughnessValue As String = ""
    Private _MinimumRoughnessValue As String = ""
    Private _MachiningAllowance As String = ""

    Public Property PlaceholderKey() As String
        Get
            Return _PlaceholderKey
        End Get
        Set(ByVal value As String)
            _PlaceholderKey = value
        End Set
    End Property
    Public Property SurfaceFinishSymbol() As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants
        Get
            Return _SurfaceFinishSymbol
        End Get
        Set(ByVal value As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
            _SurfaceFinishSymbol = value
        End Set
    End Property
    Public Property SurfaceLaySymbol() As SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants
        Get
            Return _SurfaceLaySymbol
        End Get
        Set(ByVal value As SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants)
            _SurfaceLaySymbol = value
        End Set
    End Property

    Public Property IsCompact() As Boolean
        Get
            Return _IsCompact
        End Get
        Set(ByVal value As Boolean)
            _IsCompact = value
        End Set
    End Property

    Public Property ISOVersion() As Integer
        Get
            Return _ISOVersion
        End Get
        Set(ByVal value As Integer)
            _ISOVersion = value
        End Set
    End Property

    Public Property RoughnessMeasureType() As String
        Get
            Return _RoughnessMeasureType
        End Get
        Set(ByVal value As String)
            _RoughnessMeasureType = value
        End Set
    End Property

    Public Property RoughnessValue() As Double
        Get
            Return _RoughnessValue
        End Get
        Set(ByVal value As Double)
            _RoughnessValue = value
        End Set
    End Property

    Property SamplingLength() As String
        Get
            Return _SamplingLength
        End Get
        Set(ByVal value As String)
            _SamplingLength = value
        End Set
    End Property

    Property RoughnessWidthCutOff() As String
        Get
            Return _RoughnessWidthCutOff
        End Get
        Set(ByVal value As String)
            _RoughnessWidthCutOff = value
        End Set
    End Property

    Property ProductionMethod() As String
        Get
            Return _ProductionMethod
        End Get
        Set(ByVal value As String)
            _ProductionMethod = value
        End Set
    End Property

    Property MaximumRoughnessValue() As String
        Get
            Return _MaximumRoughnessValue
        End Get
        Set(ByVal value As String)
            _MaximumRoughnessValue = value
        End Set
    End Property
    Property MinimumRoughnessValue() As String
        Get
            Return _MinimumRoughnessValue
        End Get
        Set(ByVal value As String)
            _MinimumRoughnessValue = value
        End Set
    End Property
    Property MachiningAllowance() As String
        Get
            Return _MachiningAllowance
        End Get
        Set(ByVal value As String)
            _MachiningAllowance = value
        End Set
    End Property

    ''' <summary>
    ''' Joins the symbol type and lay as integers with the text fields, in a fixed order and with no
    ''' separators. For example, a type that converts to 1, method "milled", a lay that converts to
    ''' 0 and sampling "Ra 3,2", with the rest empty, give "1milled0Ra 3,2". RoughnessValue, the
    ''' measure type, IsCompact and PlaceholderKey are not part of it, so symbols that differ only
    ''' there count as duplicates in getSymbols.
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            If _ValidSymbol Then
                Return CInt(SurfaceFinishSymbol).ToString & _ProductionMethod & _MaximumRoughnessValue &
                    _MinimumRoughnessValue & _MachiningAllowance & CInt(_SurfaceLaySymbol).ToString &
                    _RoughnessWidthCutOff & _SamplingLength
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property IsPlaceholder() As Boolean
        Get
            Return _isPlaceholder
        End Get
    End Property

    ''' <summary>
    ''' Compares the same eight fields that make up Key. The result is True only if both symbols
    ''' finished ReadValues, so any unread symbol compares unequal, even to itself.
    ''' </summary>
    Public Shared Operator =(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        If val1._ValidSymbol And Val2._ValidSymbol Then
            If val1._SurfaceFinishSymbol = Val2._SurfaceFinishSymbol AndAlso
                val1._ProductionMethod = Val2._ProductionMethod AndAlso
                val1._SamplingLength = Val2._SamplingLength AndAlso
                val1._RoughnessWidthCutOff = Val2._RoughnessWidthCutOff AndAlso
                val1._SurfaceLaySymbol = Val2._SurfaceLaySymbol AndAlso
                val1._MachiningAllowance = Val2._MachiningAllowance AndAlso
                val1._MaximumRoughnessValue = Val2._MaximumRoughnessValue AndAlso
                val1._MinimumRoughnessValue = Val2._MinimumRoughnessValue Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Operator
    Public Shared Operator <>(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        Return Not (val1 = Val2)
    End Operator
    Public Shared Operator >(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        Throw New NotImplementedException
    End Operator
    Public Shared Operator <(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        Throw New NotImplementedException
    End Operator

    ''' <summary>
    ''' Returns Key, so an unread symbol prints as an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Key
    End Function

    ''' <summary>
    ''' Copies the COM symbol's values. String properties that come back Nothing leave the current
    ''' field value, which is empty for a new object. Any exception is swallowed and leaves
    ''' _ValidSymbol False, with the fields read so far kept.
    ''' </summary>
    Public Sub ReadValues(ByVal SESymbol As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbol)
        Dim SymbolDefinition As String = ""

        Try
            With SESymbol
                _SurfaceFinishSymbol = .SurfaceFinishSymbol
                _SurfaceLaySymbol = .SurfaceLaySymbol
                If Not .SamplingLength Is Nothing Then _SamplingLength = .SamplingLength
                If Not .RoughnessWidthCutOff Is Nothing Then _RoughnessWidthCutOff = .RoughnessWidthCutOff
                If Not .ProductionMethod Is Nothing Then _ProductionMethod = .ProductionMethod
                If Not .MaximumRoughnessValue Is Nothing Then _MaximumRoughnessValue = .MaximumRoughnessValue
                If Not .MinimumRoughnessValue Is Nothing Then _MinimumRoughnessValue = .MinimumRoughnessValue
                If Not .Requirements Is Nothing Then SymbolDefinition = .Requirements
                _PlaceholderKey = ""
                _isPlaceholder = False
                ' A basic or removal-prohibited symbol with all five text fields empty is a
                ' placeholder with an empty key. A non-display symbol with no method and no limit
                ' values is a placeholder only when its trimmed requirement text is one lower-case
                ' letter.
                If _ISOVersion = 4 Then
                    If _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTexureBasic _
                        Or _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTexureRemovalProhibited _
                        Then
                        If _SamplingLength = String.Empty And
                            _RoughnessWidthCutOff = String.Empty And
                            _ProductionMethod = String.Empty And
                            _MaximumRoughnessValue = String.Empty And
                            _MinimumRoughnessValue = String.Empty Then
                            _isPlaceholder = True
                        End If
                    ElseIf _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureNonDisplaySymbol Then
                        If _ProductionMethod = String.Empty And
                            _MaximumRoughnessValue = String.Empty And
                            _MinimumRoughnessValue = String.Empty Then
                            ' Requirement " b " gives key "b" and a placeholder. "B" or "3" gives
                            ' key "?" and no placeholder. Empty text or two or more characters
                            ' leave the key empty and no placeholder.
                            If SymbolDefinition.Trim.Length = 1 Then
                                Dim temp As Char
                                temp = SESymbol.Requirements.Trim.Substring(0, 1)
                                If Char.IsLower(temp) And Char.IsLetter(temp) Then
                                    _PlaceholderKey = temp.ToString()
                                    _isPlaceholder = True
                                Else
                                    _PlaceholderKey = "?"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The machining allowance is read after the placeholder test, so it never affects
                ' placeholder detection.
                If Not .MachiningAllowance Is Nothing Then _MachiningAllowance = .MachiningAllowance
                IsCompact = .CompressSymbolSize
            End With
            ' A cut-off value alone is moved into the sampling-length field so that later parsing
            ' and the exclusion patterns find the roughness in one place. For example, cut-off "Ra
            ' 3,2" with no sampling length moves across and the cut-off becomes empty.
            If _RoughnessWidthCutOff <> "" And _SamplingLength = "" Then
                _SamplingLength = _RoughnessWidthCutOff
                _RoughnessWidthCutOff = ""
            End If
            Dim temp2 As String = ""
            ' Recognized roughness text is rewritten as name, one space, value: "Rz6,3" becomes
            ' "Rz 6,3" with type "Rz" and value 6.3. Unrecognized text stays unchanged, and the
            ' measure type becomes that same text with value 0.
            If GetRoughnessFromString(_SamplingLength, _RoughnessMeasureType, temp2, _RoughnessValue) Then
                _SamplingLength = _RoughnessMeasureType & " " & temp2
            End If
            _ValidSymbol = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Parses option text into this symbol. Every field except the sampling text and the symbol
    ''' type is reset first. Each path below sets those two, except that an id with no matching case
    ''' keeps the previous symbol type.
    ''' </summary>
    Public Sub GetSymbolFromString(ByVal SymbolText As String)
        Dim Tail As String = ""
        Dim first As String = ""
        Dim symbid As Integer
        _MaximumRoughnessValue = ""
        _MinimumRoughnessValue = ""
        _MachiningAllowance = ""
        _RoughnessWidthCutOff = ""
        _ProductionMethod = ""
        _SurfaceLaySymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants.igDimSurfTextureIsBlank
        _RoughnessMeasureType = ""
        _RoughnessValue = 0

        ' A leading id in parentheses picks the symbol type, and the rest reads "roughness[/second
        ' line];method[/more lines]". For example, "(1)Ra 3,2/Rz 12;milled/ground" gives
        ' removal-required, type "Ra", value 3.2, sampling "Ra  3,2" plus vbCr "Rz 12", and method
        ' "milled" vbCr "ground".
        symbid = GetSymbolIdFromString(SymbolText, Tail)
        If symbid > 0 Then
            Select Case symbid
                Case 1
                    _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureRemovalRequired
                Case 2
                    _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureNonDisplaySymbol
                Case 3
                    _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureOldSymbol
            End Select
            ' Split always returns at least one element, so args(0) and temp(0) exist even for an
            ' empty tail.
            Dim args As String() = Tail.Split(";")
            If args.Count > 0 Then
                Dim temp As String() = args(0).Split("/")
                If temp.Length > 0 Then
                    Dim sTemp As Double
                    ' Tail is reused as the out parameter for the measure name, so afterwards it
                    ' no longer holds the remaining text. This form puts two spaces between name
                    ' and value, unlike the single space written by ReadValues, so the two forms
                    ' of the same roughness differ in SamplingLength and Key.
                    If GetRoughnessFromString(temp(0), Tail, first, sTemp) Then
                        _RoughnessMeasureType = Tail
                        _RoughnessValue = sTemp
                        _SamplingLength = Tail & "  " & first
                    Else
                        _SamplingLength = temp(0)
                    End If
                End If
                If temp.Length > 1 Then
                    _SamplingLength &= vbCr & temp(1)
                End If
            End If
            If args.Count > 1 Then
                _ProductionMethod = args(1).Replace("/", vbCr)
            End If
        Else
            ' The fixed phrase is compared case-insensitively. The symbol is the removal-prohibited
            ' one, which also marks a surface left as the previous production made it, and gets no
            ' roughness or method text.
            If SymbolText.ToLower = "previous production state" Then
                _SamplingLength = ""
                _ProductionMethod = ""
                _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTexureRemovalProhibited
            Else
                Dim args As String()
                Dim sTemp As Double

                _SurfaceFinishSymbol = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants.igDimSurfaceTextureOldSymbol
                ' Without an id the text is split on single spaces and only the first two parts
                ' are used, so the roughness must not contain a space. "Ra3,2 milled" gives
                ' sampling "Ra  3,2" and method "milled", while "Ra 3,2 milled" gives sampling
                ' "Ra" and method "3,2".
                args = SymbolText.Split(" ")
                If GetRoughnessFromString(args(0), Tail, first, sTemp) Then
                    _RoughnessMeasureType = Tail
                    _RoughnessValue = sTemp
                    _SamplingLength = Tail & "  " & first
                Else
                    _SamplingLength = args(0)
                End If
                If args.Length > 1 Then
                    _ProductionMethod = args(1).Replace("/", vbCr)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a Nothing list and an empty list when no entry has text; entries are
    ''' trimmed and blank ones skipped. Each entry may start with a placeholder letter in
    ''' parentheses followed by the symbol text, so "(a)(1)Ra 3,2" yields key "a" and a
    ''' removal-required Ra 3.2 symbol.
    ''' </summary>
    Public Shared Function GetSymbolsForPlaceholders(ByVal PlaceholderTexts As List(Of String)) As List(Of SurfFinishSymb)
        Dim newsymbols As New List(Of SurfFinishSymb)

        If PlaceholderTexts Is Nothing Then
            Return Nothing
        Else
            For Each ph As String In PlaceholderTexts
                ph = ph.Trim
                If Not String.IsNullOrEmpty(ph) Then
                    Dim newsymbol As New SurfFinishSymb
                    Dim newplaceholder As String
                    Dim rest As String = ""
                    ' get placeholder from beginning
                    newplaceholder = newsymbol.GetSymbolPlaceholderFromString(ph, rest)
                    ' get symbol from string
                    newsymbol.GetSymbolFromString(rest)
                    ' add placeholder
                    newsymbol.PlaceholderKey = newplaceholder
                    newsymbols.Add(newsymbol)
                End If
            Next
            Return newsymbols
        End If
    End Function

    ''' <summary>
    ''' Reads an options string and returns placeholder key if any.
    ''' Removes the beginning of a symbol string that represents a placeholder
    ''' </summary>
    ''' <param name="InpString">string to be scanned, details about a symbol, ISO 1302-2002</param>
    ''' <param name="OutRemaining">string with the rest after the scanned part has been cut from the beginning</param>
    ''' <returns>placeholder reference, a single letter or empty</returns>
    ''' <remarks></remarks>
    Private Function GetSymbolPlaceholderFromString(ByVal InpString As String, ByRef OutRemaining As String) As String
        ' Matches only "()", "( )" or one lower-case letter in parentheses at the very start.
        ' "(A)" or "(ab)" does not match, so the whole string is left for parsing and the key is
        ' empty. "( )" gives an empty key after trimming, but its three characters are still
        ' removed.
        Dim pattern As String = "^\(([a-z ]?)\)"
        Dim result As Match = Regex.Match(InpString, pattern)
        If result.Success Then
            OutRemaining = InpString.Substring(result.Groups(0).Length)
            Return result.Groups(1).Value.Trim
        Else
            OutRemaining = InpString
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads a string in format like 'Ra 3,2' or 'Rz0,05'. 
    ''' </summary>
    ''' <param name="RString">string to be interpreted</param>
    ''' <param name="RName">formal measure of roughness, i.e Ra or Rz, recognized are the strings Ra, Rz, N, each optionally followed by max</param>
    ''' <param name="RValueString">value part of the string as found</param>
    ''' <param name="RValue">numeric value representing roughness, unit has to be known by caller</param>
    ''' <returns>TRUE if RString could be parsed, else FALSE</returns>
    ''' <remarks></remarks>
    Private Function GetRoughnessFromString(ByVal RString As String, ByRef RName As String, ByRef RValueString As String, ByRef RValue As Double) As Boolean
        ' Anchored at the start and case-sensitive; the value needs at least one digit and may use
        ' a comma or a dot as decimal mark. For example, "Rzmax 12,5" gives name "Rzmax", value
        ' text "12,5", and value 12.5, parsed with the invariant culture after the comma is
        ' replaced. When nothing matches, the name is set to the whole input, which callers store
        ' as the measure type.
        Dim pattern As String = "^(Ra|Rz|N)(max)?(\s*[0-9]+[,.]?[0-9]*)"
        Dim result As Match = Regex.Match(RString, pattern)
        If result.Success Then
            ' name
            RName = result.Groups(1).Value & result.Groups(2).Value
            ' value
            RValueString = result.Groups(3).Value.Trim
            Dim newValue As Double
            Dim curCult As CultureInfo = CultureInfo.InvariantCulture
            If Double.TryParse(result.Groups(3).Value.Replace(",", "."), NumberStyles.Number, curCult, newValue) Then
                RValue = newValue
                Return True
            Else
                RValue = 0
                Return False
            End If
        Else
            RValue = 0
            RValueString = ""
            RName = RString
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads an options string from parameter, returns symbol id if any.
    ''' Id is given in braces, beginning from the argument string start.
    ''' Removes the beginning of a symbol string that represents symbol id
    ''' </summary>
    ''' <param name="InpString">string to be scanned, details about a symbol, ISO 1302-2002</param>
    ''' <param name="OutRemaining">string with the rest after the scanned part has been cut from the beginning</param>
    ''' <returns>symbol id built from the digits 1 ... 3, -1 if none</returns>
    ''' <remarks></remarks>
    Private Function GetSymbolIdFromString(ByVal InpString As String, ByRef OutRemaining As String) As Integer
        ' One or more of the digits 1 to 3 are read as one number: "(2)" gives 2 and "(13)" gives
        ' 13, which callers treat as a positive id with no matching symbol type. Anything else
        ' returns -1 and leaves the input unchanged.
        Dim pattern As String = "^\(([123]+)\)"
        Dim result As Match = Regex.Match(InpString, pattern)
        If result.Success Then
            OutRemaining = InpString.Substring(result.Groups(0).Length)
            Return CInt(result.Groups(1).Value)
        Else
            OutRemaining = InpString
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Orders Ra symbols before Rz symbols before all others, by value within Ra and within Rz, and
    ''' the rest by culture-sensitive comparison of SamplingLength. For example, Ra 6.3 against Rz
    ''' 1.6 returns -1 because the type decides first. "Ramax" and "Rzmax" fall into the rest group.
    ''' Only this object's ISO version is checked.
    ''' </summary>
    Public Overloads Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is SurfFinishSymb Then
            If _ISOVersion = 4 Then
                Dim ThisSymbol As SurfFinishSymb = DirectCast(obj, SurfFinishSymb)

                If Me.RoughnessMeasureType.Equals("Ra") Then
                    If ThisSymbol.RoughnessMeasureType.Equals("Ra") Then
                        If Me.RoughnessValue > ThisSymbol.RoughnessValue Then
                            Return 1
                        ElseIf Me.RoughnessValue < ThisSymbol.RoughnessValue Then
                            Return -1
                        Else
                            Return 0
                        End If
                    Else
                        Return -1
                    End If
                ElseIf Me.RoughnessMeasureType.Equals("Rz") Then
                    If ThisSymbol.RoughnessMeasureType.Equals("Ra") Then
                        Return 1
                    ElseIf ThisSymbol.RoughnessMeasureType.Equals("Rz") Then
                        If Me.RoughnessValue > ThisSymbol.RoughnessValue Then
                            Return 1
                        ElseIf Me.RoughnessValue < ThisSymbol.RoughnessValue Then
                            Return -1
                        Else
                            Return 0
                        End If
                    Else
                        Return -1
                    End If
                Else
                    If ThisSymbol.RoughnessMeasureType.Equals("Ra") Or ThisSymbol.RoughnessMeasureType.Equals("Rz") Then
                        Return 1
                    Else
                        Return String.Compare(Me.SamplingLength, ThisSymbol.SamplingLength)
                    End If
                End If
            Else
                Throw New System.NotImplementedException
            End If
        Else
            Throw New InvalidCastException("Object has wrong type, SurfFinishSymb expected")
        End If
    End Function
End Class
