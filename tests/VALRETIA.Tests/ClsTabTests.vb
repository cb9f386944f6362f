Imports LanreBex
Imports VALRETIA.SolidEdge.Basic
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports Prefs = LanreBex.TolTablePreferences

' The ClsTab tool (001) on the Solid Edge stand-in: a draft with toleranced and class dimensions,
' the tool started as the host does, the table read back from the sheet.
Public Class ClsTabTests
    ''' <summary>
    ''' Shared temp folder for ClsTab.xml. Each constructor writes it again before StartTool reads
    ''' it, so every test starts from the same version-1 preferences.
    ''' </summary>
    Private Shared ReadOnly GlobalDir As String = Path.Combine(Path.GetTempPath, "ClsTabTests")
    Private ReadOnly App As New SolidEdgeFramework_VALRETIA.Application
    Private ReadOnly Sheet As Sheet

    Public Sub New()
        ' Dimensions, the drawn table and the settings saved by Draw all go on this active sheet
        ' of a new draft. The helpers below read from it.
        Sheet = CType(App.Documents.Add("SolidEdge.DraftDocument"), DraftDocument).ActiveSheet
        ' Sets global parameter 99 to the SEClasses.txt in the test assembly's base directory.
        ' This happens before StartTool runs.
        App.SetGlobalParameter(CType(99, SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SEClasses.txt"))
        ' FilePrefsVersion 1 is the version the upgrade test expects after an upgrade. This file
        ' is therefore read as current and shows no upgrade message box.
        WriteGlobal(GlobalDir, New Prefs With {.FilePrefsVersion = 1})
        ' StartTool returns an empty string when it succeeds. Any other text fails the test here,
        ' before any dimension exists.
        Assert.Equal("", LanreBex.VALRETIATool.StartTool(App, "en-US", GlobalDir))
        ' Lengths are in metres, so 0.025 is listed as 25.00. This line and the next add the same
        ' 25 mm toleranced dimension twice, and the table shows it only once.
        AddDim(0.025, DimDispTypeConstants.igDimDisplayTypeTolerance, "+0.1", "-0.05")
        AddDim(0.025, DimDispTypeConstants.igDimDisplayTypeTolerance, "+0.1", "-0.05")
        ' This line adds a 40 mm hole class (H7) and the next a 12 mm shaft class (g6). The 100 mm
        ' nominal dimension after them has no tolerance, and none of the tables list it.
        AddDim(0.04, DimDispTypeConstants.igDimDisplayTypeClassfit, "H7", "")
        AddDim(0.012, DimDispTypeConstants.igDimDisplayTypeClassfit, "", "g6")
        AddDim(0.1, DimDispTypeConstants.igDimDisplayTypeNominal, "", "")
    End Sub

    ''' <summary>
    ''' Opt is typed Object so that the upgrade test can pass a TolTablePreferences0 as well as the
    ''' current preferences.
    ''' </summary>
    Private Shared Sub WriteGlobal(ByVal Dir As String, ByVal Opt As Object)
        Dim Install As New VALRETIA.Framework.Config.ProgramOptions("ClsTab") With {.GlobalFileName = Path.Combine(Dir, "ClsTab.xml")}
        Install.AddGlobalOption(Opt)
        ' Writes the option object to Dir\ClsTab.xml. A later MyProgramOptions or StartTool on Dir
        ' reads it from there.
        Install.InitializeGlobal(True)
    End Sub

    Private Function AddDim(ByVal Length As Double, ByVal Display As DimDispTypeConstants, ByVal Upper As String, ByVal Lower As String) As Dimension
        ' Draws a horizontal line of Length from (0.1, 0.1) and dimensions it, so the measured
        ' value equals Length.
        Dim NewDim As Dimension = Sheet.Dimensions.AddLength(Sheet.Lines2d.AddBy2Points(0.1, 0.1, 0.1 + Length, 0.1))
        NewDim.DisplayType = Display
        ' For class fits, Upper is the hole class and Lower the shaft class, so ("H7", "") gives a
        ' hole-only fit and ("", "g6") a shaft-only one. For other types they are the tolerance
        ' strings.
        If Display = DimDispTypeConstants.igDimDisplayTypeClassfit Then
            NewDim.HoleClassString = Upper
            NewDim.ShaftClassString = Lower
        Else
            NewDim.PrimaryUpperTolerance = Upper
            NewDim.PrimaryLowerTolerance = Lower
        End If
        Return NewDim
    End Function

    ' Draws the table as the dialog does, with the settings that Setup makes, and keeps them on the sheet.
    Private Function Draw(Optional ByVal Setup As Action(Of TolTableProperties) = Nothing) As TolTableProperties
        ' InitObjects and ReleaseObjects bracket each use of TolTabelle in these tests.
        TolTabelle.InitObjects()
        Dim Props As New TolTableProperties(LanreBex.VALRETIATool.ToolOptions.GlobalConfig)
        If Setup IsNot Nothing Then Setup(Props)
        ' CalculatedPosition makes the corner and the offsets in Props decide where the table
        ' goes, which the placement tests depend on.
        TolTabelle.PositionOption = TolTableProperties.TablePositionOption.CalculatedPosition
        TolTabelle.PasTab_Zeichnen(Props, Nothing)
        ' With False the settings are kept on the working sheet, not the background. RefreshTable
        ' and Delete_PasTab later work from that copy.
        TolTabelle.SavePassTabAttributes(Props.TablePreferences, False)
        TolTabelle.ReleaseObjects()
        Return Props
    End Function

    Private Function Table() As Group
        ' The table is the group named "TolTable". SingleOrDefault gives Nothing once it is
        ' deleted and throws if there are two.
        Return Sheet.Groups.Cast(Of Group).SingleOrDefault(Function(g) g.UserDefinedName = "TolTable")
    End Function

    ' The table's text lines from the top, each as its texts from left to right joined by "|".
    Private Function Rows() As List(Of String)
        ' Group items are 1-based. Only text boxes are kept, so the table's lines are ignored.
        Dim Texts = Enumerable.Range(1, Table.Count).Select(Function(i) Table.Item(i)).OfType(Of TextBox)()
        ' y is rounded to 5 decimals of a metre (0.01 mm) so that texts on one line fall into one
        ' group. The descending y order puts the top line first.
        Return Texts.GroupBy(Function(t) Math.Round(t.y, 5)).OrderByDescending(Function(r) r.Key).
            Select(Function(r) String.Join("|", r.OrderBy(Function(t) t.x).Select(Function(t) t.Text.Trim))).ToList
    End Function

    ' The first column's values from the top (lines that start with a value and a space or class).
    Private Function Values() As String
        ' Header and deviation lines contain "|" and are dropped. The split keeps the value before
        ' any class, so "40.00 H7" becomes "40.00" and "25.00" stays as it is.
        Return String.Join(",", Rows.Where(Function(r) r Like "#*.##*" AndAlso Not r.Contains("|")).Select(Function(r) r.Split(" "c)(0)))
    End Function

    ' Left, bottom, right, top of the table in mm.
    Private Function Area() As Double()
        Dim A(3) As Double
        ' Range returns left, bottom, right and top in metres. Multiplying by 1000 gives mm on the
        ' 420 x 297 sheet.
        Table.Range(A(0), A(1), A(2), A(3))
        Return A.Select(Function(v) Math.Round(v * 1000, 3)).ToArray
    End Function

    <Fact>
    Public Sub DrawListsTheSheetsToleratedDimensionsOnce()
        ' A second language adds the German header line below the English one.
        Draw(Sub(p) p.SecondLanguageWPF = "de-DE")
        ' Each dimension gives three lines: upper deviation with its limit, size with any class,
        ' and lower deviation with its limit. For 12 g6, -0.006 gives 11.994 and -0.017 gives
        ' 11.983. For 40 H7, +0.025 gives 40.025 and 0.000 gives 40.000.
        Assert.Equal({"Size|Deviation|Limits", "Passmaß|Abmaß|Grenzmaß",
                      "-0.006|11.994", "12.00 g6", "-0.017|11.983",
                      "+0.100|25.100", "25.00", "-0.050|24.950",
                      "+0.025|40.025", "40.00 H7", "0.000|40.000"}, Rows)
        ' The table ends 10 mm inside the right edge (420 - 410) and 10 mm below the top (297 -
        ' 287).
        Assert.Equal(410.0, Area(2))
        Assert.Equal(287.0, Area(3))
    End Sub

    <Fact>
    Public Sub RefreshRedrawsInPlaceAndDeleteKeepsSettings()
        Draw(Sub(p) p.SelectPosWPF = Prefs.TablePosition.BottomLeft)
        ' This 8 mm dimension is added after the table is drawn, so only the refresh can bring it
        ' into the table.
        AddDim(0.008, DimDispTypeConstants.igDimDisplayTypeTolerance, "+0.02", "-0.02")
        ' The refresh redraws from the settings that Draw kept on the sheet, including BottomLeft.
        TolTabelle.RefreshTable()
        TolTabelle.ReleaseObjects()
        Assert.Equal("8.00,12.00,25.00,40.00", Values)
        ' Left and bottom stay at 10 mm, so the table is redrawn at the same corner with the new
        ' line added at its top.
        Assert.Equal({10.0, 10.0}, Area.Take(2))
        ' The refresh replaces the old group rather than adding a second one.
        Assert.Single(Sheet.Groups.Cast(Of Group))

        TolTabelle.InitObjects()
        TolTabelle.Delete_PasTab(Nothing)
        TolTabelle.ReleaseObjects()
        Assert.Null(Table)
        ' Deleting the table removes the group but leaves its settings on the sheet.
        Assert.True(Prefs.HasPasTabAttributes(Sheet))
    End Sub

    <Fact>
    Public Sub SheetSettingsWinOverBackgroundSettings()
        ' GetSavedPassTabAttributes fills Location with the place the returned settings came from.
        Dim Location As TolTabelle.EPasTabSaveLocation
        TolTabelle.InitObjects()
        ' True saves to the background sheet, which is why the working sheet has no settings at
        ' the check a few lines below.
        TolTabelle.SavePassTabAttributes(New Prefs With {.SelectPos = Prefs.TablePosition.BottomRight}, True)
        Assert.Equal(Prefs.TablePosition.BottomRight, TolTabelle.GetSavedPassTabAttributes(Location).SelectPos)
        Assert.Equal(TolTabelle.EPasTabSaveLocation.OnBackgroundSheet, Location)
        Assert.Equal("Background1", TolTabelle.BackgroudSheetName)
        Assert.False(Prefs.HasPasTabAttributes(Sheet))

        ' False saves to the working sheet. From then on its TopLeft is read first, even though
        ' the background still holds BottomRight.
        TolTabelle.SavePassTabAttributes(New Prefs With {.SelectPos = Prefs.TablePosition.TopLeft}, False)
        Assert.Equal(Prefs.TablePosition.TopLeft, TolTabelle.GetSavedPassTabAttributes(Location).SelectPos)
        Assert.Equal(TolTabelle.EPasTabSaveLocation.OnSheet, Location)
        Assert.True(TolTabelle.FoundBackgroundSheetOptions)

        ' With the sheet copy cleared, reading falls back to the background copy.
        TolTabelle.ClearWorkingPassTabAttributes()
        Assert.Equal(Prefs.TablePosition.BottomRight, TolTabelle.GetSavedPassTabAttributes(Location).SelectPos)
        Assert.Equal(TolTabelle.EPasTabSaveLocation.OnBackgroundSheet, Location)
        TolTabelle.ReleaseObjects()
    End Sub

    <Fact>
    Public Sub DraftInfoMeasuredWidthsAndUnits()
        Dim Units = CType(App.ActiveDocument, DraftDocument).UnitsOfMeasure
        ' Sets the draft's distance unit to 16 before InitObjects. The check after ReleaseObjects
        ' shows that it is still 16 at the end.
        Units.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = 16
        TolTabelle.InitObjects()
        ' The draft info is the background sheet's name, then the sheet size as height and width
        ' in mm, joined by line feeds.
        Assert.Equal("Background1" & vbLf & "Sheet dimensions" & vbLf & "Height: 297 mm" & vbLf & "Width: 420 mm", TolTabelle.GetDraftInfo)
        Assert.True(TolTabelle.IsSheetAllowedForPMTable)
        ' "2 cm" parses to 0.02 m, compared to 9 decimals. Text that is not a length gives 0.
        Assert.Equal(0.02, TolTabelle.ParseLength("2 cm"), 9)
        Assert.Equal(0.0, TolTabelle.ParseLength("two"))

        Dim Props As New TolTableProperties(LanreBex.VALRETIATool.ToolOptions.GlobalConfig)
        ' Column widths and line height are computed from these five header texts; the first
        ' header has 20 characters.
        TolTabelle.CorrectColWidthAndHeight(Props, New List(Of String) From {"A rather long header", "x", "x", "x", "x"})
        ' (20 + 2 padding blanks) * 0.6 * 3.5 mm text + 2 * 0.5 mm border offset
        Assert.Equal(0.0472, Props.BreiteMassWPF, 9)
        Assert.Equal(0.018, Props.BreiteAbmassWPF, 9)
        Assert.Equal(0.0045, Props.LineHeightWPF, 9)
        ' Measuring the texts leaves no text box on the sheet.
        Assert.Empty(Sheet.TextBoxes.Cast(Of TextBox))

        TolTabelle.ReleaseObjects()
        Assert.Equal(16, Units.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units)
        ' FormatLength(0.5) gives "0.5".
        Assert.Equal("0.5", TolTabelle.FormatLength(0.5))
    End Sub

    <Fact>
    Public Sub OptionsUpgradeVersion0WithBackupAndSaveUserChanges()
        ' The version-0 file gets its own folder so it does not replace the version-1 file in
        ' GlobalDir.
        Dim OldDir As String = Path.Combine(Path.GetTempPath, "ClsTabTests0")
        ' Version 0 has one OffsetX and one OffsetY. The checks further down show OffsetX going to
        ' LeftB and RightT, and OffsetY to TopL and BottomR.
        WriteGlobal(OldDir, New TolTablePreferences0 With {.OffsetX = 0.02, .OffsetY = 0.03, .TabellenForm = Prefs.TableForm.Limits})
        Dim Options As New LanreBex.MyProgramOptions(GlobalDir)
        Dim Upgraded As String = Path.Combine(Options.GlobalPrefsUserPath, "ClsTab.xml")
        ' The upgraded copy in the user path and its .Bak1 backup are deleted first, so the
        ' existence check below proves that this run wrote them.
        File.Delete(Upgraded)
        File.Delete(Upgraded & ".Bak1")
        ' Each of the two reads of the version-0 folder shows exactly one message box, which
        ' ClosingMessageBoxes closes and counts.
        For Run As Integer = 1 To 2
            Assert.Equal(1, ClosingMessageBoxes(Sub() Options = New LanreBex.MyProgramOptions(OldDir)))
        Next
        With Options.GlobalConfig
            Assert.Equal(1, .FilePrefsVersion)
            Assert.Equal({0.02, 0.02, 0.03, 0.03}, { .LeftB, .RightT, .TopL, .BottomR})
            Assert.Equal(Prefs.TableForm.Limits, .TabellenForm)
        End With
        ' And, not AndAlso, so both files are checked.
        Assert.True(File.Exists(Upgraded) And File.Exists(Upgraded & ".Bak1"))
        ' The upgraded file reads as the current version: no second upgrade.
        Assert.Equal(0, ClosingMessageBoxes(Sub() Assert.True(New LanreBex.MyProgramOptions(Options.GlobalPrefsUserPath).HasGlobalPrefs)))

        Options = New LanreBex.MyProgramOptions(GlobalDir)
        Assert.Equal("", Options.GlobalPrefsError)
        ' The value differs from run to run, so a user file left by an earlier run cannot pass the
        ' check.
        Dim Left As Integer = Environment.TickCount Mod 1000 + 1
        Options.PrivateConfig.Form1Left = Left
        Options.SaveMyUserChanges()
        ' A folder without ClsTab.xml still reads the user changes saved before. The global config
        ' is then Nothing, and the error text names the missing file.
        Options = New LanreBex.MyProgramOptions(Path.Combine(GlobalDir, "none"))
        Options.ReadMyUserChanges()
        Assert.Equal(Left, Options.PrivateConfig.Form1Left)
        Assert.Null(Options.GlobalConfig)
        Assert.Contains("ClsTab.xml was not found", Options.GlobalPrefsError)
    End Sub

    <Fact>
    Public Sub DialogModelListsAndSecondLanguage()
        ' "xx-XX" is not in LangList, so SecondLanguageWPF shows the blank entry.
        Dim Props As New TolTableProperties(New Prefs With {.SecondLanguageRow = "xx-XX"})
        Assert.Equal({"", "de-DE"}, Props.LangList)
        Assert.Equal("", Props.SecondLanguageWPF)
        ' Index 4 of the column choices is the size, maximum, minimum layout. Index 2 of the
        ' alignments is Center.
        Assert.Equal("Size, maximum, minimum", Props.TableColumnsList(4).Value)
        Assert.Equal("Center", Props.AlignmentList(2).Value)
        Assert.Equal("Second header line besides en-US: one of de-DE", Props.LangTipWPF)
        ' No language file but the primary one's: only the blank entry.
        Assert.Equal("Second header line besides : one of ", New TolTableProperties(New Prefs With {.PrimaryLanguage = ""}).LangTipWPF)

        Dim Changed As New List(Of String)
        ' Records the names of the properties that raise PropertyChanged, in the order they are
        ' raised.
        AddHandler Props.PropertyChanged, Sub(s, e) Changed.Add(e.PropertyName)
        ' Choosing de-DE loads its five headers. TextHeadersSecLang is raised before
        ' SecondLanguageWPF.
        Props.SecondLanguageWPF = "de-DE"
        Assert.Equal({"Passmaß", "Abmaß", "Höchstmaß", "Mindestmaß", "Grenzmaß"}, Props.TextHeadersSecLang)
        Assert.Equal({"TextHeadersSecLang", "SecondLanguageWPF"}, Changed)

        ' With DoMultiLanguage set, choosing any language stores "all" and shows every secondary
        ' language.
        Props = New TolTableProperties(New Prefs With {.DoMultiLanguage = True, .SecondaryLanguages = "de-DE,fr-FR"})
        Props.SecondLanguageWPF = "de-DE"
        Assert.Equal("all", Props.TablePreferences.SecondLanguageRow)
        Assert.Equal("All secondary languages", Props.SecondLanguageWPF)
        Assert.Equal("Second header line besides en-US: all of de-DE,fr-FR", Props.LangTipWPF)
    End Sub

    <Fact>
    Public Sub DimTolListSortsByValueAndDropsRepeats()
        Dim List As New DimTolList
        ' The entries are the five constructor dimensions plus a 25 mm with +0.2/0, which differs
        ' from the other 25 mm ones only in tolerance.
        Dim Entries = Sheet.Dimensions.Cast(Of Dimension).Select(Function(d) New SEDimTolInfoEx(d, True, 0)).ToList
        Entries.Add(New SEDimTolInfoEx(AddDim(0.025, DimDispTypeConstants.igDimDisplayTypeTolerance, "+0.2", "0"), True, 0))
        For i As Integer = 0 To Entries.Count - 1
            ' Add takes its argument by reference, and VB copies the result back into Entries(i).
            ' That is how the repeated 25 mm entry at index 1 ends up as Nothing.
            List.Add(Entries(i))
        Next
        Assert.Null(Entries(1))
        ' Each key starts with the value padded to ten digits and four decimals, so 12 sorts
        ' before 25 and 40 as text. The nominal 100 mm dimension is the one left with the empty
        ' key. The two 25 mm tolerances stay as two keys.
        Assert.Equal({"", "0000000012.0000:Normal:g6", "0000000025.0000:Normal:+0.100:-0.050", "0000000025.0000:Normal:+0.200:0.000",
                      "0000000040.0000:Normal:H7"}, List.TolList.Keys)
    End Sub

    <Theory>
    <InlineData(Prefs.DimFilterConstants.OnlyTolerances, "25.00")>
    <InlineData(Prefs.DimFilterConstants.OnlyClasses, "12.00,40.00,50.00,50.00")>
    <InlineData(Prefs.DimFilterConstants.TolerancesAndClasses, "12.00,25.00,40.00,50.00,50.00")>
    Public Sub FilterChoosesTheDimensions(ByVal Filter As Prefs.DimFilterConstants, ByVal Expected As String)
        ' Adds a 50 mm fit with both H7 and g6. The class filters list it twice, and the tolerance
        ' filter leaves it out.
        AddDim(0.05, DimDispTypeConstants.igDimDisplayTypeClassfit, "H7", "g6")
        Draw(Sub(p) p.FilterWPF = Filter)
        Assert.Equal(Expected, Values)
    End Sub

    <Theory>
    <InlineData(Prefs.TablePosition.TopLeft, True)>
    <InlineData(Prefs.TablePosition.TopRight, False)>
    <InlineData(Prefs.TablePosition.BottomLeft, True)>
    <InlineData(Prefs.TablePosition.BottomRight, False)>
    Public Sub RowsFollowTheSortWhateverTheCorner(ByVal Corner As Prefs.TablePosition, ByVal Ascending As Boolean)
        ' The InlineData gives each sort order at one top corner and one bottom corner. The row
        ' order follows SortAscendingWPF wherever the table sits.
        Draw(Sub(p)
                 p.SelectPosWPF = Corner
                 p.SortAscendingWPF = Ascending
             End Sub)
        Assert.Equal(If(Ascending, "12.00,25.00,40.00", "40.00,25.00,12.00"), Values)
    End Sub

    <Theory>
    <InlineData(Prefs.TablePosition.TopLeft, 0, 13, 3, 283)>
    <InlineData(Prefs.TablePosition.TopRight, 2, 404, 3, 282)>
    <InlineData(Prefs.TablePosition.BottomLeft, 0, 11, 1, 12)>
    <InlineData(Prefs.TablePosition.BottomRight, 2, 403, 1, 18)>
    Public Sub TableSitsAtItsCorner(ByVal Corner As Prefs.TablePosition, ByVal XSide As Integer, ByVal X As Double, ByVal YSide As Integer, ByVal Y As Double)
        Draw(Sub(p)
                 p.SelectPosWPF = Corner
                 ' The eight offsets all differ, 11 to 18 mm, so each expected number shows which
                 ' two apply. For TopRight, right is 420 - 16 = 404 (RightT) and top is 297 - 15 =
                 ' 282 (TopR). For BottomRight, right is 420 - 17 = 403 (RightB) and bottom is 18
                 ' (BottomR).
                 p.LeftBWPF = 0.011 : p.BottomLWPF = 0.012 : p.LeftTWPF = 0.013 : p.TopLWPF = 0.014
                 p.TopRWPF = 0.015 : p.RightTWPF = 0.016 : p.RightBWPF = 0.017 : p.BottomRWPF = 0.018
             End Sub)
        ' XSide and YSide index Area: 0 left, 1 bottom, 2 right, 3 top.
        Assert.Equal({X, Y}, {Area(XSide), Area(YSide)})
    End Sub

    <Theory>
    <InlineData(Prefs.TablePosition.BottomRight)>
    <InlineData(Prefs.TablePosition.TopLeft)>
    Public Sub AutoDockPutsTheTableOnTheTitleBlock(ByVal Corner As Prefs.TablePosition)
        With Sheet.Background.Lines2d
            ' The background gets a frame from 20 to 410 mm by 10 to 287 mm, plus a line at 50 mm
            ' height running from 230 to 410 mm on the right.
            .AddBy2Points(0.02, 0.01, 0.41, 0.01) : .AddBy2Points(0.41, 0.01, 0.41, 0.287)
            .AddBy2Points(0.41, 0.287, 0.02, 0.287) : .AddBy2Points(0.23, 0.05, 0.41, 0.05)
        End With
        Draw(Sub(p)
                 p.SelectPosWPF = Corner
                 p.AutoAlignWPF = True
             End Sub)
        ' For both corners the table ends at the frame's right edge (410) and sits on the 50 mm
        ' line.
        Assert.Equal({410.0, 50.0}, {Area(2), Area(1)})
    End Sub

End Class
