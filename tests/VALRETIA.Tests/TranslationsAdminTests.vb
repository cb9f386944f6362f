Imports BrightIdeasSoftware
Imports TranslationsAdmin

' The shipped Preferences/Translations.xml: EN and DE; INTERN, MENU (Open, Save, Close in both,
' Help in EN only) and DIALOG (Title, OK, Cancel in both); 19 translations with the category names.
Public Class TranslationsAdminTests

    Private Shared Function CopyShipped() As String
        Dim Dir = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
        Directory.CreateDirectory(Path.Combine(Dir, "Preferences"))
        Dim Target = Path.Combine(Dir, "Preferences", "Translations.xml")
        ' Each test gets its own copy of the shipped file in a new folder with a GUID name, so
        ' edits and saves never touch the file next to the test binaries or another test's copy.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Preferences", "Translations.xml"), Target)
        Return Target
    End Function

    ' Starts the window as the program does, from a folder that holds Preferences/Translations.xml,
    ' chooses category MENU and language DE, runs the check, then restores the working folder.
    Private Shared Sub WithForm(Check As Action(Of FormTransAdmin, String))
        Dim XmlFile = CopyShipped()
        Dim OldDir = Environment.CurrentDirectory
        ' The form's texts are checked against English strings (for example "Save" and
        ' "Translations"), so the UI culture is fixed before the form is built.
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        ' Two GetDirectoryName calls turn <temp>/<guid>/Preferences/Translations.xml into
        ' <temp>/<guid>, so the relative folder Preferences that the form reads from resolves to
        ' the copy.
        Environment.CurrentDirectory = Path.GetDirectoryName(Path.GetDirectoryName(XmlFile))
        Dim F As New FormTransAdmin
        Try
            F.Show()
            Check(F, XmlFile)
        Finally
            ' Runs even when an assertion fails, so the working folder is restored and later tests
            ' do not start inside this temporary folder.
            F.Dispose()
            Environment.CurrentDirectory = OldDir
        End Try
    End Sub

    ''' <summary>
    ''' Private instance members, used both for the form's handlers and for its private field MyNLS.
    ''' </summary>
    Private Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    ' Calls one of the form's own handlers or methods, as the form itself does.
    Private Shared Sub CallPrivate(F As FormTransAdmin, Name As String, ParamArray Args As Object())
        ' GetMethod returns Nothing for an unknown name, which ends in a NullReferenceException
        ' here; exceptions from the called method arrive wrapped in a TargetInvocationException.
        GetType(FormTransAdmin).GetMethod(Name, Hidden).Invoke(F, Args)
    End Sub

    Private Shared Function Row(List As DataListView, Index As Integer) As String()
        ' SubItems(0) holds the item's own text, so the array starts with the key column followed
        ' by the other cells.
        Return List.Items(Index).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Select(Function(S) S.Text).ToArray
    End Function

    <Fact>
    Public Sub StartReadsLocalFileAndLanguageTexts()
        WithForm(Sub(F, XmlFile)
                     Assert.Equal("Translations", F.Text)
                     ' The three categories are INTERN, MENU and DIALOG; 19 is the total
                     ' translation count from the header comment.
                     Assert.Equal("Translations.xml from the local folder Preferences" & vbCrLf & "3 categories, 2 languages, 19 translations", F.LblInfo.Text)
                     Assert.Equal("Save", F.BtnSave.Text)
                     Assert.False(F.BtnSave.Enabled)
                     Assert.Equal(3, F.CboCategory.Items.Count)
                     Assert.False(F.MenuDeleteCat.Enabled)
                 End Sub)
    End Sub

    <Fact>
    Public Sub CategoryShowsKeysWithLanguageCountAndEnText()
        WithForm(Sub(F, XmlFile)
                     F.CboCategory.SelectedIndex = 1
                     Assert.Equal({"Key", "Text", "Languages"}, F.LangKeyList.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text))
                     Assert.Equal({"Open", "Open file", "2"}, Row(F.LangKeyList, 0))
                     ' Row 3 follows Open, Save and Close; Help exists only in EN, so its language
                     ' count is 1.
                     Assert.Equal({"Help", "Help", "1"}, Row(F.LangKeyList, 3))
                     ' The two language columns are the primary language and the language chosen
                     ' in CboLang, which starts on EN as well.
                     Assert.Equal({"Key", "EN", "EN"}, F.TranslationList.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text))
                     Assert.Equal({"Open", "Open file", "Open file"}, Row(F.TranslationList, 0))
                     Assert.True(F.MenuDeleteCat.Enabled)
                     ' Expected to stay disabled while EN is the chosen language; once DE is
                     ' chosen the test below expects it enabled.
                     Assert.False(F.MenuDeleteLang.Enabled)
                     ' Right click on a key row: no key is removed from the primary language either.
                     CallPrivate(F, "DecideRightClickMenu", F.LangKeyList.Items(0), Nothing)
                     Assert.False(F.MenuDeleteKeyLang.Enabled)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SecondLanguageShowsItsTexts()
        WithForm(Sub(F, XmlFile)
                     F.CboCategory.SelectedIndex = 1
                     F.CboLang.SelectedIndex = 1
                     Assert.Equal("DE", F.TranslationList.Columns(2).Text)
                     Assert.Equal("German", F.TranslationList.AllColumns(2).ToolTipText)
                     Assert.Equal({"Open", "Open file", "Datei öffnen"}, Row(F.TranslationList, 0))
                     ' Help has no DE text, so the chosen-language cell is empty while the EN
                     ' column still shows the text.
                     Assert.Equal({"Help", "Help", ""}, Row(F.TranslationList, 3))
                     Assert.True(F.MenuDeleteLang.Enabled)
                 End Sub)
    End Sub

    ' What MenuDeleteLang_Click does after its confirmation, for a language that is not the last.
    <Fact>
    Public Sub DeletedLanguageLeavesTheOthersToChoose()
        WithForm(Sub(F, XmlFile)
                     ' FR is added first so that two languages remain after DE goes. The
                     ' translations are removed before the language itself, the same order the
                     ' language test below uses.
                     F.Translations.AddLanguage("FR", "French")
                     F.Translations.DeleteAllTranslationsForLanguage("DE")
                     F.Translations.DelLanguage("DE")
                     ' The form's private MyNLS value is passed back in, so combos and columns are
                     ' rebuilt from the edited data.
                     CallPrivate(F, "InitTablesAndCombos", GetType(FormTransAdmin).GetField("MyNLS", Hidden).GetValue(F))
                     F.CboLang.SelectedIndex = 1
                     ' After DE is removed, index 1 of CboLang points to FR.
                     Assert.Equal({"EN", "FR"}, F.CboLang.Items.Cast(Of Object).Select(Function(L) CStr(L.Name)))
                     Assert.Equal("French", F.TranslationList.AllColumns(2).ToolTipText)
                 End Sub)
    End Sub

    ' What the list raises when a cell of the second language has been edited.
    Private Shared Sub EditCell(F As FormTransAdmin, RowIndex As Integer, NewText As String)
        Dim Item = DirectCast(F.TranslationList.Items(RowIndex), OLVListItem)
        ' The old value is the current text of the chosen-language cell (index 2), and the new
        ' value is the edited text.
        Dim Args As New CellEditEventArgs(Item, Item.SubItems(2).Text, NewText)
        CallPrivate(F, "TranslationList_CellEditFinished", F.TranslationList, Args)
    End Sub

    <Fact>
    Public Sub EditInPlaceStoresTextAndEnablesSave()
        WithForm(Sub(F, XmlFile)
                     F.CboCategory.SelectedIndex = 1
                     F.CboLang.SelectedIndex = 1
                     ' "Datei öffnen" is already the DE text of Open, so this edit changes nothing
                     ' and Save is expected to stay disabled.
                     EditCell(F, 0, "Datei öffnen")
                     Assert.False(F.BtnSave.Enabled)
                     EditCell(F, 3, "Hilfe")
                     ' Help had no DE row before, so this edit adds a translation rather than
                     ' changing one.
                     Assert.Equal("Hilfe", F.Translations.GetTranslation("MENU", "DE", "Help"))
                     Assert.True(F.BtnSave.Enabled)
                 End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesSchemaAndReloadsSameContent()
        WithForm(Sub(F, XmlFile)
                     F.CboCategory.SelectedIndex = 1
                     F.CboLang.SelectedIndex = 1
                     EditCell(F, 3, "Hilfe")
                     F.BtnSave.PerformClick()
                     ' The saved XML must carry an inline xs:schema element.
                     Assert.Contains("<xs:schema", File.ReadAllText(XmlFile))
                     Dim T As New LangTranslationsEdit(XmlFile)
                     ' 20 is the 19 shipped translations plus the new DE row for Help.
                     Assert.Equal({3, 2, 20}, {T.CategoryCount, T.LanguageCount, T.TranslationCount})
                     Assert.Equal("Hilfe", T.GetTranslation("MENU", "DE", "Help"))
                     Assert.Equal(2, T.GetTranslationKeyInfo(0, "MENU").Single(Function(K) K.Key = "Help").LangCount)
                 End Sub)
    End Sub

    <Fact>
    Public Sub HelpOpensGermanHtmlThroughViewer()
        WithForm(Sub(F, XmlFile)
                     Dim DocsDir = Path.Combine(Environment.CurrentDirectory, "Docs")
                     Directory.CreateDirectory(DocsDir)
                     ' The test expects the form to start the program named in MONO_HELP_VIEWER
                     ' with the help file's path; touch creates that file, so the file's existence
                     ' shows the call was made.
                     Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", "touch")
                     F.BtnHelp.PerformClick()
                     ' The viewer runs as a separate process, so the loop polls every 100 ms for
                     ' up to 10 seconds before asserting.
                     Dim Until = DateTime.Now.AddSeconds(10)
                     While Not File.Exists(Path.Combine(DocsDir, "TransAdmin_DE.html")) AndAlso DateTime.Now < Until
                         Threading.Thread.Sleep(100)
                     End While
                     Assert.True(File.Exists(Path.Combine(DocsDir, "TransAdmin_DE.html")))
                 End Sub)
    End Sub

    <Fact>
    Public Sub KeysAddEditDeleteAndExistingKeyRefused()
        Dim T As New LangTranslationsEdit(CopyShipped())
        Dim Msg = ""
        Assert.False(T.ValidKey("Open", "MENU", Msg))
        Assert.Equal("Schlüssel Open existiert bereits.", Msg)
        Assert.True(T.ValidKey("Exit", "MENU", Msg))
        T.AddKey("MENU", "EN", "Exit", "Exit program")
        Assert.Equal("Exit program", T.GetTranslation("MENU", "EN", "Exit"))
        ' Renaming Open to Load moves the key in every language: the DE text stays under Load, and
        ' Open returns an empty string afterwards.
        Assert.True(T.ChangeKey("MENU", "EN", "Open", "Open file", "Load", "Load file"))
        Assert.Equal({"Load file", "Datei öffnen", ""}, {T.GetTranslation("MENU", "EN", "Load"), T.GetTranslation("MENU", "DE", "Load"), T.GetTranslation("MENU", "EN", "Open")})
        T.DelKey("MENU", "DE", "Load")
        ' DelKey removed only the DE row, so the EN row of Load remains.
        Assert.Equal(1, T.TranslationCountByKey("MENU", "Load"))
        Assert.True(T.DeleteTranslation("MENU", "Save"))
        ' DeleteTranslation removes the key in all languages, unlike DelKey.
        Assert.Equal(0, T.TranslationCountByKey("MENU", "Save"))
        Assert.True(T.DataChanged)
    End Sub

    <Fact>
    Public Sub LanguagesAddDeleteAndBadCodesRefused()
        Dim T As New LangTranslationsEdit(CopyShipped())
        Dim Lang = "qq-zz", Name = "", Msg = ""
        Assert.False(T.ValidLanguage(Lang, Name, Msg))
        Assert.Equal("Sprache qq-zz ungültig.", Msg)
        Lang = "de"
        ' "de" is refused as existing even though the stored code is "DE", so the comparison
        ' ignores case.
        Assert.False(T.ValidLanguage(Lang, Name, Msg))
        Assert.Equal("Sprache de existiert bereits.", Msg)
        Lang = "fr"
        Assert.True(T.ValidLanguage(Lang, Name, Msg))
        Assert.True(T.AddLanguage(Lang, New Globalization.CultureInfo(Lang).EnglishName))
        ' The code is stored in upper case, and the English culture name supplies the long name.
        Assert.Equal({"FR", "French"}, {T.Language(3), T.LongLanguage(3)})
        Assert.True(T.AddTranslation("MENU", "FR", "Open", "Ouvrir"))
        Assert.True(T.DeleteAllTranslationsForLanguage("FR"))
        Assert.True(T.DelLanguage("FR"))
        Assert.False(T.HasLanguage("FR"))
        ' Back to 19 because the one FR translation was deleted before the language.
        Assert.Equal(19, T.TranslationCount)
    End Sub

    <Fact>
    Public Sub CategoriesAddDeleteAndUnknownOrExistingRefused()
        Dim T As New LangTranslationsEdit(CopyShipped())
        Dim Msg = ""
        ' "menu" matches MENU, so category names are compared without regard to case.
        Assert.False(T.ValidCategory("menu", Msg))
        Assert.Equal("Kategorie ist schon vorhanden.", Msg)
        Assert.Null(T.GetTranslationKeyInfo(0, "NOPE"))
        Assert.False(T.DelCategory("NOPE"))
        Assert.True(T.AddCategory("toolbar"))
        Assert.True(T.AddCategoryTranslation("TOOLBAR", "EN", "Toolbar"))
        ' The name is stored in upper case, and the new category receives ID 3.
        Assert.Contains(T.GetCategories, Function(C) C.CatName = "TOOLBAR" AndAlso C.CatID = 3)
        Assert.True(T.DeleteAllTranslationsForCategory("DIALOG"))
        Assert.True(T.DelCategory("DIALOG"))
        ' 12 = 19 + 1 (the TOOLBAR name) − 6 DIALOG texts − 2 translations of the name DIALOG.
        Assert.Equal({3, 12}, {T.CategoryCount, T.TranslationCount})
        ' INTERN cannot be deleted, even though the category exists.
        Assert.False(T.DelCategory("INTERN"))
        ' Accepted rows are only marked as deleted, and the category's name translations go too.
        T.Dataset.AcceptChanges()
        Assert.True(T.DeleteAllTranslationsForCategory("MENU"))
        ' After AcceptChanges the only pending changes are the deletions: MENU's 7 texts plus its
        ' 2 name translations make 9 rows.
        Assert.Equal(9, T.Dataset.GetChanges.Tables.Cast(Of DataTable).Sum(Function(D) D.Rows.Count))
    End Sub

    <Fact>
    Public Sub SaveToUnwritablePathKeepsChanges()
        Dim XmlFile = CopyShipped()
        Dim T As New LangTranslationsEdit(XmlFile)
        T.AddKey("MENU", "EN", "Exit", "Exit program")
        ' The target path lies beneath a file, so the save must fail; the assertion expects
        ' exactly one message box during the attempt.
        Assert.Equal(1, ClosingMessageBoxes(Sub() Assert.False(T.SaveToXMLFile(Path.Combine(XmlFile, "no", "Translations.xml"), True))))
        Assert.True(T.DataChanged)
        ' A failed save neither clears the changed flag nor switches the source to the new path.
        Assert.Equal(XmlFile, T.SourceFile)
    End Sub

End Class
