' Stand-in for the Solid Edge host (constants, part and geometry): the enum constants the tools
' name, and the few part and geometry types their signatures use.

Namespace SolidEdgeConstants_VALRETIA

    Public Enum UnitTypeConstants
        igUnitDistance = 1
        igUnitAngle = 2
    End Enum

    Public Enum AttributeTypeConstants
        seByte = 16
        seInteger = 2
        seLong = 3
        seSingle = 4
        seDouble = 5
        seStringANSI = 8
        seStringUnicode = 64
        seBoolean = 11
    End Enum

    ''' <summary>Types 1 to 3 without text, 4 to 6 the same three with text (as the dialog picks them).</summary>
    Public Enum DimSurfTextureSymTypeConstants
        igDimSurfaceTexureBasic = 1
        igDimSurfaceTextureRemovalRequired = 2
        igDimSurfaceTexureRemovalProhibited = 3
        igDimSurfaceTextureNonDisplaySymbol = 7
        igDimSurfaceTextureOldSymbol = 8
    End Enum

    Public Enum DimSurfTextureLaySymTypeConstants
        igDimSurfTextureIsBlank = 0
    End Enum

    ''' <summary>
    ''' Only the custom size and the ISO sizes exist here. The host's enum also lists non-ISO paper
    ''' sizes.
    ''' </summary>
    Public Enum PaperSizeConstants
        igCustomSheetSize = -2
        igIsoA5Tall = 26
        igIsoA5Wide = 27
        igIsoA4Tall = 28
        igIsoA4Wide = 29
        igIsoA3Tall = 30
        igIsoA3Wide = 31
        igIsoA2Tall = 32
        igIsoA2Wide = 33
        igIsoA1Tall = 34
        igIsoA1Wide = 35
        igIsoA0Tall = 36
        igIsoA0Wide = 37
        igIsoB5Tall = 38
        igIsoB5Wide = 39
        igIsoB4Tall = 40
        igIsoB4Wide = 41
        igIsoC5Tall = 42
        igIsoC5Wide = 43
        igIsoDLTall = 44
        igIsoDLWide = 45
        igIsoQuatroTall = 46
        igIsoQuatroWide = 47
    End Enum

    ''' <summary>The value each object gives as its Type.</summary>
    Public Enum ObjectType
        igReference = &HD22C9AD0
        igPart = &H8FF2DD03
        igDimension = &H1D1928C0
        igSurfaceFinishTexture = &H5C273090
        igTextBox = &H777A6860
        igLine2d = &H2D4E13C0
        igPoint2d = &H98F8BC10
        igGroup = &HDA02A6D0
    End Enum

    Public Enum GNTTypePropertyConstants
        igCircle = 167551105
    End Enum

End Namespace

Namespace SolidEdgeConstant_VALRETIA

    Public Enum seCommandType
        seCMDTransient = 0
        seCMDPersistent = 1
    End Enum

    Public Enum seWindowState
        seWindowStateNormal = 0
        seWindowStateMinimized = 1
        seWindowStateMaximized = 2
    End Enum

End Namespace

Namespace SolidEdgePart_VALRETIA

    Public Class PartDocument
        Inherits SolidEdgeFramework_VALRETIA.SolidEdgeDocument

        Friend Sub New(ByVal App As SolidEdgeFramework_VALRETIA.Application)
            MyBase.New(App, SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument)
        End Sub
    End Class

    Public Class CoordinateSystem
        Public Property Name As String = ""
    End Class

End Namespace

Namespace SolidEdgeGeometry_VALRETIA

    Public Class Edge
        Public Property Geometry As Object
    End Class

End Namespace
