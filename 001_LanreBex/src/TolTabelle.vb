' Builds, redraws and deletes a tolerance table on the active draft sheet, and stores the table's
' settings on the sheet or on its background sheet. InitObjects must run first: it caches the
' active draft, its active sheet and its units collection, switches the distance unit for the
' session, and checks whether a table already exists. ReleaseObjects later restores the unit and
' clears the cached sheet. Drawing runs in PasTab_Zeichnen, which gathers dimensions with
' GetDimData, configures SETable with PrepareTable, sets the start point according to
' PositionOption, fills the rows and draws. SETable is assigned outside this module, and the sheet
' methods do nothing while _CurrentSheet is Nothing.
Imports System
Imports System.Collections.Generic
Imports LanreBex.TolTabelle
Imports System.Windows.Forms
Imports VALRETIA.Framework.Text
Imports VALRETIA.SolidEdge.Basic

Module TolTabelle
    ''' <summary>
    ''' Distance unit read in InitObjects and written back in ReleaseObjects; it stays 0 until
    ''' InitObjects has run.
    ''' </summary>
    Private _UOMOriginalUnit As Integer = 0
    ''' <summary>
    ''' Active document captured by InitObjects; used only to reach its units collection and its
    ''' active sheet.
    ''' </summary>
    Private _CurrentDraft As SolidEdgeDraft_VALRETIA.DraftDocument
    ''' <summary>
    ''' Sheet that every drawing, measuring and attribute method works on. It is Nothing before
    ''' InitObjects and after ReleaseObjects, and most methods then skip their work.
    ''' </summary>
    Private _CurrentSheet As SolidEdgeDraft_VALRETIA.Sheet
    ''' <summary>
    ''' Units collection whose distance unit is switched for the session; FormatLength and
    ''' ParseLength also format and parse through it, and fall back when it is Nothing.
    ''' </summary>
    Private _UOMmm As SolidEdgeFramework_VALRETIA.UnitsOfMeasure
    ''' <summary>
    ''' Table object shared by all methods here. It is assigned elsewhere; InitObjects configures it
    ''' only if it is already set, while Delete_PasTab, PasTab_Zeichnen and GetDraftInfo use it
    ''' directly.
    ''' </summary>
    Public SETable As SE_Table

    ''' <summary>
    ''' Set by the table lookup in InitObjects and GetDraftInfo and set True after drawing; cleared
    ''' by Delete_PasTab and ReleaseObjects. RefreshTable redraws only while it is True.
    ''' </summary>
    Public IsTableOnSheet As Boolean = False
    ''' <summary>
    ''' True when the working sheet holds stored table settings; set by the read, save and draw
    ''' methods and cleared by the clear and delete methods.
    ''' </summary>
    Public FoundSheetOptions As Boolean = False
    ''' <summary>
    ''' Name of the working sheet from the last GetSavedPassTabAttributes call on a working-section
    ''' sheet; other sections leave it unchanged.
    ''' </summary>
    Public SheetName As String = ""
    ''' <summary>
    ''' True when the visible background sheet holds stored table settings, whether or not the
    ''' working sheet also holds some.
    ''' </summary>
    Public FoundBackgroundSheetOptions As Boolean = False
    Public BackgroudSheetName As String = ""

    ''' <summary>
    ''' Selects how PasTab_Zeichnen finds the table start. It is module-wide and keeps its value
    ''' after each draw, so it affects later draws too.
    ''' </summary>
    Public PositionOption As TolTableProperties.TablePositionOption

#Region "Master Methods"
    '***************************************************************************************************
    '******************************* Master Methods ****************************************************
    '***************************************************************************************************
    ''' <summary>
    ''' Initialize objects, this is for
    ''' performance reasons, the working variables
    ''' are open once, and are not constantly being
    ''' opened and closed, this improves the speed
    ''' of the program.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitObjects()

        ' The active document is treated as a draft, and its units and active sheet are cached for
        ' the other methods.
        _CurrentDraft = VALRETIATool.SEApplication.ActiveDocument
        _UOMmm = _CurrentDraft.UnitsOfMeasure

        ' The current distance unit is saved before it is changed, so ReleaseObjects can restore
        ' exactly this value.
        _UOMOriginalUnit = _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units

        ' temporary switch units to standard metric for calculations
        ' switch back at end in Release Objects method.
        If Not _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = 17 Then
            ' Written only when the setting differs, so a unit that already matches is left as it
            ' is. FormatLength and ParseLength work with this setting until ReleaseObjects.
            _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = 17
        End If

        ' Every sheet-dependent method reads this field, so a sheet switch needs a new InitObjects
        ' call.
        _CurrentSheet = _CurrentDraft.ActiveSheet

        ' SETable may not be assigned yet; in that case the lookup is skipped and IsTableOnSheet
        ' keeps its value.
        If SETable IsNot Nothing Then
            With SETable
                ' The lookup runs with the global layer and group names and five columns;
                ' PrepareTable later overwrites these with the per-table preferences.
                .LayerName = VALRETIATool.ToolOptions.GlobalConfig.TableLayerNames
                .GroupName = VALRETIATool.ToolOptions.GlobalConfig.TableGroupNames
                .ColumnCount = 5
                ' Decides whether RefreshTable redraws at all.
                IsTableOnSheet = .FindTableOnSheet(_CurrentSheet)
            End With
        End If

    End Sub
    ''' <summary>
    ''' Release Objects and restore environment
    ''' Release the objects, to release the memory
    ''' use a little different object handling
    ''' than the synchronous closing and releasing
    ''' of the objects in the calling procedures.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReleaseObjects()
        'Return temporary units to original in InitObject Method.
        If Not _UOMmm Is Nothing Then
            ' The unit is restored only when it differs. If InitObjects never ran, _UOMmm is
            ' Nothing and this step is skipped.
            If Not _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = _UOMOriginalUnit Then
                _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = _UOMOriginalUnit
            End If
        End If

        ' Clearing the units collection makes FormatLength fall back to a plain number and
        ' ParseLength return 0.
        ReleaseCOM(_UOMmm)
        _UOMmm = Nothing

        'reset Class variables
        IsTableOnSheet = False
        ' After this the sheet-dependent methods skip their work until InitObjects runs again.
        ReleaseCOM(_CurrentSheet)
        _CurrentSheet = Nothing

    End Sub

    ''' <summary>
    ''' Redraws an existing table in place, using the settings stored on the working sheet. It sets
    ''' up its own session through InitObjects.
    ''' </summary>
    Public Sub RefreshTable()
        Dim TTColl As TolTablePreferences
        Dim SaveLocation As EPasTabSaveLocation

        InitObjects()

        If IsTableOnSheet Then
            ' SaveLocation is filled by reference. Settings that come only from the background
            ' sheet are ignored here, so such a table is not refreshed.
            TTColl = GetSavedPassTabAttributes(SaveLocation)
            If SaveLocation = EPasTabSaveLocation.OnSheet Then
                Dim PasTabAttr As New TolTableProperties(TTColl)
                ' The new table is built over the area of the existing one; the option stays set
                ' for later draws.
                PositionOption = TolTableProperties.TablePositionOption.FindExistingTablePosition
                PasTab_Zeichnen(PasTabAttr, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the table from the visible background sheet first and then from the working sheet,
    ''' with screen updating off. The flags are reset even when no sheet is cached.
    ''' </summary>
    Public Sub Delete_PasTab(TCmd As CommandHandler)

        If Not _CurrentSheet Is Nothing Then
            _CurrentSheet.Application.ScreenUpdating = False

            If _CurrentSheet.BackgroundVisible() Then
                SETable.DeleteTable(_CurrentSheet.Background)
            End If
            SETable.DeleteTable(_CurrentSheet)

            _CurrentSheet.Application.ScreenUpdating = True
        End If

        FoundSheetOptions = False
        IsTableOnSheet = False


    End Sub

#End Region

#Region "Table Create"
    '***************************************************************************************************
    '******************************* Table Create Methods  *********************************************
    '***************************************************************************************************
    Public Sub PasTab_Zeichnen(TabAttributes As TolTableProperties, ByRef ProgrBar As System.Windows.Forms.ProgressBar)

        ' Runs the whole drawing sequence on the cached sheet. The order matters: the dimension
        ' count and the table settings must be known before positioning, and the rows must be
        ' filled before drawing.
        Dim DimFilterConstant As TolTablePreferences.DimFilterConstants
        Dim DimList As DimTolList
        Dim CreateTableError As String

        If Not _CurrentSheet Is Nothing Then

            DimFilterConstant = TabAttributes.TablePreferences.Filter

            ' Dimensions are collected first, because their count feeds the position calculation
            ' below.
            DimList = GetDimData(_CurrentSheet, TabAttributes.TablePreferences,
                                 DimFilterConstant)

            ' SETable must be configured before positioning, because the auto-dock path reads
            ' values from SETable.
            PrepareTable(TabAttributes, SETable)

            ' Any PositionOption value not listed below leaves SETable.StartX and StartY as they
            ' were from the last calculation.
            Select Case PositionOption
                Case TolTableProperties.TablePositionOption.CalculatedPosition
                    ' Calculate table location on sheet.
                    ' SETable.StartX and SETable.StartY
                    ' are the values calculated here.
                    CalculateTablePosition(_CurrentSheet, TabAttributes, DimList.TolList.Count)

                ' The calculated start acts as a default; the two table calls then read the area
                ' of the table already on the sheet and derive the start from it.
                Case TolTableProperties.TablePositionOption.FindExistingTablePosition
                    ' Table Exists, so we need to find it, and build it on top of the existing table.. (replacement method.)
                    ' Doing this by calculating the postion (again) If the table exists all the old stuff dissapears, reconstructed from existing table.
                    CalculateTablePosition(_CurrentSheet, TabAttributes, DimList.TolList.Count)
                    With SETable
                        .GetExistingTableArea(_CurrentSheet)
                        .GetTableStartFromCurrentArea()
                    End With

                ' Nothing is calculated or searched here; the start comes from whatever area
                ' SETable already holds from an earlier lookup.
                Case TolTableProperties.TablePositionOption.RestorePreviousPosition
                    ' Similar to the case above (replacement method, but options stored saved.)

                    SETable.GetTableStartFromCurrentArea()
            End Select

            ' Einfügen der gefundenen Toleranzen in die Tabelle
            FillTolerancesToTable(DimList, SETable, TabAttributes)

            'SETable wird gezeichnet
            _CurrentSheet.Application.ScreenUpdating = False

            ' A copy of the table on the background sheet is removed before drawing, so only the
            ' table on the working sheet remains.
            If _CurrentSheet.BackgroundVisible() Then
                SETable.DeleteTable(_CurrentSheet.Background)
            End If

            ' DrawTable returns warning text. Nothing or an empty string means no warning; any
            ' other text is inserted into a translated information message.
            CreateTableError = ""
            CreateTableError = SETable.DrawTable(_CurrentSheet)
            If Not String.IsNullOrEmpty(CreateTableError) Then
                'There was a table warning
                MsgBox(VALRETIATool.ToolNls.GetNLString("MessageText.TranslationNotFound", , CreateTableError), MsgBoxStyle.Information)
            End If

            _CurrentSheet.Application.ScreenUpdating = True

            ' The table now exists and its settings are treated as present on the sheet.
            FoundSheetOptions = True
            IsTableOnSheet = True

            ' The sheet is activated again after drawing.
            _CurrentSheet.Activate()

        End If

    End Sub
#End Region

#Region "Preperation Methods"

    '***************************************************************************************************
    '******************************* Preparation Methods ***********************************************
    '***************************************************************************************************

    Public Function GetDraftInfo() As String
        'Prerequisites: ThisSheet is open and ACTIVE

        Dim PageSetup As SolidEdgeDraft_VALRETIA.SheetSetup = Nothing
        ' Builds a multi-line text: the background sheet name when visible, then a dimensions
        ' heading, then the sheet height and width formatted with the current distance unit. As a
        ' side effect it also refreshes IsTableOnSheet.
        Dim DraftInfo As String = ""

        Try
            ' Errors in this block are swallowed; any background name found before an error is
            ' kept in the text.
            PageSetup = _CurrentSheet.SheetSetup

            If _CurrentSheet.BackgroundVisible Then
                'DraftInfo wird zusammengebaut
                DraftInfo = _CurrentSheet.Background.Name & vbLf
            End If

            ' The table lookup runs here as well, so calling this method updates IsTableOnSheet.
            IsTableOnSheet = SETable.FindTableOnSheet(_CurrentSheet)
        Catch ex As Exception
            'No Table on the sheet, disable it.
        End Try

        With VALRETIATool.ToolNls


            DraftInfo += .GetNLString("FormMainTab1.Dimensions")
            ' FormatLength formats through the cached units collection; without one it falls back
            ' to the plain number.
            DraftInfo += vbLf & .GetNLString("FormMainTab1.SheetHeight",, FormatLength(PageSetup.SheetHeight))
            DraftInfo += vbLf & .GetNLString("FormMainTab1.SheetWidth",, FormatLength(PageSetup.SheetWidth))

        End With


        ' The page setup object is released once its values have been read.
        ReleaseCOM(PageSetup)

        Return DraftInfo
    End Function

    ''' <summary>
    ''' This is True only for a sheet of the working section. It is False when no sheet is set or the
    ''' lookup fails.
    ''' </summary>
    Public Function IsSheetAllowedForPMTable() As Boolean
        Dim Section As SolidEdgeDraft_VALRETIA.Section = Nothing
        Dim TestSheet As Boolean

        If _CurrentSheet Is Nothing Then
            TestSheet = False

        Else

            TestSheet = False

            Try
                ' The Return inside Try still runs Finally, so Section is released; after an
                ' exception control falls through to the final Return with False.
                Section = _CurrentSheet.Section
                ' True only for the working section; any other section type gives False.
                TestSheet = Section.Type = SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection
                Return TestSheet

            Catch ex As Exception

            Finally
                ReleaseCOM(Section)

            End Try
        End If


        Return TestSheet

    End Function

#End Region

#Region "PasTab Attributes"
    '***************************************************************************************************
    '******************************* PasTab Attributes  ************************************************
    '***************************************************************************************************

    ''' <summary>
    ''' Function to get the drawing parameters for the TolTable on the sheet
    ''' </summary>
    ''' <param name="SaveLocation">Receives where the parameters were found.</param>
    ''' <returns>The stored parameters, or Nothing if none were found.</returns>
    ''' <remarks>
    ''' Function to get the drawing parameters for the TolTable on the sheet. If the sheet has
    ''' no parameters, those stored on the background sheet are used.
    ''' </remarks>
    Public Function GetSavedPassTabAttributes(ByRef SaveLocation As EPasTabSaveLocation) As TolTablePreferences
        Dim ReturnValue As TolTablePreferences
        Dim ThisBackSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        Dim ThisSection As SolidEdgeDraft_VALRETIA.Section = Nothing

        ' All outputs and flags are reset first, so no result from an earlier call survives a
        ' sheet that has no settings or that fails.
        ReturnValue = Nothing
        SaveLocation = EPasTabSaveLocation.NotFound
        FoundSheetOptions = False
        FoundBackgroundSheetOptions = False

        If Not _CurrentSheet Is Nothing Then


            Try
                ThisSection = _CurrentSheet.Section

                ' Only the working and background section types are handled; any other type
                ' returns Nothing with NotFound.
                Select Case ThisSection.Type
                    Case SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection
                        ' SheetName is updated only for sheets of the working section.
                        SheetName = _CurrentSheet.Name

                        'Vorderblattname
                        If TolTablePreferences.HasPasTabAttributes(_CurrentSheet) Then
                            SaveLocation = EPasTabSaveLocation.OnSheet
                            FoundSheetOptions = True
                            ReturnValue = TolTablePreferences.ReadPasTabAttributes(_CurrentSheet)
                        End If

                        ' The background name is cleared each time, so it stays empty when no
                        ' background is visible.
                        BackgroudSheetName = ""
                        If _CurrentSheet.BackgroundVisible Then
                            ThisBackSheet = _CurrentSheet.Background
                            If (Not ThisBackSheet Is Nothing) Then

                                BackgroudSheetName = ThisBackSheet.Name

                                ' This flag is set even when the working sheet already has
                                ' settings, so callers can tell when both places hold them.
                                FoundBackgroundSheetOptions = TolTablePreferences.HasPasTabAttributes(ThisBackSheet)

                                ' The background is read only as a fallback. For example, with no
                                ' settings on the sheet but some on the background, the result is
                                ' OnBackgroundSheet; with settings in both places, the result
                                ' stays OnSheet.
                                If Not FoundSheetOptions And FoundBackgroundSheetOptions Then

                                    SaveLocation = EPasTabSaveLocation.OnBackgroundSheet
                                    ReturnValue = TolTablePreferences.ReadPasTabAttributes(ThisBackSheet)
                                    ' If the background read gives nothing, the location falls
                                    ' back to NotFound, while FoundBackgroundSheetOptions stays
                                    ' True.
                                    If ReturnValue Is Nothing Then
                                        SaveLocation = EPasTabSaveLocation.NotFound
                                    End If

                                End If

                            End If

                        End If

                    Case SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igBackgroundSection
                        ' This is caught below, so a sheet of the background section ends with
                        ' Nothing and NotFound, and SheetName keeps its previous value.
                        Throw New NotImplementedException

                End Select

            Catch ex As Exception

            Finally
                'Clean up
                ReleaseCOM(ThisSection)
                ' Both COM objects are released here on every path, including the exception that
                ' ends the background-section case.
                ReleaseCOM(ThisBackSheet)

            End Try
        End If

        'Return the found TolTable preferences.
        GetSavedPassTabAttributes = ReturnValue


    End Function

    ''' <summary>
    ''' Function to save the drawing parameters for the TolTable on the sheet
    ''' </summary>
    ''' <param name="PasTabAttr">object with table attributes in memory.</param>
    ''' <param name="SaveToBackground">Determine if storage should be in the background sheet</param>
    ''' <remarks></remarks>
    Public Sub SavePassTabAttributes(PasTabAttr As TolTablePreferences, SaveToBackground As Boolean)
        ' Writes the settings to the working sheet or to its visible background sheet. Any
        ' exception is swallowed, and a flag is set only after its save call has returned.
        Dim ThisBackSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing

        Dim ThisSection As SolidEdgeDraft_VALRETIA.Section = Nothing

        If Not _CurrentSheet Is Nothing Then

            Try
                ThisSection = _CurrentSheet.Section

                Select Case ThisSection.Type
                    Case SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection

                        ' Default path: the settings go onto the working sheet itself.
                        If Not SaveToBackground Then
                            'The properties are saved on the front Sheet
                            TolTablePreferences.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                            FoundSheetOptions = True
                        Else
                            'The pass tab parameters are saved to the background sheet
                            If (_CurrentSheet.BackgroundVisible) Then
                                ThisBackSheet = _CurrentSheet.Background
                                If Not ThisBackSheet Is Nothing Then
                                    TolTablePreferences.SavePasTabAttributes(ThisBackSheet, PasTabAttr)
                                    FoundBackgroundSheetOptions = True
                                End If
                            End If

                        End If

                    ' For the background section the attributes go on the current sheet and are
                    ' flagged as background options, whatever SaveToBackground says.
                    Case SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igBackgroundSection
                        TolTablePreferences.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                        FoundBackgroundSheetOptions = True

                End Select

            Catch ex As Exception

            Finally
                'Clean up
                ReleaseCOM(ThisSection)
                ReleaseCOM(ThisBackSheet)

            End Try

        End If


    End Sub

    ''' <summary>
    ''' Method to clear the PasTab Attributes from sheet
    ''' Only the attributes of the working sheet are cleared, not those of the background sheet.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearWorkingPassTabAttributes()
        'Perhaps just call ClearSheetPassTabAttributes without checking which section we are in.
        'But the check is good.

        Dim ThisSection As SolidEdgeDraft_VALRETIA.Section = Nothing

        ' With no cached sheet nothing happens.
        If Not _CurrentSheet Is Nothing Then
            Try

                ThisSection = _CurrentSheet.Section

                ' Only sheets of the working section are cleared. Errors are swallowed.
                If ThisSection.Type = SolidEdgeDraft_VALRETIA.SheetSectionTypeConstants.igWorkingSection Then
                    TolTablePreferences.ClearPasTabAttributes(_CurrentSheet)
                    ' Only the working-sheet flag is reset; the background flag is left as it is.
                    FoundSheetOptions = False
                End If

            Catch ex As Exception

            Finally
                ReleaseCOM(ThisSection)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears settings on whatever sheet is cached, without checking its section or flags; any
    ''' exception is swallowed.
    ''' </summary>
    Public Sub ClearSheetPassTabAttributes()
        Try
            TolTablePreferences.ClearPasTabAttributes(_CurrentSheet)


        Catch ex As Exception

        Finally

        End Try
    End Sub

#End Region

#Region "PasTab Spezial Funcs"
    '***************************************************************************************************
    '******************************* PasTab Special Funcs  *********************************************
    '***************************************************************************************************
    ''' <summary>
    ''' Based on the "correctness" of the tab sizes. calculate
    ''' the minimum size to make everything fit.
    ''' </summary>
    ''' <param name="TabAttributes"></param>
    ''' <param name="HeaderTexts"></param>
    ''' <remarks></remarks>
    Public Sub CorrectColWidthAndHeight(TabAttributes As TolTableProperties,
                                        HeaderTexts As List(Of String))
        ' HeaderTexts needs at least five entries, in the order of columns 0 to 4 as used by
        ' PrepareTable and FillRow. Each width only grows to fit its header text and never
        ' shrinks.
        TabAttributes.BreiteMassWPF = CorrectColWidth(TabAttributes, HeaderTexts(0), TabAttributes.BreiteMassWPF)
        TabAttributes.BreiteAbmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(1), TabAttributes.BreiteAbmassWPF)
        TabAttributes.BreiteHoechstmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(2), TabAttributes.BreiteHoechstmassWPF)
        TabAttributes.BreiteMindestmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(3), TabAttributes.BreiteMindestmassWPF)
        TabAttributes.BreiteGrenzmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(4), TabAttributes.BreiteGrenzmassWPF)

        'Anpassen Höhe
        TabAttributes.LineHeightWPF = CorrectRowHeight(TabAttributes)
    End Sub

    ''' <summary>
    ''' Breiten der Tabellenelemente dürfen nicht kleiner als die Texte werden.
    ''' </summary>
    ''' <param name="PasTabAttr"></param>
    ''' <param name="HeaderTexts"></param>
    ''' <remarks></remarks>
    Public Sub CorrectColWiths(PasTabAttr As TolTableProperties,
                               HeaderTexts As List(Of String))
        ' Same width correction as CorrectColWidthAndHeight, but the line height is left
        ' unchanged.
        PasTabAttr.BreiteMassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(0), PasTabAttr.BreiteMassWPF)
        PasTabAttr.BreiteAbmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(1), PasTabAttr.BreiteAbmassWPF)
        PasTabAttr.BreiteHoechstmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(2), PasTabAttr.BreiteHoechstmassWPF)
        PasTabAttr.BreiteMindestmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(3), PasTabAttr.BreiteMindestmassWPF)
        PasTabAttr.BreiteGrenzmassWPF = CorrectColWidth(PasTabAttr, HeaderTexts(4), PasTabAttr.BreiteGrenzmassWPF)
    End Sub

#End Region

#Region "Private Methods"
    '***************************************************************************************************
    '******************************* Private Methods  **************************************************
    '***************************************************************************************************
    Private Sub PrepareTable(TabAttributes As TolTableProperties,
                             ByRef TolTabelle As SE_Table)

        ' Copies the table preferences into the SETable settings: sizes, languages, layer and
        ' group, fonts, lines, column widths, alignment, visible columns, reference corner and
        ' header position.
        With TolTabelle
            ' Header and rows share the cell height. The second header line is scaled; for
            ' example, a cell height of 5 with scale 0.6 gives 3.
            .HeaderHeight = TabAttributes.TablePreferences.CellHeight
            .RowHeight = TabAttributes.TablePreferences.CellHeight
            .SecondHeaderHeight = .HeaderHeight * TabAttributes.TablePreferences.SecondLanguageScale

            .SecondTextScale = TabAttributes.TablePreferences.SecondLanguageScale
            .SecondLanguage = TabAttributes.TablePreferences.SecondLanguageRow
            ' Decide whether the table being created will have any secondary language text.
            .UseSecondHeaderLine = (Not String.IsNullOrEmpty(TabAttributes.TablePreferences.SecondLanguageRow))

            .DoMultipleLanguages = TabAttributes.TablePreferences.DoMultiLanguage
            .PrimaryLanguage = TabAttributes.TablePreferences.PrimaryLanguage
            ' A comma-separated list such as "en,fr" gives two entries; an empty string gives one
            ' empty entry.
            .SecondaryLanguageList = TabAttributes.TablePreferences.SecondaryLanguages.Split(",").ToList

            .AllowTableMove = TabAttributes.TablePreferences.AllowTableMove

            .LayerName = TabAttributes.TablePreferences.TableLayerNames
            .GroupName = TabAttributes.TablePreferences.TableGroupNames

            ' FillRow and the header loops below use indexes 0 to 4, so the column count must stay
            ' 5.
            .ColumnCount = 5

            Dim NLSPrimary As NLS
            Dim i As Integer

            ' Without a primary language, headers use the tool's current language. If the
            ' language-specific NLS cannot be created, the headers keep their previous text.
            If String.IsNullOrEmpty(.PrimaryLanguage) Then
                For i = 0 To .ColumnCount - 1
                    .Headers(i).Text = VALRETIATool.ToolNls.GetNLString("Table." & CStr(.Headers(i).Key))
                Next
            Else
                NLSPrimary = GetLanguageNLS(.PrimaryLanguage)
                If Not NLSPrimary Is Nothing Then
                    For i = 0 To .ColumnCount - 1
                        .Headers(i).Text = NLSPrimary.GetNLString("Table." & CStr(.Headers(i).Key))
                    Next
                End If
            End If

            ' Second-line header texts are set only for the single second-language mode; they are
            ' taken by column index from TextHeadersSecLang.
            If Not .DoMultipleLanguages AndAlso Not String.IsNullOrEmpty(.SecondLanguage) Then
                For i = 0 To .ColumnCount - 1
                    .Headers(i).SecondText = TabAttributes.TextHeadersSecLang(i)
                Next
            End If

            .Padding = TabAttributes.TablePreferences.RandOffset

            .Font = TabAttributes.TablePreferences.Schriftart
            .FontSize = TabAttributes.TablePreferences.Schriftgrad
            .FontColor = TabAttributes.TablePreferences.Schriftfarbe

            .LineColor = TabAttributes.TablePreferences.LineColor
            .LineWidth = TabAttributes.TablePreferences.LineWidth


            ' The widths come from TablePreferences, in the same column order FillRow uses: value
            ' with class, tolerance pair, upper limit, lower limit, and both limits.
            .Headers(0).Width = TabAttributes.TablePreferences.BreiteMass
            .Headers(1).Width = TabAttributes.TablePreferences.BreiteAbmass
            .Headers(2).Width = TabAttributes.TablePreferences.BreiteHoechstmass
            .Headers(3).Width = TabAttributes.TablePreferences.BreiteMindestmass
            .Headers(4).Width = TabAttributes.TablePreferences.BreiteGrenzmass

            .Headers(0).TextHAlign = TabAttributes.TablePreferences.HAlignMass
            .Headers(1).TextHAlign = TabAttributes.TablePreferences.HAlignAbmass
            .Headers(2).TextHAlign = TabAttributes.TablePreferences.HAlignHoechstmass
            .Headers(3).TextHAlign = TabAttributes.TablePreferences.HAlignMindestmass
            .Headers(4).TextHAlign = TabAttributes.TablePreferences.HAlignGrenzmass

            'Show or hide columns
            Select Case TabAttributes.TablePreferences.TabellenForm
                Case TolTablePreferences.TableForm.Tolerances
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = False
                Case TolTablePreferences.TableForm.Limits
                    .Headers(1).Show = False
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True
                Case TolTablePreferences.TableForm.TolerancesLimits
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True
                Case TolTablePreferences.TableForm.ToleranceUpperLower
                    .Headers(1).Show = True
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False
                Case TolTablePreferences.TableForm.UpperLower
                    .Headers(1).Show = False
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False
            End Select


            ' The reference corner is mapped from the selected position to the table's own enum.
            .ReferencePointPosition = ConvertTableReferencePoint(TabAttributes.SelectPosWPF)

            ' Header row at the top or bottom, depending on the preference.
            If TabAttributes.TablePreferences.ColumnHeaderAtTop = True Then
                .HeaderDisplay = SE_Table.HeaderDisplayType.HeaderTop
            Else
                .HeaderDisplay = SE_Table.HeaderDisplayType.HeaderBottom
            End If

            If Not String.IsNullOrEmpty(TabAttributes.TablePreferences.SecondLanguageRow) Then
                .UseSecondHeaderLine = True
            End If

        End With
    End Sub

    ''' <summary>
    ''' Maps each named corner to the one with the same name. Any other value returns the default
    ''' value of SE_Table.ETablePosition.
    ''' </summary>
    Public Function ConvertTableReferencePoint(Position As TolTablePreferences.TablePosition) As SE_Table.ETablePosition
        Dim ReturnValue As SE_Table.ETablePosition

        If Position = TolTablePreferences.TablePosition.TopLeft Then
            ReturnValue = SE_Table.ETablePosition.TopLeft

        ElseIf Position = TolTablePreferences.TablePosition.TopRight Then
            ReturnValue = SE_Table.ETablePosition.TopRight

        ElseIf Position = TolTablePreferences.TablePosition.BottomLeft Then
            ReturnValue = SE_Table.ETablePosition.BottomLeft

        ElseIf Position = TolTablePreferences.TablePosition.BottomRight Then
            ReturnValue = SE_Table.ETablePosition.BottomRight
        End If

        Return ReturnValue

    End Function


#Region "Dealing with Classes and Tolerences"


    Private Function GetDimData(ByRef ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, TabAttributes As TolTablePreferences,
                                DimFilter As TolTablePreferences.DimFilterConstants) As DimTolList
        '**************************************************************************
        '* Function to get the dimension data from a SE file.
        '* Prerequisites: ThisSheet is open and ACTIVE
        '*                ThisSheet has the dimensions to be listed
        '*************************************************************************

        Dim ReturnList As New DimTolList
        ' If the dimensions cannot be read, the count stays 0 and an empty list is returned.
        Dim DimCount As Integer = 0
        Dim ThisDims As SolidEdgeFrameworkSupport_VALRETIA.Dimensions = Nothing


        Try
            ThisDims = ThisSheet.Dimensions
            DimCount = ThisDims.Count

        Catch ex As Exception
            DimCount = 0

        End Try

        Dim ClassFilePath As Object
        ClassFilePath = Nothing

        ' A global application parameter is read into ClassFilePath, and its text becomes the
        ' classes file for all tolerance info objects created below.
        VALRETIATool.SEApplication.GetGlobalParameter(CType(99, SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants), ClassFilePath)
        SEDimTolInfo.SEClassesFile = ClassFilePath.ToString
        ' These settings are assigned through the type names, so they apply to every info object
        ' created afterwards.
        SEDimTolInfo.ProcessUnitTolerances = True

        SEDimInfo.ValueDecimals = TabAttributes.RundenMass
        SEDimTolInfo.ToleranceDecimals = TabAttributes.RundenToleranz
        SEDimTolInfo.LimitDecimals = TabAttributes.RundenGrenze
        SEDimInfo.ShowTrailingZeros = True

        Dim ErrorText As String
        ErrorText = VALRETIATool.ToolNls.GetNLString("MessageText.ConvertErrorDim")

        Dim ThisDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension = Nothing

        ' The dimensions collection is indexed from 1 up to its count.
        For TmpIndex = 1 To DimCount

            ThisDim = ThisDims.Item(TmpIndex)
            ' The hole class gives the entry added to the list; a fit's shaft class follows as a
            ' second entry.
            Dim TmpSEDimTolInfo As New SEDimTolInfoEx(ThisDim, True, SEDimTolInfo.ToleranceClassReadMode.HoleClass)

            ' Any filter value not listed adds nothing, so the list stays empty.
            Select Case DimFilter
                ' Only dimensions with a class are kept; for a fit, a second entry read in
                ' shaft-class mode follows its hole entry.
                Case TolTablePreferences.DimFilterConstants.OnlyClasses
                    If TmpSEDimTolInfo.HasClass Then
                        ReturnList.Add(TmpSEDimTolInfo)

                        'Add Class and Hole Class
                        If Not TmpSEDimTolInfo Is Nothing Then
                            If TmpSEDimTolInfo.HasHoleShaftClass Then
                                TmpSEDimTolInfo = New SEDimTolInfoEx(ThisDim, True, SEDimTolInfo.ToleranceClassReadMode.ShaftClass)
                                ReturnList.Add(TmpSEDimTolInfo)
                            End If
                        End If

                    End If
                    Exit Select

                ' Keeps dimensions with either a tolerance or a class; fits again get the extra
                ' shaft-class entry.
                Case TolTablePreferences.DimFilterConstants.TolerancesAndClasses
                    If (TmpSEDimTolInfo.HasTolerance Or TmpSEDimTolInfo.HasClass) Then
                        ReturnList.Add(TmpSEDimTolInfo)

                        'Add Class and Hole Class
                        If Not TmpSEDimTolInfo Is Nothing Then
                            If TmpSEDimTolInfo.HasHoleShaftClass Then
                                TmpSEDimTolInfo = New SEDimTolInfoEx(ThisDim, True, SEDimTolInfo.ToleranceClassReadMode.ShaftClass)
                                ReturnList.Add(TmpSEDimTolInfo)
                            End If
                        End If

                    End If
                    Exit Select

                ' Only dimensions with a tolerance are kept; no shaft entry is added, even for
                ' fits.
                Case TolTablePreferences.DimFilterConstants.OnlyTolerances
                    If TmpSEDimTolInfo.HasTolerance Then
                        ReturnList.Add(TmpSEDimTolInfo)
                    End If
                    Exit Select
            End Select

        Next


        ' The returned list can hold more entries than there are dimensions, one extra for each
        ' fit.
        Return ReturnList

    End Function

#End Region

#Region "Tab Table dimensioning, positioning and filling"

    ''' <summary>
    ''' Sets SETable.StartX and StartY, either from the auto-dock calculation or from margins
    ''' measured from the chosen sheet corner.
    ''' </summary>
    Private Sub CalculateTablePosition(ByRef ThisSheet As SolidEdgeDraft_VALRETIA.Sheet, TabAttributes As TolTableProperties, DimCount As Integer)
        '***************************************************************************
        '* calculate the ideal table position based on the selected corner option
        '***************************************************************************
        '* Prerequisites: ThisSheet is open and ACTIVE
        '***************************************************************************

        Dim OffsetX As Double
        Dim OffsetY As Double

        ' Auto-dock receives the sheet, the attributes, the offset variables and values read from
        ' SETable.
        If TabAttributes.TablePreferences.AutoAlign Then
            ' Auto position the table; get the location from the AutoDock Method.
            AutoDock.GetAutoDockPosition(ThisSheet, TabAttributes, OffsetX, OffsetY, SETable(DimCount), SETable.Width)

        Else

            Dim ThisSheetSetup As SolidEdgeDraft_VALRETIA.SheetSetup = ThisSheet.SheetSetup
            ' Top corners subtract the cell height so the start lies one cell below the top
            ' margin. For example, with a sheet of 420 by 297, RightT 10, TopR 10 and cell height
            ' 5, TopRight gives X 410 and Y 282.
            Select Case TabAttributes.SelectPosWPF
                Case TolTablePreferences.TablePosition.BottomLeft
                    OffsetX = TabAttributes.TablePreferences.LeftB
                    OffsetY = TabAttributes.TablePreferences.BottomL

                Case TolTablePreferences.TablePosition.TopLeft
                    OffsetX = TabAttributes.TablePreferences.LeftT
                    OffsetY = ThisSheetSetup.SheetHeight - TabAttributes.TablePreferences.TopL - TabAttributes.TablePreferences.CellHeight

                Case TolTablePreferences.TablePosition.TopRight
                    OffsetX = ThisSheetSetup.SheetWidth - TabAttributes.TablePreferences.RightT
                    OffsetY = ThisSheetSetup.SheetHeight - TabAttributes.TablePreferences.TopR - TabAttributes.TablePreferences.CellHeight

                Case TolTablePreferences.TablePosition.BottomRight
                    OffsetX = ThisSheetSetup.SheetWidth - TabAttributes.TablePreferences.RightB
                    OffsetY = TabAttributes.TablePreferences.BottomR
            End Select

            ' The sheet setup is released once the sizes have been read.
            ReleaseCOM(ThisSheetSetup)
        End If


        ' If SelectPosWPF matches no corner, both offsets stay 0 and the table starts at the sheet
        ' origin.
        SETable.StartX = OffsetX
        SETable.StartY = OffsetY
    End Sub

    Private Sub FillTolerancesToTable(DimList As DimTolList, TolTabelle As SE_Table, TabAttributes As TolTableProperties)
        '***************************************************************************
        '* Einfügen der gefundenen Toleranzen in die Tabelle
        '***************************************************************************
        '* positions the list of found Dimensions into the table
        '*
        '* The order the dimensions are read in based on the top position
        '* results in the first entry being the last filled. (Reverse Order)
        '* The bottom settings should then return the order.
        '* fills top to bottom else bottom then top
        '*
        '* Prerequisites: ThisSheet is open and ACTIVE
        '***************************************************************************
        TolTabelle.ClearRows()

        Dim TopFilling As Boolean

        ' Forward filling happens for ascending order at a top corner and for descending order at
        ' a bottom corner; the other two combinations fill in reverse.
        If TabAttributes.TablePreferences.SortAscending Then
            If TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopLeft Or
               TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopRight Then
                TopFilling = True
            Else
                TopFilling = False
            End If

        Else
            If TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopLeft Or
                TabAttributes.SelectPosWPF = TolTablePreferences.TablePosition.TopRight Then
                TopFilling = False
            Else
                TopFilling = True
            End If
        End If

        ' For example, with entries A, B and C, ascending order at TopLeft adds rows A, B, C,
        ' while ascending order at BottomLeft adds C, B, A.
        If TopFilling Then
            For i = 0 To DimList.TolList.Count - 1
                Dim NewRow As SE_Table.RowInfo = TolTabelle.AddRow
                ' Each row takes the row height set by PrepareTable from the cell height.
                NewRow.Height = TolTabelle.RowHeight
                FillRow(NewRow, DimList.TolList.Values(i), TabAttributes.UseSEValueDisplayWPF)
            Next

        Else
            For i = DimList.TolList.Count - 1 To 0 Step -1
                Dim NewRow As SE_Table.RowInfo = TolTabelle.AddRow
                NewRow.Height = TolTabelle.RowHeight
                FillRow(NewRow, DimList.TolList.Values(i), TabAttributes.UseSEValueDisplayWPF)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Writes all five cells of a row, including those that PrepareTable may have hidden.
    ''' </summary>
    Private Sub FillRow(row As SE_Table.RowInfo, DInfo As SEDimTolInfo, UseSEValueDisplay As Boolean)

        With DInfo
            'Auf Wunsch wird der Dimensionswert so in die Tabelle geschrieben wie im Dimstyle SE hinterlegt ist
            If UseSEValueDisplay Then
                ' The class is appended after a space, so a dimension without a class leaves a
                ' trailing space.
                row.RowCells.Item(0).Text = .DimValueDisplayed & " " & .[Class]
            Else
                row.RowCells.Item(0).Text = .DimValueString & " " & .[Class]
            End If
            ' The upper and lower tolerances share one cell on two lines, and the cell is flagged
            ' IsHalf.
            row.RowCells.Item(1).Text = .UpperTolString & vbLf & .LowerTolString
            row.RowCells.Item(1).IsHalf = True
            row.RowCells.Item(2).Text = .UpperLimitString
            row.RowCells.Item(3).Text = .LowerLimitString
            ' The last column stacks both limits on two lines, like the tolerance cell.
            row.RowCells.Item(4).Text = .UpperLimitString & vbLf & .LowerLimitString
            row.RowCells.Item(4).IsHalf = True
        End With


    End Sub

    ''' <summary>
    ''' Returns the larger of the measured text width and the current width; for example, 18.4
    ''' measured against 15 gives 18.4, while a current 25 stays 25.
    ''' </summary>
    Private Function CorrectColWidth(TabAttributes As TolTableProperties, TestText As String, TestValue As Double) As Double
        '***************************************************************************
        'Function to check if a width is correct
        '***************************************************************************
        Dim TestWidth As Double
        Dim TestHeight As Double
        Dim ReturnValue As Double

        ' The text is padded with a space on each side. If measuring fails, TestWidth stays 0 and
        ' the current width is kept.
        GetMinimumTextBoxSize(TabAttributes, " " & TestText & " ", TabAttributes.TablePreferences.Schriftart, TabAttributes.TablePreferences.Schriftgrad, TestWidth, TestHeight)

        If TestWidth > TestValue Then
            ReturnValue = TestWidth
        Else
            ReturnValue = TestValue
        End If

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Measures the height of the sample text "MM" in the table font; it returns 0 when no sheet is
    ''' cached or the measurement fails.
    ''' </summary>
    Public Function CorrectRowHeight(TabAttributes As TolTableProperties) As Double
        '***************************************************************************
        'Function to get the minimum row height
        '***************************************************************************
        Dim TestWidth As Double
        Dim TestHeight As Double

        GetMinimumTextBoxSize(TabAttributes, "MM", TabAttributes.TablePreferences.Schriftart, TabAttributes.TablePreferences.Schriftgrad, TestWidth, TestHeight)

        Return TestHeight

    End Function

    ''' <summary>
    ''' Measures text by creating a temporary text box at the sheet origin with the table font, size
    ''' and border offset, reading its size and then deleting it.
    ''' </summary>
    Private Sub GetMinimumTextBoxSize(TabAttributes As TolTableProperties, TestText As String, Schriftart As String, Schriftgrad As Double, ByRef BoxWidth As Double, ByRef BoxHeight As Double)
        '***************************************************************************
        'Measures the minimum text box size for a text
        '***************************************************************************
        If Not _CurrentSheet Is Nothing Then
            Dim ThisTextBoxes As SolidEdgeFrameworkSupport_VALRETIA.TextBoxes = Nothing
            Dim ThisTextBox As SolidEdgeFrameworkSupport_VALRETIA.TextBox = Nothing
            Dim ThisTextBoxEdit As SolidEdgeFrameworkSupport_VALRETIA.TextEdit = Nothing

            Try
                ThisTextBoxes = _CurrentSheet.TextBoxes
                ThisTextBox = ThisTextBoxes.Add(0, 0, 0)
                ThisTextBoxEdit = ThisTextBox.Edit
                ThisTextBoxEdit.Font = Schriftart
                ThisTextBoxEdit.TextSize = Schriftgrad
                ThisTextBox.BorderOffset = TabAttributes.TablePreferences.RandOffset
                ThisTextBox.Text = TestText
                ThisTextBox.PlacementType = SolidEdgeFrameworkSupport_VALRETIA.TextPlacementTypeConstants.igTextStringType

                ' The border offset counts on both sides; for example, width 12 with offset 1
                ' gives 14.
                BoxWidth = ThisTextBox.Width + (2 * ThisTextBox.BorderOffset)
                BoxHeight = ThisTextBox.Height + (2 * ThisTextBox.BorderOffset)

                ReleaseCOM(ThisTextBoxEdit)
                ' Both variables are set to Nothing once the box is deleted, so the Finally block
                ' passes Nothing rather than the deleted box.
                ThisTextBoxEdit = Nothing
                ThisTextBox.Delete()
                ThisTextBox = Nothing

            Catch ex As Exception


            Finally
                ReleaseCOM(ThisTextBoxEdit)
                ReleaseCOM(ThisTextBox)
                ReleaseCOM(ThisTextBoxes)

            End Try
        End If


    End Sub

#End Region


    Public Function FormatLength(Value As Double) As String

        Dim ReturnValue As String

        Try
            ' Formats with the distance unit currently set on the draft, which InitObjects
            ' switches. On any failure, including a missing units collection, the plain number
            ' text is returned.
            ReturnValue = _UOMmm.FormatUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Value).ToString

        Catch ex As Exception
            ReturnValue = Value.ToString

        End Try

        Return ReturnValue

    End Function

    Public Function ParseLength(Text As String) As Double

        Dim ReturnValue As Double

        Try
            ' Returns 0 on any failure, so a text that really means 0 cannot be told apart from a
            ' parse error.
            ReturnValue = CDbl(_UOMmm.ParseUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Text))
        Catch ex As Exception
            ReturnValue = 0

        End Try

        Return ReturnValue

    End Function

#Region " Multi Language Support functions"

    ''' <summary>
    ''' Gets a new NLS instance of the lang passed (Nothing on failure)
    ''' </summary>
    ''' <param name="lang"></param>
    ''' <returns>The NLS instance, or Nothing if NLS could not be created (wrong language code)</returns>
    ''' <remarks></remarks>
    Private Function GetLanguageNLS(lang As String) As VALRETIA.Framework.Text.NLS

        ' An empty language code returns Nothing at once, without creating an NLS instance.
        If String.IsNullOrEmpty(lang) Then
            Return Nothing

        Else
            Dim NewReturnValue As New VALRETIA.Framework.Text.NLS("ClsTab", lang, GetLanguageSource(My.Application.Info.DirectoryPath))
            ' A non-empty LastError after construction is treated as an unknown language, and
            ' Nothing is returned.
            If NewReturnValue.LastError <> "" Then
                Return Nothing
            Else
                Return NewReturnValue
            End If


        End If


    End Function


#End Region

#End Region

    ''' <summary>
    ''' Where stored table settings were found. NotFound is the first member, so a variable declared
    ''' without a value, like SaveLocation in RefreshTable, starts as NotFound.
    ''' </summary>
    Public Enum EPasTabSaveLocation
        NotFound
        OnSheet
        OnBackgroundSheet
    End Enum


End Module
