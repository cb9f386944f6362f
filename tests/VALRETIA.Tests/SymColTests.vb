Imports VALRETIA.SETool.Tool11
Imports VALRETIA.Framework.Config
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SymType = SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants

''' <summary>
''' The SymCol tool (003) on the Solid Edge stand-in. Command 0 runs with its dialog switched off,
''' since the dialog hosts WPF, which does not run here.
''' </summary>
Public Class SymColTests

    ''' <summary>Starts the tool on a new draft, as the host does; the sheet is ISO A3 wide.</summary>
    Private Shared Function NewDraft(ParamArray Symbols As String()) As DraftDocument
        Dim App As New Application
        Dim Draft As DraftDocument = App.Documents.Add("SolidEdge.DraftDocument")
        For i As Integer = 0 To Symbols.Length - 1
            ' Symbols are placed 20 mm apart along x, at 200 mm height.
            AddSymbol(Draft.ActiveSheet, 0.02 * i, Symbols(i))
        Next
        ' An empty folder is passed as the global folder, and the dialog of command 0 is switched
        ' off before each run.
        StartTool(App, "en-US", "")
        MyCommands.CommandDefinitions(0).DoDialog = False
        Return Draft
    End Function

    ''' <summary>
    ''' "roughness[;method]" gives a symbol with removal required; a letter a keyed placeholder, ""
    ''' a basic symbol without text (a placeholder without key).
    ''' </summary>
    Private Shared Function AddSymbol(ByVal Sheet As Sheet, ByVal x As Double, ByVal Text As String) As SurfaceFinishSymbol
        Dim Symbol As SurfaceFinishSymbol = Sheet.SurfaceFinishSymbols.AddByTerminator(Sheet.Points2d.Add(x, 0.2), x, 0.2)
        If Text.Length <= 1 Then
            ' A single letter makes a keyed placeholder symbol carrying the letter as its text. An
            ' empty string makes the basic symbol.
            Symbol.SurfaceFinishSymbol = If(Text = "", SymType.igDimSurfaceTexureBasic, SymType.igDimSurfaceTextureNonDisplaySymbol)
            Symbol.Requirements = Text
        Else
            Symbol.SurfaceFinishSymbol = SymType.igDimSurfaceTextureRemovalRequired
            ' Only the parts before and after the first ";" are used.
            Symbol.SamplingLength = Text.Split(";"c)(0)
            If Text.Contains(";") Then Symbol.ProductionMethod = Text.Split(";"c)(1)
        End If
        Return Symbol
    End Function

    Private Shared Sub LinkModel(ByVal Draft As DraftDocument, ByVal DefaultSymbol As String, ByVal Placeholder As String)
        ' Links a model and gives it the two custom properties read from the model: the default
        ' symbol and the placeholder value.
        Dim Custom As Properties = CType(Draft.ModelLinks.Add("shaft.par").ModelDocument, SolidEdgeDocument).Properties.Item("Custom")
        Custom.Add("Surfaces", DefaultSymbol)
        Custom.Add("GeneralSymbol", Placeholder)
        ' Switches the shared global config to read general data from the linked model.
        ToolOptions.GlobalConfig.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model
    End Sub

    Private Shared Function SummaryGroups(ByVal Draft As DraftDocument) As List(Of Group)
        Return Draft.ActiveSheet.Groups.Cast(Of Group).Where(Function(g) g.UserDefinedName = ToolOptions.GlobalConfig.GroupName).ToList
    End Function

    ''' <summary>The summary group read back: texts as they are, symbols as [text/method], points left out.</summary>
    Private Shared Function SummaryText(ByVal Draft As DraftDocument) As String
        Dim Parts As New List(Of String)
        ' Exactly one summary group must exist; Single throws otherwise.
        For Each Member As Object In SummaryGroups(Draft).Single.Members
            If TypeOf Member Is TextBox Then Parts.Add(CType(Member, TextBox).Text)
            If TypeOf Member Is SurfaceFinishSymbol Then
                Dim s As SurfaceFinishSymbol = CType(Member, SurfaceFinishSymbol)
                ' For example, text "Ra 1,6" with method "geschliffen" reads as "[Ra
                ' 1,6/geschliffen]".
                Parts.Add("[" & s.Requirements & If(s.ProductionMethod = "", "", "/" & s.ProductionMethod) & "]")
            End If
        Next
        Return String.Join(" ", Parts)
    End Function

    Private Shared Function GroupCorner(ByVal Draft As DraftDocument) As Double()
        Dim x1, y1, x2, y2 As Double
        SummaryGroups(Draft).Single.Range(x1, y1, x2, y2)
        ' Rounded to 6 decimals of a metre so that float noise cannot break the comparison.
        Return {Math.Round(x1, 6), Math.Round(y1, 6)}
    End Function

    <Fact>
    Public Sub SummaryFromModelThroughCommand()
        ' The duplicate "Ra 3,2", "WN238 Ra 1" and "Ra 0,4;Lackiert" do not appear in the summary.
        ' "x" is the placeholder, keyed x.
        Dim Draft As DraftDocument = NewDraft("Rz 16", "Ra 3,2", "Ra 1,6;geschliffen", "x", "Ra 3,2", "WN238 Ra 1", "Ra 0,4;Lackiert")
        ' "(1)Ra 6,3" becomes the leading default. The placeholder "(x)(2)Rz 25" matches key x, so
        ' "= [Rz  25]" follows the empty placeholder symbol.
        LinkModel(Draft, "(1)Ra 6,3", "(x)(2)Rz 25")

        MyCommands.StartCommand(0)

        ' default ( sorted symbols, placeholder = its value ); duplicates and exclusions left out
        Assert.Equal("[Ra  6,3] ( [Ra 1,6/geschliffen] [Ra 3,2] [Rz 16] [] = [Rz  25] )", SummaryText(Draft))
        ' The count stays at the seven symbols that NewDraft placed.
        Assert.Equal(7, Draft.ActiveSheet.SurfaceFinishSymbols.Count)
        ' Without a dialog the command ends by itself.
        Assert.Null(MyCommands.CurrentCommand)
    End Sub

    <Fact>
    Public Sub UnmatchedPlaceholderShowsQuestionMarks()
        Dim Draft As DraftDocument = NewDraft("y")
        ' The model's placeholder is keyed x but the sheet's is y, so no value matches and "??"
        ' follows "=".
        LinkModel(Draft, "Ra3,2 poliert", "(x)Rz 25")
        MyCommands.StartCommand(0)
        Assert.Equal("[Ra  3,2/poliert] ( [] = ?? )", SummaryText(Draft))
    End Sub

    <Fact>
    Public Sub BrokenLinkAbortsWithMessageOrAsks()
        Dim Draft As DraftDocument = NewDraft("Ra 3,2")
        ToolOptions.GlobalConfig.DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model
        ' With no model linked, one message box is shown and the command ends.
        Assert.Equal(1, ClosingMessageBoxes(Sub() MyCommands.StartCommand(0)))
        Assert.Null(MyCommands.CurrentCommand)

        ' With StopAtModelError off, the command keeps running after the error and draws no
        ' summary.
        ToolOptions.GlobalConfig.DataSourceStopAtModelError = False

        MyCommands.StartCommand(0)
        Dim First As CommandHandler = MyCommands.CurrentCommand
        Assert.True(First.BehaviorHnd.IsActive)
        Assert.Empty(SummaryGroups(Draft))

        ' A new start ends the running command first; TerminateCommand ends the new one.
        MyCommands.StartCommand(0)
        Assert.False(First.IsStarted)
        Assert.False(First.BehaviorHnd.IsActive)
        MyCommands.TerminateCommand()
        Assert.Null(MyCommands.CurrentCommand)
    End Sub

    <Fact>
    Public Sub PositionByPaperSizeThenKeptAcrossRuns()
        Dim Draft As DraftDocument = NewDraft("Ra 3,2", "")
        LinkModel(Draft, "(1)Ra 6,3", "")
        ' A4 wide puts the first summary corner at (87, 100) mm.
        Draft.ActiveSheet.SheetSetup.SheetSizeOption = SolidEdgeConstants_VALRETIA.PaperSizeConstants.igIsoA4Wide
        MyCommands.StartCommand(0)
        Assert.Equal({0.087, 0.1}, GroupCorner(Draft))

        ' Moves the summary 50 mm right and 20 mm up.
        SummaryGroups(Draft).Single.Move(0, 0, 0.05, 0.02)
        ' The offset kept on the sheet (0 here, as the stand-in draws where asked) is added to the group's corner.
        ToolOptions.SaveAttributesToSheet(Draft.ActiveSheet, "SymColDefault", "SymbolPosDiff", New VALRETIA.Framework.Geometry.Point2D With {.x = 0.001})
        MyCommands.StartCommand(0)
        ' 0.087 + 0.05 + 0.001 = 0.138 and 0.1 + 0.02 = 0.12. The move is kept, and the saved
        ' 0.001 is added in x.
        Assert.Equal({0.138, 0.12}, GroupCorner(Draft))
        ' With no placeholder value given, the default Rz10 follows "=".
        Assert.Equal("[Ra  6,3] ( [Ra 3,2] [] = [Rz10] )", SummaryText(Draft))
    End Sub

    <Fact>
    Public Sub SymbolsParsedAndOrdered()
        Dim Parsed As New SurfFinishSymb
        ' "(3)" gives the old symbol type, and "/" splits lines that are joined by vbCr. "Ra 3,2"
        ' comes out with two spaces, as in the summaries.
        Parsed.GetSymbolFromString("(3)Ra 3,2/Rz 12;ground/geschliffen")
        Assert.Equal(SymType.igDimSurfaceTextureOldSymbol, Parsed.SurfaceFinishSymbol)
        Assert.Equal("Ra  3,2" & vbCr & "Rz 12", Parsed.SamplingLength)
        Assert.Equal("ground" & vbCr & "geschliffen", Parsed.ProductionMethod)
        ' This text gives the removal-prohibited type with no roughness text.
        Parsed.GetSymbolFromString("Previous Production State")
        Assert.Equal(SymType.igDimSurfaceTexureRemovalProhibited, Parsed.SurfaceFinishSymbol)
        Assert.Equal("", Parsed.SamplingLength)

        ' The blank entry gives no placeholder, so index 1 is the "(A)" one. An upper-case letter
        ' is not taken as a key and stays in the text.
        Dim Placeholders As List(Of SurfFinishSymb) = SurfFinishSymb.GetSymbolsForPlaceholders(New List(Of String) From {"(a)(1)Rz 16", " ", "(A)Ra 1"})
        Assert.Equal({"a", ""}, Placeholders.Select(Function(p) p.PlaceholderKey))
        Assert.Equal("(A)Ra", Placeholders(1).SamplingLength)

        ' Read from a sheet: Ra before Rz before the rest, each by value; equal only when read alike.
        Dim Sheet As Sheet = New Application().Documents.Add().ActiveSheet
        Dim Read As New List(Of SurfFinishSymb)
        ' "Ra3,2" and "Ra 3,2" read alike, and "N8" reads as "N 8". That is why the sort below
        ' shows two equal Ra 3,2 entries.
        For Each Text As String In {"N8", "Rz 1", "Ra3,2", "Ra 0,8", "Ra 3,2"}
            Read.Add(New SurfFinishSymb)
            Read.Last.ReadValues(AddSymbol(Sheet, 0, Text))
        Next
        Read.Sort()
        Assert.Equal({"Ra 0,8", "Ra 3,2", "Ra 3,2", "Rz 1", "N 8"}, Read.Select(Function(s) s.SamplingLength))
        Assert.True(Read(1) = Read(2))
        ' Parsed came from GetSymbolFromString, not ReadValues, so = is False even when it is
        ' compared with itself.
        Assert.False(Parsed = Parsed)
    End Sub

    <Fact>
    Public Sub ExclusionsSparePlaceholders()
        Dim Sheet As Sheet = New Application().Documents.Add().ActiveSheet
        ' "z" is a placeholder. The default exclusions drop the entry with three spaces and
        ' "Lackiert rot", but keep "Ra 1;lackiert" and "manufacturing allowance 2".
        For Each Text As String In {"manufacturing   allowance", "manufacturing allowance 2", "Ra 1;lackiert", "Ra 2;Lackiert rot", "z"}
            AddSymbol(Sheet, 0, Text)
        Next
        Dim Prefs As New ToolGlobalPreferences
        Prefs.ListProductionMethodExcludes.Add("")
        ' An empty pattern now excludes every symbol but the placeholder.
        Assert.Equal({""}, getSymbols(Sheet, Prefs).Values.Select(Function(s) s.SamplingLength))
        ' Removing the empty pattern brings back the default exclusions alone.
        Prefs.ListProductionMethodExcludes.Remove("")
        Assert.Equal({"manufacturing allowance 2", "Ra 1", ""}, getSymbols(Sheet, Prefs).Values.Select(Function(s) s.SamplingLength))
    End Sub

    <Fact>
    Public Sub GlobalPreferencesUpgradedFromVersion0()
        Dim Folder As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        ' Version 0 keeps positions in separate fields per paper, such as PosX_A3 and PosY_A4_P.
        Dim Old As New ToolGlobalPreferences0 With {.GroupName = "Summary", .PosX_A3 = 0.3, .PosY_A4_P = 0.05,
            .DataSourceForGeneralData = ToolGlobalPreferences.GeneralDataSource.Model, .ListSurfaceRoughness = New List(Of String) From {"Rz 4"}}
        Dim OldFile As New ProgramOptions("SymCol") With {.GlobalFileName = Path.Combine(Folder, "SymCol.xml")}
        OldFile.AddGlobalOption(Old)
        Assert.True(OldFile.InitializeGlobal(True))

        ' Reading the folder upgrades the file. PosX_A3 goes to A3 wide StartX, PosY_A4_P goes to
        ' A4 tall StartY, and A5 wide gets no entry.
        Dim Prefs As ToolGlobalPreferences = New MyProgramOptions(Folder).GlobalConfig
        Assert.Equal(1, Prefs.FilePrefsVersion)
        Assert.Equal("Summary", Prefs.GroupName)
        Assert.Equal(ToolGlobalPreferences.GeneralDataSource.Model, Prefs.DataSourceForGeneralData)
        Assert.Equal({"Rz 4"}, Prefs.ListSurfaceRoughness)
        Assert.Equal(0.3, Prefs.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA3Wide).StartX)
        Assert.Equal(0.05, Prefs.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA4Tall).StartY)
        Assert.Null(Prefs.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA5Wide))

        ' The upgraded preferences written back are read as version 1, not upgraded again.
        Prefs.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA3Wide).StartX = 0.25
        Dim NewFile As New ProgramOptions("SymCol") With {.GlobalFileName = OldFile.GlobalFileName}
        NewFile.AddGlobalOption(Prefs)
        Assert.True(NewFile.InitializeGlobal(True))
        Assert.Equal(0.25, New MyProgramOptions(Folder).GlobalConfig.StartPos.LookupByPaperSize(ToolGlobalPreferences.PaperSize.IsoA3Wide).StartX)
    End Sub

    <Fact>
    Public Sub FloatingDialogHiddenWhileHostMinimized()
        Dim Draft As DraftDocument = NewDraft("Ra 3,2")
        With MyCommands.CommandDefinitions(0)
            .DoDialog = True
            .DialogFloating = True
            ' A plain Windows Forms form stands in for the dialog type, so the dialog path runs
            ' without WPF.
            .DialogTypes = New List(Of Type) From {GetType(Windows.Forms.Form)}
        End With
        MyCommands.StartCommand(0)
        Dim Dialog As Windows.Forms.Form = MyCommands.CurrentCommand.ActiveDialog
        Assert.True(Dialog.Visible)
        ' Minimizing the host window and running one idle pass hides the floating dialog.
        SEApplication.WindowState = SolidEdgeConstant_VALRETIA.seWindowState.seWindowStateMinimized
        SEApplication.DoIdle()
        Assert.False(Dialog.Visible)
        MyCommands.TerminateCommand()
    End Sub

    <Fact>
    Public Sub HighlightSetsFetchedAgainAfterDelete()
        Dim App As New Application
        Dim Draft As DraftDocument = App.Documents.Add("SolidEdge.DraftDocument")
        ' One highlight set exists before the first InitHighlight. The count is 3 after the first
        ' call and 1 after the second.
        Draft.HighlightSets.Add()
        InitHighlight(App)
        Assert.Equal(3, Draft.HighlightSets.Count)
        InitHighlight(App)
        Assert.Equal(1, Draft.HighlightSets.Count)
        InitHighlight(App)
        oFirstElement = Draft.ActiveSheet
        ' After the third call, UpdateHighlight1 draws the first element, here the active sheet,
        ' into the set at index 2.
        UpdateHighlight1()
        Assert.Equal({Draft.ActiveSheet}, Draft.HighlightSets.Item(2).DrawnItems)
    End Sub

    <Fact>
    Public Sub PrivatePreferencesSavedAndRead()
        ' The user's file outlives the run: a new position each time, so an old file can't pass.
        Dim Left As Integer = Environment.TickCount And &HFFFF
        Dim Options As New MyProgramOptions("")
        Options.PrivateConfig.Form1Left = Left
        Options.PrivateConfig.Form1Top = 45
        Options.SaveMyUserChanges()
        Dim Again As New MyProgramOptions("")
        Again.ReadMyUserChanges()
        Assert.Equal({Left, 45}, {Again.PrivateConfig.Form1Left, Again.PrivateConfig.Form1Top})
    End Sub

    <Fact>
    Public Sub UnknownLanguageFallsBackToDefault()
        Dim Info As New VALRETIAToolInfo
        ' An unknown language shows one message box, after which the language falls back to en-US.
        Assert.Equal(1, ClosingMessageBoxes(Sub() Info.SetLanguage("xx-XX")))
        Assert.Equal("en-US", Info.GetLanguage)
    End Sub

    <Fact>
    Public Sub ToolInfoAndCommandListFromLanguageFile()
        Dim Info As New VALRETIAToolInfo
        Assert.Equal("en-US", Info.GetLanguage)
        Assert.Equal("Surface Texture Summary", Info.GetToolName)
        NewDraft()
        Dim Cmd As CommandDefinition = MyCommands.CommandDefinitions.Single
        Assert.Equal({"Surface Texture Summary", "VALRETIA Tools"}, {Cmd.CommandText, Cmd.CommandGroup})
        ' GetActivation gives 1 for command 0 and 0 for index 1, where no command is defined.
        Assert.Equal({1, 0}, {MyCommands.GetActivation(0, SEApplication), MyCommands.GetActivation(1, SEApplication)})
    End Sub

End Class
