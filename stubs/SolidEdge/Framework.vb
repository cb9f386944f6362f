' Stand-in for the Solid Edge host (framework part): a plain in-memory application, its documents,
' properties, attribute sets, units, highlight sets and commands. Not a CAD system. All lengths are
' in metres, as the host keeps them.
Imports SolidEdgeConstants_VALRETIA

Namespace SolidEdgeFramework_VALRETIA

    Public Enum DocumentTypeConstants
        igPartDocument = 1
        igDraftDocument = 2
        igAssemblyDocument = 3
        igSheetMetalDocument = 4
        igUnknownDocument = 5
    End Enum

    Public Enum ApplicationGlobalConstants
        seApplicationGlobalHighlightColor = 1
    End Enum

    ''' <summary>
    ''' A 1-based collection as the host's are: Item takes an index or, where the items have names, a
    ''' name.
    ''' </summary>
    Public Class SEList(Of T)
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                If TypeOf Index Is String Then
                    For Each x As T In Items
                        If String.Equals(KeyOf(x), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return x
                    Next
                    Throw New ArgumentException("No item named " & CStr(Index))
                End If
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        Friend Overridable Function KeyOf(ByVal x As T) As String
            Return Nothing
        End Function

        Friend Function Has(ByVal Name As String) As Boolean
            Return Items.Exists(Function(x) String.Equals(KeyOf(x), Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function Keep(Of U As T)(ByVal x As U) As U
            Items.Add(x)
            Return x
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToList.GetEnumerator
        End Function
    End Class

    Public Class Application
        Private ReadOnly _Params As New Dictionary(Of Integer, Object) From {
            {ApplicationGlobalConstants.seApplicationGlobalHighlightColor, RGB(255, 128, 0)}}
        Private _Active As SolidEdgeDocument

        Public ReadOnly Property Documents As New Documents(Me)
        ''' <summary>
        ''' Fixed text here, whereas the host reports the version that is actually installed.
        ''' </summary>
        Public Property Version As String = "219.00.00.000"
        Public Property StatusBar As String = ""
        Public Property ScreenUpdating As Boolean = True
        Public Property WindowState As Integer = SolidEdgeConstant_VALRETIA.seWindowState.seWindowStateNormal
        Public Property hWnd As Integer

        ''' <summary>The document last added or activated; Nothing when none is open.</summary>
        Public Property ActiveDocument As Object
            Get
                Return _Active
            End Get
            Set(value As Object)
                _Active = CType(value, SolidEdgeDocument)
            End Set
        End Property

        Public ReadOnly Property ActiveDocumentType As DocumentTypeConstants
            Get
                If _Active Is Nothing Then Return DocumentTypeConstants.igUnknownDocument
                Return _Active.Type
            End Get
        End Property

        ''' <summary>Reads a global parameter; one never set gives an empty text.</summary>
        Public Sub GetGlobalParameter(ByVal Parameter As ApplicationGlobalConstants, ByRef Value As Object)
            If Not _Params.TryGetValue(Parameter, Value) Then Value = ""
        End Sub

        Public Sub SetGlobalParameter(ByVal Parameter As ApplicationGlobalConstants, ByVal Value As Object)
            _Params(Parameter) = Value
        End Sub

        Private ReadOnly _Commands As New List(Of Command)

        Public Function CreateCommand(ByVal CmdType As SolidEdgeConstant_VALRETIA.seCommandType) As Command
            _Commands.Add(New Command(CmdType))
            Return _Commands.Last
        End Function

        ''' <summary>The host's idle time: each command not done yet gets its Idle event.</summary>
        Public Sub DoIdle()
            ' Idle fires here only when a caller runs DoIdle; the host raises Idle by itself
            ' during its own idle time.
            _Commands.RemoveAll(Function(c) c.Done)
            For Each c As Command In _Commands.ToList
                c.RaiseIdle()
            Next
        End Sub
    End Class

    Public Class Documents
        Inherits SEList(Of SolidEdgeDocument)
        Private ReadOnly _App As Application

        Friend Sub New(ByVal App As Application)
            _App = App
        End Sub

        ''' <summary>
        ''' Adds a new document of the kind the ProgID names ("SolidEdge.DraftDocument",
        ''' "SolidEdge.PartDocument", ...) and makes it the active one.
        ''' </summary>
        Public Function Add(Optional ByVal ProgID As String = "SolidEdge.DraftDocument") As Object
            Dim NewDoc As SolidEdgeDocument
            ' Only the draft, part and assembly ProgIDs are accepted here; a sheet metal document,
            ' which the host can create, throws ArgumentException instead.
            Select Case ProgID.ToLower
                Case "solidedge.draftdocument"
                    NewDoc = New SolidEdgeDraft_VALRETIA.DraftDocument(_App)
                Case "solidedge.partdocument"
                    NewDoc = New SolidEdgePart_VALRETIA.PartDocument(_App)
                Case "solidedge.assemblydocument"
                    NewDoc = New SolidEdgeDocument(_App, DocumentTypeConstants.igAssemblyDocument)
                Case Else
                    Throw New ArgumentException("Unknown document kind " & ProgID)
            End Select
            NewDoc.Name = "Document" & (Count + 1).ToString
            Keep(NewDoc)
            _App.ActiveDocument = NewDoc
            Return NewDoc
        End Function
    End Class

    Public Class SolidEdgeDocument
        Private ReadOnly _Type As DocumentTypeConstants

        Friend Sub New(ByVal App As Application, ByVal DocType As DocumentTypeConstants)
            Application = App
            _Type = DocType
            UnitsOfMeasure = New UnitsOfMeasure
        End Sub

        Public ReadOnly Property Application As Application
        Public Property Name As String = ""
        Public Property FullName As String = ""
        Public ReadOnly Property Properties As New PropertySets
        Public ReadOnly Property HighlightSets As New HighlightSets
        Public ReadOnly Property SelectSet As New SelectSet
        Public ReadOnly Property UnitsOfMeasure As UnitsOfMeasure

        Public ReadOnly Property Type As DocumentTypeConstants
            Get
                Return _Type
            End Get
        End Property
    End Class

    ''' <summary>The document's property sets; the custom set is named "Custom".</summary>
    Public Class PropertySets
        Inherits SEList(Of Properties)

        Friend Sub New()
            For Each SetName As String In {"SummaryInformation", "Custom"}
                Keep(New Properties With {.Name = SetName})
            Next
        End Sub

        Friend Overrides Function KeyOf(ByVal x As Properties) As String
            Return x.Name
        End Function
    End Class

    Public Class Properties
        Inherits SEList(Of [Property])
        Public Property Name As String

        Public Function Add(ByVal Name As String, ByVal Value As Object) As [Property]
            If Has(Name) Then Throw New ArgumentException("Property exists: " & Name)
            Return Keep(New [Property] With {.Name = Name, .Value = Value})
        End Function

        Friend Overrides Function KeyOf(ByVal x As [Property]) As String
            Return x.Name
        End Function
    End Class

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class AttributeSets
        Inherits SEList(Of AttributeSet)

        Public Function Add(ByVal Name As String) As AttributeSet
            If Has(Name) Then Throw New ArgumentException("Attribute set exists: " & Name)
            Return Keep(New AttributeSet With {.SetName = Name})
        End Function

        Friend Overrides Function KeyOf(ByVal x As AttributeSet) As String
            Return x.SetName
        End Function
    End Class

    Public Class AttributeSet
        Inherits SEList(Of Attribute)
        Public Property SetName As String

        Public Function Add(ByVal Name As String, ByVal AttrType As AttributeTypeConstants) As Attribute
            If Has(Name) Then Throw New ArgumentException("Attribute exists: " & Name)
            Return Keep(New Attribute With {.Name = Name, .Type = AttrType})
        End Function

        Public Function IsAttributePresent(ByVal Name As String) As Boolean
            Return Has(Name)
        End Function

        Public Sub Remove(ByVal Name As String)
            Items.Remove(Item(Name))
        End Sub

        Friend Overrides Function KeyOf(ByVal x As Attribute) As String
            Return x.Name
        End Function
    End Class

    Public Class Attribute
        Public Property Name As String
        Public Property Type As AttributeTypeConstants
        Public Property Value As Object
    End Class

    ''' <summary>
    ''' Units used to show and read lengths. Units holds the length readout: 0 inch, 15 m, 16 cm,
    ''' 17 mm. Values given to FormatUnit and returned by ParseUnit are in metres.
    ''' </summary>
    Public Class UnitsOfMeasure
        Inherits SEList(Of UnitOfMeasure)

        Friend Sub New()
            For Each t As UnitTypeConstants In [Enum].GetValues(GetType(UnitTypeConstants))
                Keep(New UnitOfMeasure With {.Type = t, .Units = If(t = UnitTypeConstants.igUnitDistance, 17, 0)})
            Next
        End Sub

        Default Public Shadows ReadOnly Property Item(ByVal UnitType As Object) As UnitOfMeasure
            Get
                Return Items.First(Function(u) u.Type = CInt(UnitType))
            End Get
        End Property

        Private Shared Function Unit(ByVal Readout As Integer, ByRef Abbr As String) As Double
            ' Only inch, metre, centimetre and millimetre readouts are known here, and any other
            ' readout throws; the host also formats and reads other length units such as feet.
            Select Case Readout
                Case 0 : Abbr = "in" : Return 0.0254
                Case 15 : Abbr = "m" : Return 1
                Case 16 : Abbr = "cm" : Return 0.01
                Case 17 : Abbr = "mm" : Return 0.001
            End Select
            Throw New ArgumentException("Unsupported length unit " & Readout)
        End Function

        Public Function FormatUnit(ByVal UnitType As UnitTypeConstants, ByVal Value As Double) As Object
            ' Unit types other than distance come back as the bare invariant number, without the
            ' conversion and unit text the host applies to them.
            If UnitType <> UnitTypeConstants.igUnitDistance Then Return Value.ToString(CultureInfo.InvariantCulture)
            Dim Abbr As String = ""
            Dim Factor As Double = Unit(Item(UnitType).Units, Abbr)
            Return (Value / Factor).ToString("0.###", CultureInfo.InvariantCulture) & " " & Abbr
        End Function

        ''' <summary>Reads "297", "297 mm" or "29.7cm"; a number without a unit is in the current unit.</summary>
        Public Function ParseUnit(ByVal UnitType As UnitTypeConstants, ByVal Text As String) As Object
            Dim m = Text.Trim.ToLower.Replace(",", ".")
            ' As in FormatUnit, a type other than distance is read as a plain number, with none of
            ' the host's unit handling for that type.
            If UnitType <> UnitTypeConstants.igUnitDistance Then Return Double.Parse(m, CultureInfo.InvariantCulture)
            Dim Abbr As String = ""
            Dim Factor As Double = Unit(Item(UnitType).Units, Abbr)
            For Each r As Integer In {17, 16, 0, 15}
                Dim a As String = ""
                Dim f As Double = Unit(r, a)
                If m.EndsWith(a) Then
                    m = m.Substring(0, m.Length - a.Length)
                    Factor = f
                    Exit For
                End If
            Next
            Return Double.Parse(m.Trim, NumberStyles.Float, CultureInfo.InvariantCulture) * Factor
        End Function
    End Class

    Public Class UnitOfMeasure
        Public Property Type As UnitTypeConstants
        Public Property Units As Integer
    End Class

    Public Class HighlightSets
        Inherits SEList(Of HighlightSet)

        Public Function Add() As HighlightSet
            Return Keep(New HighlightSet With {.Parent = Me})
        End Function
    End Class

    ''' <summary>Objects shown highlighted; Draw shows what it holds, and DrawnItems reads that back.</summary>
    Public Class HighlightSet
        Inherits SEList(Of Object)
        Friend Parent As HighlightSets
        Public Property Color As Integer
        Public ReadOnly Property DrawnItems As New List(Of Object)

        Public Sub AddItem(ByVal Item As Object)
            Items.Add(Item)
        End Sub

        Public Sub RemoveAll()
            Items.Clear()
        End Sub

        Public Sub Draw()
            ' Nothing is shown on screen here: Draw only copies the members into DrawnItems,
            ' whereas the host draws the highlight in its windows.
            DrawnItems.Clear()
            DrawnItems.AddRange(Items)
        End Sub

        Public Sub Delete()
            Parent.Items.Remove(Me)
        End Sub
    End Class

    Public Class SelectSet
        Inherits SEList(Of Object)

        Public Sub RemoveAll()
            Items.Clear()
        End Sub
    End Class

    ''' <summary>A located object as the host hands it over: the object and its occurrence path.</summary>
    Public Class Reference
        Public Property [Object] As Object
        Public Property Parent As Object

        Public ReadOnly Property Type As ObjectType
            Get
                Return ObjectType.igReference
            End Get
        End Property

        Public Property Occurrences As New List(Of Object)

        Public Sub GetOccurrencesInPath(ByRef TopOccurrence As Object, ByRef Count As Integer, ByRef Reserved As Integer, ByRef Path As Array)
            Count = Occurrences.Count
            Path = Occurrences.ToArray
            TopOccurrence = If(Count > 0, Occurrences(0), Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' A host command. Start activates it; setting Done terminates it.
    ''' </summary>
    Public Class Command
        Public Event Activate()
        Public Event Deactivate()
        Public Event Terminate()
        Public Event Idle(ByVal lCount As Integer, ByRef pbMore As Boolean)
        Public Event KeyPress(ByRef KeyAscii As Short)

        Private _Done As Boolean

        Friend Sub New(ByVal CmdType As SolidEdgeConstant_VALRETIA.seCommandType)
            Type = CmdType
        End Sub

        Public ReadOnly Property Type As SolidEdgeConstant_VALRETIA.seCommandType
        Public ReadOnly Property Mouse As New Mouse

        Public Sub Start()
            RaiseEvent Activate()
        End Sub

        Friend Sub RaiseIdle()
            Dim More As Boolean
            ' Whatever a handler sets in pbMore has no effect here, whereas in the host it asks
            ' for further idle calls.
            RaiseEvent Idle(0, More)
        End Sub

        Public Property Done As Boolean
            Get
                Return _Done
            End Get
            Set(value As Boolean)
                If value And Not _Done Then
                    _Done = True
                    RaiseEvent Terminate()
                End If
            End Set
        End Property
    End Class

    Public Class Mouse
        ''' <summary>
        ''' Nothing here ever raises MouseClick; in the host it fires when the user clicks in a
        ''' window while the command runs.
        ''' </summary>
        Public Event MouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
    End Class

End Namespace
