' Stand-in for the Solid Edge host (draft documents): sections with their sheets, a working sheet
' with its background sheet, sheet setup, the sheet's 2D collections and attribute sets, and the
' links to 3D models with the linked model's document.
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Namespace SolidEdgeDraft_VALRETIA

    Public Enum SheetSectionTypeConstants
        igWorkingSection = 0
        igBackgroundSection = 1
    End Enum

    Public Enum ModelLinkTypeConstants
        igPartModel = 1
        igAssemblyModel = 2
    End Enum

    ''' <summary>
    ''' A new draft holds the working sheet "Sheet1" (ISO A3 wide) with the background sheet
    ''' "Background1" shown behind it.
    ''' </summary>
    Public Class DraftDocument
        Inherits SolidEdgeDocument
        Private _ActiveSheet As Sheet

        Friend Sub New(ByVal App As Application)
            MyBase.New(App, DocumentTypeConstants.igDraftDocument)
            Sections = New Sections(Me)
            Dim Back As Sheet = Sections.BackgroundSection.Sheets.AddSheet("Background1")
            _ActiveSheet = Sheets.AddSheet("Sheet1")
            _ActiveSheet.Background = Back
        End Sub

        Public ReadOnly Property Sections As Sections
        Public ReadOnly Property ModelLinks As New ModelLinks(Me)

        ''' <summary>The working sheets.</summary>
        Public ReadOnly Property Sheets As Sheets
            Get
                Return Sections.WorkingSection.Sheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Sheet
            Get
                Return _ActiveSheet
            End Get
        End Property

        Friend Sub SetActive(ByVal s As Sheet)
            _ActiveSheet = s
        End Sub
    End Class

    Public Class Sections
        Inherits SEList(Of Section)

        Friend Sub New(ByVal Doc As DraftDocument)
            Keep(New Section(Doc, SheetSectionTypeConstants.igWorkingSection))
            Keep(New Section(Doc, SheetSectionTypeConstants.igBackgroundSection))
        End Sub

        Public ReadOnly Property WorkingSection As Section
            Get
                Return Items(0)
            End Get
        End Property

        Public ReadOnly Property BackgroundSection As Section
            Get
                Return Items(1)
            End Get
        End Property
    End Class

    Public Class Section
        Friend Sub New(ByVal Doc As DraftDocument, ByVal SectionType As SheetSectionTypeConstants)
            Type = SectionType
            Sheets = New Sheets(Doc, Me)
        End Sub

        Public ReadOnly Property Type As SheetSectionTypeConstants
        Public ReadOnly Property Sheets As Sheets
    End Class

    Public Class Sheets
        Inherits SEList(Of Sheet)
        Private ReadOnly _Doc As DraftDocument
        Private ReadOnly _Section As Section

        Friend Sub New(ByVal Doc As DraftDocument, ByVal SheetSection As Section)
            _Doc = Doc
            _Section = SheetSection
        End Sub

        Public Function AddSheet(Optional ByVal Name As String = "") As Sheet
            If Name = "" Then Name = If(_Section.Type = SheetSectionTypeConstants.igWorkingSection, "Sheet", "Background") & (Count + 1).ToString
            Return Keep(New Sheet(_Doc, _Section, Name))
        End Function

        Friend Overrides Function KeyOf(ByVal x As Sheet) As String
            Return x.Name
        End Function
    End Class

    Public Class Sheet
        Private ReadOnly _Doc As DraftDocument

        Friend Sub New(ByVal Doc As DraftDocument, ByVal SheetSection As Section, ByVal SheetName As String)
            _Doc = Doc
            Section = SheetSection
            Name = SheetName
            TextBoxes = New TextBoxes With {.Sheet = Me}
            Points2d = New Points2d With {.Sheet = Me}
            Lines2d = New Lines2d With {.Sheet = Me}
            SurfaceFinishSymbols = New SurfaceFinishSymbols With {.Sheet = Me}
            Dimensions = New Dimensions With {.Sheet = Me}
            Groups = New Groups With {.Sheet = Me}
        End Sub

        Public Property Name As String
        Public ReadOnly Property Section As Section
        Public ReadOnly Property SheetSetup As New SheetSetup
        Public ReadOnly Property AttributeSets As New AttributeSets
        Public ReadOnly Property TextBoxes As TextBoxes
        Public ReadOnly Property Points2d As Points2d
        Public ReadOnly Property Lines2d As Lines2d
        Public ReadOnly Property SurfaceFinishSymbols As SurfaceFinishSymbols
        Public ReadOnly Property Dimensions As Dimensions
        Public ReadOnly Property Groups As Groups
        ''' <summary>The background sheet shown behind this one (Nothing for none).</summary>
        Public Property Background As Sheet
        Public Property BackgroundVisible As Boolean = True

        Public ReadOnly Property Application As Application
            Get
                Return _Doc.Application
            End Get
        End Property

        Public Function IsAttributeSetPresent(ByVal Name As String) As Boolean
            Return AttributeSets.Has(Name)
        End Function

        Public Sub Activate()
            If Section.Type = SheetSectionTypeConstants.igWorkingSection Then _Doc.SetActive(Me)
        End Sub
    End Class

    ''' <summary>Paper size and sheet size: an ISO size sets width and height (metres) to match.</summary>
    Public Class SheetSetup
        Private _Size As PaperSizeConstants = PaperSizeConstants.igIsoA3Wide

        Public Property SheetWidth As Double = 0.42
        Public Property SheetHeight As Double = 0.297

        Public Property SheetSizeOption As PaperSizeConstants
            Get
                Return _Size
            End Get
            Set(value As PaperSizeConstants)
                _Size = value
                Dim n As Integer = value - PaperSizeConstants.igIsoA5Tall
                ' For the ISO B5, C5, DL and Quatro sizes (n above 11) and for the custom size,
                ' this stub leaves the width and height as they were.
                If n >= 0 And n <= 11 Then
                    ' ISO A5 to A0 in mm; each size's long side is the next size's short side.
                    Dim Sides As Double() = {148, 210, 297, 420, 594, 841, 1189}
                    SheetWidth = Sides(n \ 2 + n Mod 2) / 1000
                    SheetHeight = Sides(n \ 2 + 1 - n Mod 2) / 1000
                End If
            End Set
        End Property
    End Class

    Public Class ModelLinks
        Inherits SEList(Of ModelLink)
        Private ReadOnly _Doc As DraftDocument

        Friend Sub New(ByVal Doc As DraftDocument)
            _Doc = Doc
        End Sub

        ''' <summary>Links a model file; an .asm file is an assembly, anything else a part.</summary>
        Public Function Add(ByVal FileName As String) As ModelLink
            ' This stub never opens or checks the file, so a path that does not exist still gives
            ' a link and a new document. The host loads the file and fails when it is missing.
            Dim IsAsm As Boolean = FileName.ToLower.EndsWith(".asm")
            Dim Model As SolidEdgeDocument
            If IsAsm Then
                Model = New SolidEdgeDocument(_Doc.Application, DocumentTypeConstants.igAssemblyDocument)
            Else
                Model = New SolidEdgePart_VALRETIA.PartDocument(_Doc.Application)
            End If
            Model.FullName = FileName
            Model.Name = IO.Path.GetFileName(FileName)
            Return Keep(New ModelLink With {.FileName = FileName, .ModelDocument = Model,
                        .ModelType = If(IsAsm, ModelLinkTypeConstants.igAssemblyModel, ModelLinkTypeConstants.igPartModel)})
        End Function
    End Class

    Public Class ModelLink
        Public Property FileName As String
        Public Property ModelType As ModelLinkTypeConstants
        Public Property ModelDocument As Object
    End Class

End Namespace
