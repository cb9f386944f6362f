' The ClsTab tool on the Solid Edge stand-in: the host's part (application, draft with toleranced
' and class dimensions, global preferences, the tool's start), then the table functions as the absent
' dialog calls them: draw, refresh, delete, each followed by the table read back from the sheet.
' Arguments change the settings: a corner (TopLeft, TopRight, BottomLeft, BottomRight), a table
' form (Tolerances, Limits, TolerancesLimits, ToleranceUpperLower, UpperLower), a filter
' (OnlyTolerances, OnlyClasses, TolerancesAndClasses), "desc", "auto", "headerbottom", a second
' language (de-DE), or "all:" and a list of them (all:de-DE,fr-FR).

Module Program

    Sub Main(ByVal Args() As String)
        ' Host's part
        Dim App As New SolidEdgeFramework_VALRETIA.Application
        Dim Draft As SolidEdgeDraft_VALRETIA.DraftDocument = App.Documents.Add("SolidEdge.DraftDocument")
        Dim Here As String = AppDomain.CurrentDomain.BaseDirectory
        App.SetGlobalParameter(CType(99, SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants), Path.Combine(Here, "SEClasses.txt"))
        Dim Sheet As SolidEdgeDraft_VALRETIA.Sheet = Draft.ActiveSheet
        ' Frame and title block on the background sheet (A3 wide).
        With Sheet.Background.Lines2d
            .AddBy2Points(0.02, 0.01, 0.41, 0.01) : .AddBy2Points(0.41, 0.01, 0.41, 0.287)
            .AddBy2Points(0.41, 0.287, 0.02, 0.287) : .AddBy2Points(0.02, 0.287, 0.02, 0.01)
            .AddBy2Points(0.23, 0.01, 0.23, 0.05) : .AddBy2Points(0.23, 0.05, 0.41, 0.05)
        End With
        AddDim(Sheet, 0.025, DimDispTypeConstants.igDimDisplayTypeTolerance, "+0.1", "-0.05")
        AddDim(Sheet, 0.025, DimDispTypeConstants.igDimDisplayTypeTolerance, "+0.1", "-0.05")
        AddDim(Sheet, 0.04, DimDispTypeConstants.igDimDisplayTypeClassfit, "H7", "")
        AddDim(Sheet, 0.012, DimDispTypeConstants.igDimDisplayTypeClassfit, "", "g6")
        AddDim(Sheet, 0.06, DimDispTypeConstants.igDimDisplayTypeLimits, "+0.03", "0")
        AddDim(Sheet, 0.1, DimDispTypeConstants.igDimDisplayTypeNominal, "", "")
        ' The installation's global preferences (current version), written once.
        Dim GlobalPath As String = Path.Combine(Here, "Preferences")
        If Not File.Exists(Path.Combine(GlobalPath, "ClsTab.xml")) Then
            Dim Install As New VALRETIA.Framework.Config.ProgramOptions("ClsTab") With {.GlobalFileName = Path.Combine(GlobalPath, "ClsTab.xml")}
            Install.AddGlobalOption(New TolTablePreferences With {.FilePrefsVersion = 1})
            Install.InitializeGlobal(True)
        End If
        Console.WriteLine("Start, preference error: """ & LanreBex.VALRETIATool.StartTool(App, "en-US", GlobalPath) & """")

        ' The dialog's part
        TolTabelle.InitObjects()
        Console.WriteLine(TolTabelle.GetDraftInfo().Replace(vbLf, " | "))
        Dim Props As New TolTableProperties(LanreBex.VALRETIATool.ToolOptions.GlobalConfig)
        For Each Arg As String In Args
            Select Case Arg.ToLower
                Case "desc" : Props.SortAscendingWPF = False
                Case "auto" : Props.AutoAlignWPF = True
                Case "headerbottom" : Props.ColumnHeaderAtBottomWPF = True
                Case Else
                    If Arg.StartsWith("all:") Then
                        ' Second header line in all the languages listed after "all:".
                        Props.TablePreferences.DoMultiLanguage = True
                        Props.TablePreferences.SecondaryLanguages = Arg.Substring(4)
                        Props.SecondLanguageWPF = "all"
                    ElseIf [Enum].IsDefined(GetType(TolTablePreferences.TablePosition), Arg) Then
                        Props.SelectPosWPF = [Enum].Parse(GetType(TolTablePreferences.TablePosition), Arg)
                    ElseIf [Enum].IsDefined(GetType(TolTablePreferences.TableForm), Arg) Then
                        Props.TabellenFormWPF = [Enum].Parse(GetType(TolTablePreferences.TableForm), Arg)
                    ElseIf [Enum].IsDefined(GetType(TolTablePreferences.DimFilterConstants), Arg) Then
                        Props.FilterWPF = [Enum].Parse(GetType(TolTablePreferences.DimFilterConstants), Arg)
                    Else
                        Props.SecondLanguageWPF = Arg
                    End If
            End Select
        Next
        Console.WriteLine("Second languages found: " & String.Join(",", Props.LangList.Skip(1)))
        TolTabelle.CorrectColWiths(Props, New List(Of String) From {"Size", "Deviation", "Maximum", "Minimum", "Limits"})
        TolTabelle.PositionOption = TolTableProperties.TablePositionOption.CalculatedPosition
        TolTabelle.PasTab_Zeichnen(Props, Nothing)
        TolTabelle.SavePassTabAttributes(Props.TablePreferences, False)
        TolTabelle.ReleaseObjects()
        PrintTable("Drawn", Sheet, Props.TablePreferences.TableGroupNames)

        AddDim(Sheet, 0.008, DimDispTypeConstants.igDimDisplayTypeTolerance, "+0.02", "-0.02")
        TolTabelle.RefreshTable()
        TolTabelle.ReleaseObjects()
        PrintTable("Refreshed after adding 8 +0.02/-0.02", Sheet, Props.TablePreferences.TableGroupNames)

        TolTabelle.InitObjects()
        TolTabelle.Delete_PasTab(Nothing)
        TolTabelle.ClearWorkingPassTabAttributes()
        TolTabelle.ReleaseObjects()
        PrintTable("Deleted", Sheet, Props.TablePreferences.TableGroupNames)
        Console.WriteLine("Settings left on the sheet: " & TolTablePreferences.HasPasTabAttributes(Sheet).ToString)
    End Sub

    Private Sub AddDim(ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal Length As Double, ByVal Display As DimDispTypeConstants, ByVal Upper As String, ByVal Lower As String)
        Dim Line As Line2d = Sheet.Lines2d.AddBy2Points(0.1, 0.1 + Sheet.Dimensions.Count * 0.02, 0.1 + Length, 0.1 + Sheet.Dimensions.Count * 0.02)
        Dim NewDim As Dimension = Sheet.Dimensions.AddLength(Line)
        NewDim.DisplayType = Display
        If Display = DimDispTypeConstants.igDimDisplayTypeClassfit Then
            NewDim.HoleClassString = Upper
            NewDim.ShaftClassString = Lower
        Else
            NewDim.PrimaryUpperTolerance = Upper
            NewDim.PrimaryLowerTolerance = Lower
        End If
    End Sub

    ''' <summary>The table group's area in mm and its texts, row by row from the top.</summary>
    Private Sub PrintTable(ByVal Title As String, ByVal Sheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal GroupName As String)
        Console.WriteLine("== " & Title)
        For Each G As Group In Sheet.Groups
            If G.UserDefinedName <> GroupName Then Continue For
            Dim X1, Y1, X2, Y2 As Double
            G.Range(X1, Y1, X2, Y2)
            Console.WriteLine(String.Format("Table ({0:0.#}, {1:0.#}) to ({2:0.#}, {3:0.#}) mm", X1 * 1000, Y1 * 1000, X2 * 1000, Y2 * 1000))
            Dim Texts = Enumerable.Range(1, G.Count).Select(Function(i) G.Item(i)).OfType(Of TextBox)().ToList
            For Each Row In Texts.GroupBy(Function(t) Math.Round(t.y * 1000)).OrderByDescending(Function(r) r.Key)
                Console.WriteLine("  " & String.Join(" | ", Row.OrderBy(Function(t) t.x).Select(Function(t) t.Text)))
            Next
            Return
        Next
        Console.WriteLine("No table on " & Sheet.Name)
    End Sub

End Module
