' Holds the tool's global preferences as one object that a property grid can show and edit,
' grouped by the Category attributes, and that XML serialization can read and write under a fixed
' root element name. Each public property reads or writes one private field, and the field
' initializers supply the defaults, so a new instance already carries complete settings, including
' start positions for six paper sizes. UpgradeFromPreviousVersion fills an instance from an older
' ToolGlobalPreferences0 object and maps its separate per-size coordinates into the StartPos list.
' It then sets FilePrefsVersion to 1.
Imports System
Imports SolidEdgeConstants_VALRETIA
Imports VALRETIA.SETool.Base11
Imports System.ComponentModel
Imports System.Xml.Serialization


''' <summary> 
''' class to store preferences of the tool, keep the '<CategoryAttribute' clean so it will appear nicely in the VALRETIA tool 
'''   print out 
''' </summary> 
<CategoryAttribute("VALRETIAToolGlobalPreferences"), XmlRootAttribute("SymbColectionProperties1"),
DisplayName("Preferences"), DefaultProperty("DataSourceForGeneralData")>
Public Class ToolGlobalPreferences
    ''' <summary>
    ''' Starts at 0 from its field, and the DefaultValue(0) here matches that. Within this class,
    ''' only UpgradeFromPreviousVersion sets it to 1, as the mark that an instance was converted.
    ''' </summary>
    <Category("Class"),
    Description("Version of these preferences = 1, do NOT change"), DisplayName("FilePrefsVersion"), DefaultValue(0)>
    Public Property FilePrefsVersion() As Integer
        Get
            Return Me._FilePrefsVersion
        End Get
        Set(ByVal value As Integer)
            Me._FilePrefsVersion = value
        End Set
    End Property
    ''' Version of these preferences, default for Version 1 = 1, do NOT change 
    <Browsable(False)>
    Public ReadOnly Property ToolPrefsVersion() As Integer
        Get
            ' The property has only a getter, so XML serialization skips it. Nothing in the class
            ' assigns the field after its initializer, so it always reports 1, whatever a stored
            ' file holds.
            Return Me._ToolPrefsVersion
        End Get
    End Property

    ''' <summary>
    ''' The DefaultValue here and the field initializer both give Interactive. Change them together,
    ''' or the property grid will treat the real default as a changed value.
    ''' </summary>
    <Category("Main"),
    Description("Source for default and placeholder symbols"), DisplayName("DataSourceForGeneralData"), DefaultValue(GeneralDataSource.Interactive)>
    Public Property DataSourceForGeneralData() As GeneralDataSource
        Get
            Return Me._DataSourceForGeneralData
        End Get
        Set(ByVal value As GeneralDataSource)
            Me._DataSourceForGeneralData = value
        End Set
    End Property

    <Category("Main"),
    Description("Stop if no information can be found in 3D Model"), DisplayName("DataSourceStopAtModelError")>
    Public Property DataSourceStopAtModelError() As Boolean
        Get
            Return Me._DataSourceStopAtModelError
        End Get
        Set(ByVal value As Boolean)
            Me._DataSourceStopAtModelError = value
        End Set
    End Property

    <Category("Main"),
    Description("Allow drawings of assemblies"), DisplayName("AllowAssemblyDrawings")>
    Public Property AllowAssemblyDrawings() As Boolean
        Get
            Return Me._AllowAssemblyDrawings
        End Get
        Set(ByVal value As Boolean)
            Me._AllowAssemblyDrawings = value
        End Set
    End Property

    ''' <summary>
    ''' The description ties this name to the Model data source. Its default, "Surfaces", comes from
    ''' the field initializer further down.
    ''' </summary>
    <Category("Main"),
    Description("Name of 3D file property that defines the default symbol (source=model"), DisplayName("PropertyNameForDefaultSymbol")>
    Public Property PropertyNameForDefaultSymbol() As String
        Get
            Return Me._PropertyNameForDefaultSymbol
        End Get
        Set(ByVal value As String)
            Me._PropertyNameForDefaultSymbol = value
        End Set
    End Property

    <Category("Main"),
    Description("Name of 3D file property that defines the placeholder symbol (source=model)"), DisplayName("PropertyNameForPlaceholders")>
    Public Property PropertyNameForPlaceholders() As String
        Get
            Return Me._PropertyNameForPlaceholders
        End Get
        Set(ByVal value As String)
            Me._PropertyNameForPlaceholders = value
        End Set
    End Property

    ''' <summary>
    ''' The Editor attribute names the string collection editor by its assembly-qualified type name,
    ''' so the grid edits the list one string per line. An entry may hold two languages split by a
    ''' slash, as in the default "geschliffen/ground".
    ''' </summary>
    <Category("ValueLists"),
    Description("List of Production method values, can be dual language (lang1/lang2)"), Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor)),
    DisplayName("ListProductionMethod")>
    Public Property ListProductionMethod() As List(Of String)
        Get
            Return Me._ListProductionMethod
        End Get
        Set(ByVal value As List(Of String))
            Me._ListProductionMethod = value
        End Set
    End Property

    <Category("ValueLists"),
    Description("List of Surface roughness values (Ra, Rz, Nx ...)"), Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor)),
    DisplayName("ListSurfaceRoughness")>
    Public Property ListSurfaceRoughness() As List(Of String)
        Get
            Return Me._ListSurfaceRoughness
        End Get
        Set(ByVal value As List(Of String))
            Me._ListSurfaceRoughness = value
        End Set
    End Property

    <Category("ValueLists"),
    Description("List of Values for placeholder symbols, use for placeholders x,y,z... (list)"), Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor)),
    DisplayName("ListPlaceholderDefinitions")>
    Public Property ListPlaceholderDefinitions() As List(Of String)
        Get
            Return Me._ListPlaceholderDefinitions
        End Get
        Set(ByVal value As List(Of String))
            Me._ListPlaceholderDefinitions = value
        End Set
    End Property


    ''' <summary>
    ''' The description lets entries be regular expressions. For example, the default
    ''' "^manufact[uo]ring\s+allowance$" is anchored at both ends, so it matches only the whole text
    ''' "manufacturing allowance" or "manufactoring allowance", with any run of whitespace between
    ''' the two words.
    ''' </summary>
    <Category("Filter"),
    Description("Exclude list of symbols with this roughness, Regular Expressions can be used"), Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor)),
    DisplayName("ListSurfaceRoughnessExcludes")>
    Public Property ListSurfaceRoughnessExcludes() As List(Of String)
        Get
            Return Me._ListSurfaceRoughnessExcludes
        End Get
        Set(ByVal value As List(Of String))
            Me._ListSurfaceRoughnessExcludes = value
        End Set
    End Property

    <Category("Filter"),
    Description("Exclude symbols with this production method, Regular Expressions can be used"), Editor("System.Windows.Forms.Design.StringCollectionEditor,System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor)),
    DisplayName("ListProductionMethodExcludes")>
    Public Property ListProductionMethodExcludes() As List(Of String)
        Get
            Return Me._ListProductionMethodExcludes
        End Get
        Set(ByVal value As List(Of String))
            Me._ListProductionMethodExcludes = value
        End Set
    End Property

    <Category("Format"),
    Description("Name of group for symbol collection"), DisplayName("GroupName")>
    Public Property GroupName() As String
        Get
            Return Me._GroupName
        End Get
        Set(ByVal value As String)
            Me._GroupName = value
        End Set
    End Property
    <Category("Format"),
    Description("Show commas"), DisplayName("Do Commas")>
    Public Property DoCommas() As Boolean
        Get
            Return Me._DoCommas
        End Get
        Set(ByVal value As Boolean)
            Me._DoCommas = value
        End Set
    End Property

    ''' <summary>
    ''' Values are in metres, like Gap2 and TextSize. The default 0.001 is a 1 mm gap, and Gap2's
    ''' default of 0.0005 is 0.5 mm.
    ''' </summary>
    <Category("Format"),
    Description("Gap between 1st symbol and parenthesis (m)"), DisplayName("Gap 1")>
    Public Property Gap1() As Double
        Get
            Return Me._Gap1
        End Get
        Set(ByVal value As Double)
            Me._Gap1 = value
        End Set
    End Property

    <Category("Format"),
    Description("Gap between elements inside parentheses (m)"), DisplayName("Gap 2")>
    Public Property Gap2() As Double
        Get
            Return Me._Gap2
        End Get
        Set(ByVal value As Double)
            Me._Gap2 = value
        End Set
    End Property

    <Category("Format"),
    Description("Font to use in symbols"), DisplayName("Font")>
    Public Property Font() As String
        Get
            Return Me._Font
        End Get
        Set(ByVal value As String)
            Me._Font = value
        End Set
    End Property

    <Category("Format"),
    Description("Text height in symbols (m)"), DisplayName("TextSize")>
    Public Property TextSize() As Double
        Get
            Return Me._TextSize
        End Get
        Set(ByVal value As Double)
            Me._TextSize = value
        End Set
    End Property

    ''' <summary>
    ''' Each entry pairs one PaperSize with a start point in metres. The defaults cover A0 to A3
    ''' Wide plus A4 Wide and Tall, all at y = 0.1; A4 Tall starts at x = 0.0. Sizes without an
    ''' entry, such as A5, have no start position here.
    ''' </summary>
    <Category("Position"),
    DisplayName("Positions"), Description("List of start position per paper size of the sheet (Unit is m)")>
    Public Property StartPos() As List(Of PaperSizeStartPoint)
        Get
            Return Me._StartPos
        End Get
        Set(ByVal value As List(Of PaperSizeStartPoint))
            Me._StartPos = value
        End Set
    End Property
    ''' <summary>
    ''' Load preferences from previous version (ToolGlobalPreferences0) and convert to present version
    ''' </summary>
    Friend Sub UpgradeFromPreviousVersion(ByVal oldCon As ToolGlobalPreferences0)
        ' Copies every scalar and list setting one to one, so values from the old object replace
        ' the defaults from the field initializers.
        With oldCon
            Me.DataSourceForGeneralData = .DataSourceForGeneralData
            Me.DataSourceStopAtModelError = .DataSourceStopAtModelError
            Me.AllowAssemblyDrawings = .AllowAssemblyDrawings

            Me.ListProductionMethod = .ListProductionMethod
            Me.ListSurfaceRoughness = .ListSurfaceRoughness
            Me.ListSurfaceRoughnessExcludes = .ListSurfaceRoughnessExcludes
            Me.ListProductionMethodExcludes = .ListProductionMethodExcludes

            Me.ListPlaceholderDefinitions = .ListPlaceholderDefinitions
            Me.PropertyNameForDefaultSymbol = .PropertyNameForDefaultSymbol
            Me.PropertyNameForPlaceholders = .PropertyNameForPlaceholders
            Me.GroupName = .GroupName
            Me.DoCommas = .DoCommas
            Me.Gap1 = .Gap1
            Me.Gap2 = .Gap2
            Me.Font = .Font
            Me.TextSize = .TextSize

            Dim sp As PaperSizeStartPoint

            ' The old object keeps two A4 pairs: the _L pair maps to A4Wide and the _P pair to
            ' A4Tall. A3 to A0 each have a single pair, which goes to the Wide entry.
            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA4Wide)
            ' A lookup that returns Nothing skips that size. Such a size gains no new entry, and
            ' the old coordinates for it are dropped, while other sizes still convert.
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A4_L
                sp.StartY = .PosY_A4_L
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA4Tall)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A4_P
                sp.StartY = .PosY_A4_P
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA3Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A3
                sp.StartY = .PosY_A3
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA2Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A2
                sp.StartY = .PosY_A2
            End If

            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA1Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A1
                sp.StartY = .PosY_A1
            End If

            ' A0 is the last size mapped. After it, FilePrefsVersion is set to 1, so an instance
            ' counts as converted even if some sizes were skipped.
            sp = Me.StartPos.LookupByPaperSize(PaperSize.IsoA0Wide)
            If sp IsNot Nothing Then
                sp.StartX = .PosX_A0
                sp.StartY = .PosY_A0
            End If

            'mark file as converted
            Me.FilePrefsVersion = 1
        End With
    End Sub
    ''' <summary>
    ''' enumeration for selection of data source
    ''' </summary>
    Public Enum GeneralDataSource
        ''' <summary>
        ''' These members have no explicit values, so Interactive is 0 and Model is 1.
        ''' </summary>
        Interactive
        Model
    End Enum

    ''' <summary>
    ''' Each Wide member is one above its Tall counterpart, for example A4Wide 29 and A4Tall 28. So
    ''' Wide values are odd and Tall values even.
    ''' </summary>
    Public Enum PaperSize
        IsoA5Wide = 27
        IsoA4Wide = 29
        IsoA3Wide = 31
        IsoA2Wide = 33
        IsoA1Wide = 35
        IsoA0Wide = 37

        IsoA5Tall = 26
        IsoA4Tall = 28
        IsoA3Tall = 30
        IsoA2Tall = 32
        IsoA1Tall = 34
        IsoA0Tall = 36

        IsoB4Wide = 41
        IsoB5Wide = 39
        IsoC5Wide = 43
        IsoDLWide = 45
        IsoQuatroWide = 47

        IsoB4Tall = 40
        IsoB5Tall = 38
        IsoC5Tall = 42
        IsoDLTall = 44
        IsoQuatroTall = 46
    End Enum

    ''' <summary>
    ''' Has only the implicit parameterless constructor and public read/write properties. That is
    ''' what lets XML serialization and the object initializers in _StartPos create and fill its
    ''' instances.
    ''' </summary>
    Public Class PaperSizeStartPoint
        Public Property SizeName As PaperSize
        Public Property StartX() As Double
        Public Property StartY() As Double

        Public Overrides Function ToString() As String
            ' The name comes from the PaperSizeConstants enumeration, not from PaperSize. The text
            ' therefore shows that enumeration's member with the same number, or an empty name
            ' when it has none. The default A3Wide entry prints "x=0.21, y=0.1" after the name; a
            ' culture that uses a decimal comma prints "0,21".
            Return String.Format("{0}: x={1}, y={2}", [Enum].GetName(GetType(PaperSizeConstants), SizeName), StartX, StartY)
        End Function
    End Class

    ''' <summary>
    ''' Fixed at 1 for this class and exposed read-only through ToolPrefsVersion. This is what
    ''' separates it from FilePrefsVersion, which comes from the stored data.
    ''' </summary>
    Private _ToolPrefsVersion As Integer = 1
    Private _FilePrefsVersion As Integer = 0

    '== general settings
    Private _DataSourceForGeneralData As GeneralDataSource = GeneralDataSource.Interactive
    ''' <summary>
    ''' Both switches default to True, so unless a user changes them, runs stop on missing model
    ''' information and accept assembly drawings.
    ''' </summary>
    Private _DataSourceStopAtModelError As Boolean = True
    Private _AllowAssemblyDrawings As Boolean = True

    '== value lists for attributes
    Private _PropertyNameForDefaultSymbol As String = "Surfaces"
    Private _PropertyNameForPlaceholders As String = "GeneralSymbol"
    ''' <summary>
    ''' Defaults for the editable value lists. Roughness entries use a comma as the decimal mark, as
    ''' in "Ra 0,8", while placeholder entries such as "(x)Ra6.3" use a dot.
    ''' </summary>
    Private _ListProductionMethod As New List(Of String) From {"geschliffen/ground", "hohnen", "poliert"}
    Private _ListSurfaceRoughness As New List(Of String) From {"Ra 0,8", "Ra 1,6", "Ra 3,2", "Ra 6,3", "Ra 12,5"}
    Private _ListPlaceholderDefinitions As New List(Of String) From {"Rz10", "(x)Ra6.3"}
    ''' <summary>
    ''' The first two entries contain no regular expression metacharacters, so as patterns they
    ''' match that text anywhere in a value. The third is anchored and must match the whole value.
    ''' </summary>
    Private _ListSurfaceRoughnessExcludes As New List(Of String) From {"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"}
    Private _ListProductionMethodExcludes As New List(Of String) From {"Lackiert"}

    ''' <summary>
    ''' Default name for the group that holds the symbol collection.
    ''' </summary>
    Private _GroupName As String = "Oberflaechensymbole"
    '== detailed format settings
    Private _DoCommas As Boolean = False
    ''' <summary>
    ''' Gap1, Gap2 and TextSize are in metres, so these defaults are 1 mm, 0.5 mm and 2.5 mm.
    ''' </summary>
    Private _Gap1 As Double = 0.001
    Private _Gap2 As Double = 0.0005

    Private _Font As String = "Arial"
    ''' <summary>
    ''' Default text height of 2.5 mm, in the same metre units as the gaps and start positions.
    ''' </summary>
    Private _TextSize As Double = 0.0025

    '== now the positions for AC 220 that does not have them on symbol level
    Private _StartPos As List(Of PaperSizeStartPoint) = New List(Of PaperSizeStartPoint) From {
        New PaperSizeStartPoint With {.SizeName = PaperSize.IsoA0Wide, .StartX = 0.979, .StartY = 0.1},
        New PaperSizeStartPoint With {.SizeName = PaperSize.IsoA1Wide, .StartX = 0.631, .StartY = 0.1},
        New PaperSizeStartPoint With {.SizeName = PaperSize.IsoA2Wide, .StartX = 0.384, .StartY = 0.1},
        New PaperSizeStartPoint With {.SizeName = PaperSize.IsoA3Wide, .StartX = 0.21, .StartY = 0.1},
        New PaperSizeStartPoint With {.SizeName = PaperSize.IsoA4Wide, .StartX = 0.087, .StartY = 0.1},
        New PaperSizeStartPoint With {.SizeName = PaperSize.IsoA4Tall, .StartX = 0.0, .StartY = 0.1}}
End Class
