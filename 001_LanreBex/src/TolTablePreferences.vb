''' <summary>
''' Settings of the tolerance table: global preferences of the tool, and the copy of them kept on a
''' sheet (attribute set "PBUSETools", attribute "TolTableAttr"). Lengths are in metres.
''' </summary>
<CategoryAttribute("VALRETIAToolGlobalPreferences"), XmlRootAttribute("TolTableProperties1"),
DisplayName("Preferences"), DefaultProperty("TabellenForm")>
Public Class TolTablePreferences
    ''' <summary>
    ''' Name of the attribute set on the sheet. GetAttribute, SavePasTabAttributes and
    ''' ClearPasTabAttributes all find the set by this name, so renaming it hides settings already
    ''' saved on sheets.
    ''' </summary>
    Private Const ATTR_LIST_NAME As String = "PBUSETools"
    Private Const ATTR_NAME_TOL_TAB As String = "TolTableAttr"

    ''' <summary>
    ''' Written to the XML, unlike ToolPrefsVersion. A file without this element reads as 0, and
    ''' UpgradeFromPreviousVersion sets it to 1 once version 0 values are carried over.
    ''' </summary>
    <Category("Class"), Description("Version of these preferences = 1, do NOT change"), DefaultValue(0)>
    Public Property FilePrefsVersion As Integer = 0
    ''' Version of these preferences, default for Version 1 = 1, do NOT change
    <Browsable(False), XmlIgnore>
    Public ReadOnly Property ToolPrefsVersion() As Integer
        Get
            ' Fixed for this class and kept out of the file by XmlIgnore, so only FilePrefsVersion
            ' tells which version a file was written in.
            Return 1
        End Get
    End Property

    <Category("Table")> Public Property TabellenForm As TableForm = TableForm.TolerancesLimits
    <Category("Table")> Public Property Filter As DimFilterConstants = DimFilterConstants.TolerancesAndClasses
    <Category("Table")> Public Property SortAscending As Boolean = True
    <Category("Table")> Public Property UseSEValueDisplay As Boolean = False
    <Category("Table")> Public Property ColumnHeaderAtTop As Boolean = True
    <Category("Table")> Public Property AllowTableMove As Boolean = True
    <Category("Table")> Public Property TableLayerNames As String = "TolTable"
    <Category("Table")> Public Property TableGroupNames As String = "TolTable"
    <Category("Decimals")> Public Property RundenMass As Integer = 2
    <Category("Decimals")> Public Property RundenToleranz As Integer = 3
    <Category("Decimals")> Public Property RundenGrenze As Integer = 3

    ''' <summary>
    ''' AutoDock reads RightB as the distance from the sheet's right edge and BottomR as the dock
    ''' height when the sheet shows no background lines.
    ''' </summary>
    <Category("Position")> Public Property SelectPos As TablePosition = TablePosition.TopRight
    <Category("Position")> Public Property AutoAlign As Boolean = False
    ''' <summary>
    ''' Offsets are in metres: 0.01 places the table 10 mm from the sheet edge.
    ''' </summary>
    <Category("Position")> Public Property LeftB As Double = 0.01
    <Category("Position")> Public Property BottomL As Double = 0.01
    <Category("Position")> Public Property LeftT As Double = 0.01
    <Category("Position")> Public Property TopL As Double = 0.01
    <Category("Position")> Public Property TopR As Double = 0.01
    <Category("Position")> Public Property RightT As Double = 0.01
    <Category("Position")> Public Property RightB As Double = 0.01
    <Category("Position")> Public Property BottomR As Double = 0.01

    ''' <summary>
    ''' Column widths in metres: 0.025 gives a 25 mm column.
    ''' </summary>
    <Category("Columns")> Public Property BreiteMass As Double = 0.025
    <Category("Columns")> Public Property BreiteAbmass As Double = 0.018
    <Category("Columns")> Public Property BreiteHoechstmass As Double = 0.02
    <Category("Columns")> Public Property BreiteMindestmass As Double = 0.02
    <Category("Columns")> Public Property BreiteGrenzmass As Double = 0.02
    <Category("Columns")> Public Property HAlignMass As SETextHzAlignment = SETextHzAlignment.TextHzAlignLeft
    <Category("Columns")> Public Property HAlignAbmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignRight
    <Category("Columns")> Public Property HAlignHoechstmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignRight
    <Category("Columns")> Public Property HAlignMindestmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignRight
    <Category("Columns")> Public Property HAlignGrenzmass As SETextHzAlignment = SETextHzAlignment.TextHzAlignRight

    ''' <summary>
    ''' AutoDock's TopRight and TopLeft cases start at DockY + TableHeight - CellHeight. For
    ''' example, a dock at 0.05 and a table 0.03 high give a start Y of 0.05 + 0.03 - 0.006 = 0.074.
    ''' </summary>
    <Category("Format")> Public Property CellHeight As Double = 0.006
    <Category("Format")> Public Property RandOffset As Double = 0.0005
    <Category("Format")> Public Property LineWidth As Double = 0.00025
    <Category("Format")> Public Property LineColor As String = "Black"
    <Category("Format")> Public Property Schriftart As String = "Arial"
    <Category("Format")> Public Property Schriftgrad As Double = 0.0035
    <Category("Format")> Public Property Schriftfarbe As String = "Black"

    <Category("Language"), Description("Language of the first header line, e.g. en-US")>
    Public Property PrimaryLanguage As String = "en-US"
    <Category("Language"), Description("Language of the second header line; ""all"" with DoMultiLanguage")>
    Public Property SecondLanguageRow As String = ""
    <Category("Language"), Description("Size of the second header line against the first")>
    Public Property SecondLanguageScale As Double = 0.7
    <Category("Language"), Description("Second header line in all SecondaryLanguages")>
    Public Property DoMultiLanguage As Boolean = False
    <Category("Language"), Description("Comma separated languages for DoMultiLanguage")>
    Public Property SecondaryLanguages As String = ""

    ''' <summary>
    ''' MemberwiseClone copies every property value. All of them are numbers, Booleans, enums or
    ''' strings, so changing the copy leaves the original as it was.
    ''' </summary>
    Public Function ShallowCopy() As TolTablePreferences
        Return CType(Me.MemberwiseClone(), TolTablePreferences)
    End Function

    ''' <summary>
    ''' Load preferences from previous version (TolTablePreferences0) and convert to present version
    ''' </summary>
    Friend Sub UpgradeFromPreviousVersion(ByVal oldCon As TolTablePreferences0)
        ' Only the values listed here carry over. Every other property (columns, format,
        ' UseSEValueDisplay, AutoAlign, the other language settings) keeps whatever this instance
        ' already holds.
        With oldCon
            Me.TabellenForm = .TabellenForm
            Me.Filter = .Filter
            Me.SortAscending = .SortAscending
            Me.SelectPos = .SelectPos
            Me.TableLayerNames = .TableLayerNames
            Me.TableGroupNames = .TableGroupNames
            Me.RundenMass = .RundenMass
            Me.RundenToleranz = .RundenToleranz
            Me.RundenGrenze = .RundenGrenze
            Me.CellHeight = .CellHeight
            Me.Schriftart = .Schriftart
            Me.Schriftgrad = .Schriftgrad
            ' Version 0 kept one offset from each edge for all four corners.
            Me.LeftB = .OffsetX
            Me.LeftT = .OffsetX
            Me.RightT = .OffsetX
            Me.RightB = .OffsetX
            ' For example, version 0 OffsetX 0.02 and OffsetY 0.015 give LeftB, LeftT, RightT and
            ' RightB 0.02, and BottomL, BottomR, TopL and TopR 0.015.
            Me.BottomL = .OffsetY
            Me.BottomR = .OffsetY
            Me.TopL = .OffsetY
            Me.TopR = .OffsetY
            ' Version 0 had one second language, so DoMultiLanguage and SecondaryLanguages keep
            ' this instance's values.
            Me.SecondLanguageRow = .SecondLanguage
            'mark file as converted
            Me.FilePrefsVersion = 1
        End With
    End Sub

#Region "Settings kept on a sheet"

    ''' <summary>
    ''' Gives Nothing when the sheet lacks the set or the attribute in it. The presence checks come
    ''' before each Item call, so callers only have to test for Nothing.
    ''' </summary>
    Private Shared Function GetAttribute(ThisSheet As SolidEdgeDraft_VALRETIA.Sheet) As SolidEdgeFramework_VALRETIA.Attribute
        If Not ThisSheet.IsAttributeSetPresent(ATTR_LIST_NAME) Then Return Nothing
        Dim ThisSet As SolidEdgeFramework_VALRETIA.AttributeSet = ThisSheet.AttributeSets.Item(ATTR_LIST_NAME)
        If Not ThisSet.IsAttributePresent(ATTR_NAME_TOL_TAB) Then Return Nothing
        Return ThisSet.Item(ATTR_NAME_TOL_TAB)
    End Function

    ''' <summary>
    ''' Tells only that the attribute exists, not that its text can be read; ReadPasTabAttributes
    ''' may still return Nothing for the same sheet.
    ''' </summary>
    Public Shared Function HasPasTabAttributes(ThisSheet As SolidEdgeDraft_VALRETIA.Sheet) As Boolean
        Return GetAttribute(ThisSheet) IsNot Nothing
    End Function

    ''' <summary>
    ''' The settings kept on the sheet, or Nothing when there are none or they cannot be read.
    ''' </summary>
    Public Shared Function ReadPasTabAttributes(ThisSheet As SolidEdgeDraft_VALRETIA.Sheet) As TolTablePreferences
        Dim ThisAttr As SolidEdgeFramework_VALRETIA.Attribute = GetAttribute(ThisSheet)
        If ThisAttr Is Nothing Then Return Nothing
        Try
            ' The text must carry the root TolTableProperties1 that SavePasTabAttributes writes.
            ' Anything else, or text that is not XML, ends in the Catch and returns Nothing, just
            ' as a missing attribute does.
            Using Reader As New StringReader(CStr(ThisAttr.Value))
                Return CType(New XmlSerializer(GetType(TolTablePreferences)).Deserialize(Reader), TolTablePreferences)
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The set and the attribute are created only when missing, so saving twice overwrites the same
    ''' attribute instead of adding a second one.
    ''' </summary>
    Public Shared Sub SavePasTabAttributes(ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, Prefs As TolTablePreferences)
        Dim Writer As New StringWriter
        Call New XmlSerializer(GetType(TolTablePreferences)).Serialize(Writer, Prefs)
        Dim ThisAttr As SolidEdgeFramework_VALRETIA.Attribute = GetAttribute(ThisSheet)
        If ThisAttr Is Nothing Then
            Dim ThisSet As SolidEdgeFramework_VALRETIA.AttributeSet
            If ThisSheet.IsAttributeSetPresent(ATTR_LIST_NAME) Then
                ThisSet = ThisSheet.AttributeSets.Item(ATTR_LIST_NAME)
            Else
                ThisSet = ThisSheet.AttributeSets.Add(ATTR_LIST_NAME)
            End If
            ' The attribute is created as a Unicode string, since its value is the serialized XML
            ' text.
            ThisAttr = ThisSet.Add(ATTR_NAME_TOL_TAB, SolidEdgeConstants_VALRETIA.AttributeTypeConstants.seStringUnicode)
        End If
        ThisAttr.Value = Writer.ToString()
    End Sub

    ''' <summary>
    ''' Removes only the attribute; the set stays on the sheet, and later saves reuse it through the
    ''' IsAttributeSetPresent branch.
    ''' </summary>
    Public Shared Sub ClearPasTabAttributes(ThisSheet As SolidEdgeDraft_VALRETIA.Sheet)
        If HasPasTabAttributes(ThisSheet) Then
            ThisSheet.AttributeSets.Item(ATTR_LIST_NAME).Remove(ATTR_NAME_TOL_TAB)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Columns shown: Tolerances = value and deviations; Limits = value and both limits in one
    ''' cell; UpperLower = value, upper and lower limit in own columns.
    ''' </summary>
    Public Enum TableForm
        ''' <summary>
        ''' XmlSerializer writes enum members by name, so renaming a member makes files and sheets
        ''' saved with the old name unreadable.
        ''' </summary>
        Tolerances
        Limits
        TolerancesLimits
        ToleranceUpperLower
        UpperLower
    End Enum

    ''' <summary>
    ''' Corner of the sheet the table is placed at.
    ''' </summary>
    Public Enum TablePosition
        ''' <summary>
        ''' AutoDock starts right corners at FrameRight and left ones at FrameRight - TableWidth,
        ''' bottom corners at DockY and top ones higher. For example, a frame right of 0.41 and a
        ''' width of 0.1 give a left X of 0.31.
        ''' </summary>
        TopLeft
        TopRight
        BottomLeft
        BottomRight
    End Enum

    ''' <summary>
    ''' Which dimensions are listed: with tolerances, with classes (fits) or both.
    ''' </summary>
    Public Enum DimFilterConstants
        ''' <summary>
        ''' The default, TolerancesAndClasses, lists both kinds of dimensions.
        ''' </summary>
        OnlyTolerances
        OnlyClasses
        TolerancesAndClasses
    End Enum

    ''' <summary>
    ''' Same numbers as SE_Table.ETextHAlign.
    ''' </summary>
    Public Enum SETextHzAlignment
        ''' <summary>
        ''' Order must match SE_Table.ETextHAlign, which gives Left 0, Center 1 and Right 2;
        ''' inserting or moving a member shifts the numbers passed on.
        ''' </summary>
        TextHzAlignLeft
        TextHzAlignCenter
        TextHzAlignRight
    End Enum
End Class
