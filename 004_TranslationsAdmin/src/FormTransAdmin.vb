' Loads a translations XML file and lets the user browse, edit, add and delete translations by
' category and language, with Excel export and import. On load, GetLanguageAndVersion picks the UI
' culture and the host version; that version selects the registry key that GetToolsGlobalPath
' reads to find the file, falling back to a local Preferences folder. InitTablesAndCombos is the
' central refresh: it rebinds both combo boxes, whose change handlers reload the key list and the
' translation grid. Every structural edit through the menus or import goes through the shared
' Translations model and is followed by InitTablesAndCombos. PrimLang is the read-only reference
' column and SecLang the editable one.
Imports System.IO
Imports System.Text
Imports VALRETIA.Framework
Imports Microsoft.Win32
Imports System.Globalization

Public Class FormTransAdmin

    ''' <summary>
    ''' Edit model created once in Load from the chosen file; every handler reads or mutates it, and
    ''' InitTablesAndCombos rereads its counts and lists.
    ''' </summary>
    Friend Translations As LangTranslationsEdit

    Const PrimLangConst As Integer = 1

    Private MyNLS As Text.NLS
    Private Culture As String
    Private CultureSource As String
    ''' <summary>
    ''' Host major version as text, set in GetLanguageAndVersion only when the host's install data
    ''' can be created; it selects the versioned subkey in GetToolsGlobalPath.
    ''' </summary>
    Private SE_Version As Object = ""

    ''' <summary>
    ''' File name looked up first under the registry's global preferences path, then under the
    ''' relative Preferences folder.
    ''' </summary>
    Private TransFile As String = "Translations.xml"
    ''' <summary>
    ''' Localized text naming where the file was found, shown in LblInfo.
    ''' </summary>
    Private TranslationFileFrom As String = ""
    ''' <summary>
    ''' Language IDs as returned by LanguageIndex: PrimLang is the fixed reference column,
    ''' DisplayLang names the categories, and SecLang is the editable column chosen in CboLang.
    ''' </summary>
    Private PrimLang As Integer
    Private DisplayLang As Integer
    Private SecLang As Integer = 0
    ''' <summary>
    ''' When True, column 2 of TranslationList opens for editing on a single click; otherwise cell
    ''' editing is switched off.
    ''' </summary>
    Private EnableEdit As Boolean = True

    Private CellChanged As Boolean = False

    Private Const USER_ROOT As String = "HKEY_CURRENT_USER"
    Private Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"

    ''' <summary>
    ''' Format for the versioned subkey; for example, version "7" yields "Version 7" appended under
    ''' REG_KEY_TOOLS_BASE.
    ''' </summary>
    Private Const REG_KEY_TOOLS_VERSION As String = "Version {0}"
    Private Const REG_KEY_TOOLS_BASE As String = "Software\VALRETIA\SE Tools"
    Private Const REG_VAL_GLOB_PREF_PATH As String = "GlobalPreferencesPath"
    Private Const REG_VAL_STD_CULTURE As String = "DefaultCulture"


    Private Sub FormTransAdmin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Must run first: it fills Culture for the NLS texts and SE_Version, which
        ' GetToolsGlobalPath below depends on.
        GetLanguageAndVersion()
        MyNLS = New Text.NLS()
        MyNLS.AppName = My.Application.Info.AssemblyName
        MyNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
        MyNLS.Language = Culture
        ' A non-empty LastError after setting Language means the language file could not be
        ' loaded, so en-US is used instead.
        If (MyNLS.LastError <> "") Then
            MsgBox(String.Concat("Error while loading texts: " + vbNewLine, MyNLS.LastError, vbNewLine & vbNewLine & "using default Language"), MsgBoxStyle.Exclamation)
            MyNLS.Language = "en-US"
        End If
        InitLanguageStrings(MyNLS)

        LangKeyList.FullRowSelect = True
        LangKeyList.UseTranslucentSelection = True

        ' Save stays off until InitTablesAndCombos sees pending changes or a cell edit enables it.
        BtnSave.Enabled = False

        Dim TransFilePath As String = ""
        Dim TransPath As String = ""

        ' An empty result means no registry path was found; the fallback "Preferences" is relative
        ' and resolves against the current working directory.
        TransPath = GetToolsGlobalPath()
        If TransPath <> "" AndAlso
            File.Exists(Path.Combine(TransPath, TransFile)) Then
            TranslationFileFrom = MyNLS.GetNLString("TransAsmForm.GlobalPath", 0, TransFile, TransPath)
            TransFilePath = Path.Combine(TransPath, TransFile)
        Else
            TransPath = "Preferences"
            If File.Exists(Path.Combine(TransPath, TransFile)) Then
                TranslationFileFrom = MyNLS.GetNLString("TransAsmForm.LocalPath", 0, TransFile, TransPath)
                TransFilePath = Path.Combine(TransPath, TransFile)
            Else
                ' Without a file there is nothing to edit, so End terminates the whole application
                ' right after the message.
                MsgBox(String.Format("File not found: {0}", Path.GetFullPath(Path.Combine(TransPath, TransFile))))
                End
            End If
        End If

        Translations = New LangTranslationsEdit(TransFilePath)
        InitTablesAndCombos(MyNLS)

        Dim L As List(Of String) = Translations.GetLanguages

        For Each LName As String In L

        Next
    End Sub

    ''' <summary>
    ''' Fills the form's captions from the TransAsmForm.* entries of the loaded language file.
    ''' </summary>
    Private Sub InitLanguageStrings(MyNLS As Text.NLS)
        Me.Text = MyNLS.GetNLString("TransAsmForm.FormName")
        Label1.Text = MyNLS.GetNLString("TransAsmForm.LblCategories")
        Label2.Text = MyNLS.GetNLString("TransAsmForm.LblLanguages")
        BtnHelp.Text = MyNLS.GetNLString("TransAsmForm.BtnHelp")
        BtnSave.Text = MyNLS.GetNLString("TransAsmForm.BtnSave")
        ExportCategory.Text = MyNLS.GetNLString("TransAsmForm.BtnExportCategory")
        ExportAll.Text = MyNLS.GetNLString("TransAsmForm.BtnExportAll")
        ImportExcel.Text = MyNLS.GetNLString("TransAsmForm.BtnImport")

    End Sub

    ''' <summary>
    ''' Called after load and after every structural change. Binding CboCategory fires its
    ''' SelectedIndexChanged handler, and binding CboLang fires its own handler, which sets SecLang
    ''' and reads CboCategory.SelectedItem. Categories must therefore be bound before languages, and
    ''' PrimLang must be set before either.
    ''' </summary>
    Private Sub InitTablesAndCombos(MyNLS As Text.NLS)

        ' Arguments fill the info label's placeholders in order: source text, then category,
        ' language and translation counts.
        LblInfo.Text = MyNLS.GetNLString("TransAsmForm.LblInfo", 0, TranslationFileFrom, Translations.CategoryCount, Translations.LanguageCount, Translations.TranslationCount)
        PrimLang = PrimLangConst
        ' The reference language is looked up by its code "EN", and category names are shown in
        ' "DE".
        PrimLang = Translations.LanguageIndex("EN")
        DisplayLang = Translations.LanguageIndex("DE")

        SetCategoriesCombo(Translations, DisplayLang, CboCategory)
        SetLanguagesCombo(Translations, PrimLang, CboLang)
        SetLangKeyListColumns(MyNLS)
        ' SecLang has by now been set by CboLang_SelectedIndexChanged, fired from
        ' SetLanguagesCombo.
        SetTranslationListColumns(PrimLang, SecLang, MyNLS)
        ' Reflects the model's own change flag, so a refresh after an edit or import keeps Save
        ' enabled while unsaved changes exist.
        BtnSave.Enabled = Translations.DataChanged
    End Sub

    ''' <summary>
    ''' Shows each category under its display-language name when every category has one. Otherwise
    ''' it starts from GetCategories and overlays the names that do exist, matched by CatID. For
    ''' example, with 5 categories and 3 translated, the list has 3 translated names and 2 from
    ''' GetCategories.
    ''' </summary>
    Private Sub SetCategoriesCombo(TheTrans As LangTranslationsEdit, DisplayLanguage As Integer, ByRef cbo As ComboBox)
        Dim DisplayLangCats As List(Of LangTranslationsEdit.CategoryTranslated)
        Dim AllCats As List(Of LangTranslationsEdit.CategoryTranslated)

        DisplayLangCats = TheTrans.GetTranslatedCategories(DisplayLanguage)
        ' Both parts are evaluated; the second alone already fails for an empty list unless
        ' CategoryCount is 0.
        If (DisplayLangCats.Count > 0) And (DisplayLangCats.Count >= TheTrans.CategoryCount) Then
            cbo.DataSource = TheTrans.GetTranslatedCategories(DisplayLanguage)
            cbo.DisplayMember = "Translation"
            cbo.ValueMember = "CatID"
        Else
            AllCats = TheTrans.GetCategories
            ' Nested scan, one pass over the translated names for each category.
            If (DisplayLangCats.Count > 0) Then
                ' make complete list only for the amount of user display language translations
                For Cnt As Integer = 0 To AllCats.Count - 1
                    For Each CItem As LangTranslationsEdit.CategoryTranslated In DisplayLangCats
                        If CItem.CatID = AllCats(Cnt).CatID Then
                            AllCats(Cnt).Translation = CItem.Translation
                        End If
                    Next
                Next
            End If
            cbo.DataSource = AllCats
            cbo.DisplayMember = "Translation"
            cbo.ValueMember = "CatID"
        End If
        
    End Sub

    ''' <summary>
    ''' Items are anonymous objects read back late-bound as .Name and .Index. The DirectCast throws
    ''' InvalidCastException if TheTrans is not a LangTranslationsEdit.
    ''' </summary>
    Private Sub SetLanguagesCombo(TheTrans As LangTranslations, PrimLang As Integer, ByRef cbo As ComboBox)
        cbo.Items.Clear()
        ' Index keeps the language's ID, which has gaps once a language is deleted, so
        ' CboLang_SelectedIndexChanged can read it back late-bound.
        For Each LName As String In DirectCast(TheTrans, LangTranslationsEdit).GetLanguages
            cbo.Items.Add(New With {.Name = LName, .Index = TheTrans.LanguageIndex(LName)})
        Next
        cbo.DisplayMember = "Name"
        cbo.ValueMember = "Index"
        ' After Clear the index is -1, so this always raises SelectedIndexChanged; with no
        ' languages it throws ArgumentOutOfRangeException.
        cbo.SelectedIndex = 0
    End Sub


    ''' <summary>
    ''' Formats each row of each table as quoted cell values separated by slashes, e.g. 'a'/'b'/,
    ''' and clears the buffer per row.
    ''' </summary>
    Private Sub PrintDataset(DSin As DataSet)
        Dim Str As New StringBuilder
        For TCnt As Integer = 0 To DSin.Tables.Count - 1
            For Each ORow As DataRow In DSin.Tables(TCnt).Rows
                Str.Clear()
                Str.Append("Row: ")
                For Each OItem In ORow.ItemArray
                    Str.AppendFormat("'{0}'/", OItem.ToString)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Recreates the three key-list columns; their aspect names Key, Translation and LangCount must
    ''' match property names on the rows from GetTranslationKeyInfo.
    ''' </summary>
    Private Sub SetLangKeyListColumns(MyNLS As Text.NLS)

        LangKeyList.AllColumns.Clear()

        Dim ColKey As BrightIdeasSoftware.OLVColumn = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("LanguageKeyList.ColKey"), "Key")
        ColKey.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        ColKey.MinimumWidth = 50
        LangKeyList.AllColumns.Add(ColKey)

        Dim ColTrans As BrightIdeasSoftware.OLVColumn = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("LanguageKeyList.ColTrans"), "Translation")
        ColTrans.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        ColTrans.MinimumWidth = 80
        LangKeyList.AllColumns.Add(ColTrans)

        Dim ColLang As BrightIdeasSoftware.OLVColumn = New BrightIdeasSoftware.OLVColumn(MyNLS.GetNLString("LanguageKeyList.ColLang"), "LangCount")
        ColLang.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        ColLang.MinimumWidth = 50
        LangKeyList.AllColumns.Add(ColLang)
        ' Changes to AllColumns only appear on screen after RebuildColumns.
        LangKeyList.RebuildColumns()
    End Sub

    ''' <summary>
    ''' Reuses the three columns from the designer: 0 is the key, 1 is PrimLang (read-only) and 2 is
    ''' SecLang, marked with the "Edit" header image. Any exception, such as fewer than three
    ''' columns, is ignored so RebuildColumns still runs.
    ''' </summary>
    Private Sub SetTranslationListColumns(PrimLang As Integer, SecLang As Integer, MyNLS As Text.NLS)
        Try
            TranslationList.FullRowSelect = True
            TranslationList.CellEditUseWholeCell = True
            TranslationList.UseExplorerTheme = True
            TranslationList.AllColumns.Item(0).Text = MyNLS.GetNLString("TranslationList.ColKey")
            TranslationList.AllColumns.Item(0).IsEditable = False

            TranslationList.AllColumns.Item(1).Text = Translations.Language(PrimLang)
            TranslationList.AllColumns.Item(1).ToolTipText = Translations.LongLanguage(PrimLang)
            TranslationList.AllColumns.Item(1).IsEditable = False
            TranslationList.AllColumns.Item(2).Text = Translations.Language(SecLang)
            TranslationList.AllColumns.Item(2).ToolTipText = Translations.LongLanguage(SecLang)
            TranslationList.AllColumns.Item(2).HeaderImageKey = "Edit"
            If EnableEdit = True Then
                TranslationList.CellEditActivation = BrightIdeasSoftware.ObjectListView.CellEditActivateMode.SingleClick
                TranslationList.AllColumns.Item(2).IsEditable = True
            Else
                TranslationList.CellEditActivation = BrightIdeasSoftware.ObjectListView.CellEditActivateMode.None
            End If
        Catch ex As Exception

        End Try
        TranslationList.RebuildColumns()
    End Sub

    ''' <summary>
    ''' Exports the selected category across all languages to an .xlsx file through ImportExport.
    ''' </summary>
    Private Sub ExportCategory_Click(sender As Object, e As EventArgs) Handles ExportCategory.Click

        Dim CurCat As LangTranslationsEdit.CategoryTranslated

        SaveFileDialog1.Filter = "Excel Dateien (*.xlsx)|*.xlsx"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.RestoreDirectory = True

        If SaveFileDialog1.ShowDialog = DialogResult.OK Then

            ' Implicit conversion from the combo item, which holds CategoryTranslated objects from
            ' SetCategoriesCombo.
            CurCat = CboCategory.SelectedItem
            Dim DS As DataSet = Translations.GetTranslationDataSet(CurCat.CatName, Translations.GetLanguages)
            ImportExport.SaveDatasetToExcelFile(DS, SaveFileDialog1.FileName)
        End If
    End Sub

    Private Sub ExportAll_Click(sender As Object, e As EventArgs) Handles ExportAll.Click

        SaveFileDialog1.Filter = "Excel Dateien (*.xlsx)|*.xlsx"
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.RestoreDirectory = True

        If SaveFileDialog1.ShowDialog = DialogResult.OK Then

            ' Passes an empty category name and the sorted language list instead of one category
            ' and GetLanguages.
            Dim DS As DataSet = Translations.GetTranslationDataSet("", Translations.GetLanguagesSorted)
            ImportExport.SaveDatasetToExcelFile(DS, SaveFileDialog1.FileName)
        End If
    End Sub

    Private Sub ImportExcel_Click(sender As Object, e As EventArgs) Handles ImportExcel.Click
        OpenFileDialog1.InitialDirectory = "c:\"
        OpenFileDialog1.Filter = "Excel Dateien (*.xlsx)|*.xlsx"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            Try
                Dim DS As DataSet = ImportExport.ImportExcelFileToDataset(OpenFileDialog1.FileName, 1, 2)
                ' Merges the sheet into the live model. The refresh runs even when nothing merged,
                ' and any failure while reading or merging is shown as a message box.
                If ImportExport.MergeImportToTranslations(Translations, DS, True) Then
                    CellChanged = True
                End If
                InitTablesAndCombos(MyNLS)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Translations.SaveToXMLFile(True)
    End Sub

    ''' <summary>
    ''' Reloads both lists for the new category. The key column fits its header with at least 50
    ''' pixels, and translation columns fit their content with at least 100.
    ''' </summary>
    Private Sub CboCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboCategory.SelectedIndexChanged
        Dim Col As BrightIdeasSoftware.OLVColumn

        LangKeyList.DataSource = Translations.GetTranslationKeyInfo(0, DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName)
        ' The first category cannot be deleted; DecideRightClickMenu also offers no menu for it.
        MenuDeleteCat.Enabled = (CboCategory.SelectedIndex > 0)
        For Each Col In LangKeyList.AllColumns
            Col.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
        Next
        TranslationList.DataSource = Translations.GetTranslationList(PrimLang, SecLang, DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName)
        For Each Col In TranslationList.AllColumns
            If Col.Index = 0 Then
                Col.AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize)
                Col.MinimumWidth = 50
            Else
                Col.AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)
                Col.MinimumWidth = 100
            End If
        Next
    End Sub

    Private Sub CboLang_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboLang.SelectedIndexChanged
        ' Late-bound read of the anonymous item's Index, i.e. the language ID, not the combo
        ' position.
        SecLang = CboLang.SelectedItem.Index
        TranslationList.DataSource = Translations.GetTranslationList(PrimLang, SecLang, DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName)
        TranslationList.AllColumns.Item(2).Text = Translations.Language(SecLang)
        TranslationList.AllColumns.Item(2).ToolTipText = Translations.LongLanguage(SecLang)
        ' Deleting languages or per-language keys is blocked while the edited column is the
        ' primary language.
        MenuDeleteLang.Enabled = Not SecLang = PrimLang
        MenuDeleteKeyLang.Enabled = MenuDeleteLang.Enabled
    End Sub

    ''' <summary>
    ''' Writes a changed cell straight into the model under the current category and the secondary
    ''' language's code. The key is the row's first-column text.
    ''' </summary>
    Private Sub TranslationList_CellEditFinished(sender As Object, e As BrightIdeasSoftware.CellEditEventArgs) Handles TranslationList.CellEditFinished
        ' Late-bound comparison; an unchanged value leaves the model and Save untouched.
        If Not (e.Value = e.NewValue) Then
            CellChanged = True
            Translations.AddTranslation(DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, CboLang.SelectedItem.Name, DirectCast(e.ListViewItem, ListViewItem).Text, e.NewValue, True)
            BtnSave.Enabled = True
        End If
    End Sub

    Private Sub LangKeyList_CellRightClick(sender As Object, e As BrightIdeasSoftware.CellRightClickEventArgs) Handles LangKeyList.CellRightClick
        e.MenuStrip = DecideRightClickMenu(e.Model, e.Column)
    End Sub

    Private Sub BtnHelp_Click(sender As Object, e As EventArgs) Handles BtnHelp.Click
        ' The relative path resolves against the current working directory.
        Help.ShowHelp(Me, ".\Docs\TransAdmin_DE.html")
    End Sub


    Private Sub MenuDeleteKey_Click(sender As Object, e As EventArgs) Handles MenuDeleteKey.Click
        ' Passes an empty language name, unlike MenuDeleteKeyLang, which passes the selected
        ' secondary language. Both need a selected key row.
        Translations.DelKey(DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, "", DirectCast(LangKeyList.SelectedItem.RowObject, LangTranslationsEdit.TranslationInfo).Key)
        InitTablesAndCombos(MyNLS)
    End Sub

    Private Sub MenuDeleteKeyLang_Click(sender As Object, e As EventArgs) Handles MenuDeleteKeyLang.Click
        Translations.DelKey(DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, CboLang.SelectedItem.Name, DirectCast(LangKeyList.SelectedItem.RowObject, LangTranslationsEdit.TranslationInfo).Key)
        InitTablesAndCombos(MyNLS)
    End Sub

    ''' <summary>
    ''' Asks for a new key and its primary-language text. NewValuesForm validates the key against
    ''' TransEdit and CurrentCategory before OK.
    ''' </summary>
    Private Sub MenuAddKey_Click(sender As Object, e As EventArgs) Handles MenuAddKey.Click
        Dim R As DialogResult
        Dim Key As String = ""
        Dim Trans As String = ""
        Dim f As New NewValuesForm

        f.LabelInfo.Text = "Bitte neuen Schlüssel und Text für ""EN"" eingeben"
        f.LblValue1.Text = "Schlüssel"
        f.LblValue2.Text = "Text (EN)"
        f.TransEdit = Translations
        f.CurrentCategory = DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName
        f.ValidateMethod = NewValuesForm.ValidateType.ValidateKey
        R = f.ShowDialog()
        If R = DialogResult.OK Then
            Key = f.TBoxValue1.Text.Trim
            Trans = f.TBoxValue2.Text.Trim
            ' Rejects the input only when both trimmed fields are empty; a key with empty text, or
            ' text with an empty key, is passed on.
            If Not (String.IsNullOrEmpty(Key) And String.IsNullOrEmpty(Trans)) Then
                Translations.AddKey(DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName, Translations.Language(PrimLang), Key, Trans)
            Else
                MsgBox("Bitte Werte eingeben")
            End If
            InitTablesAndCombos(MyNLS)
        End If
    End Sub

    ''' <summary>
    ''' Pre-fills the dialog with the selected key and its primary-language text. ChangeKey receives
    ''' old and new values so it can locate and replace the entry.
    ''' </summary>
    Private Sub MenuEditKey_Click(sender As Object, e As EventArgs) Handles MenuEditKey.Click
        Dim R As DialogResult
        Dim Key As String = ""
        Dim Trans As String = ""
        Dim f As New NewValuesForm
        Dim OldKey As String
        Dim OldTrans As String

        f.LabelInfo.Text = "Ändern Sie dem Schlüssel und Text für ""EN"" "
        f.LblValue1.Text = "Schlüssel"
        f.LblValue2.Text = "Text (EN)"
        f.TransEdit = Translations
        f.CurrentCategory = DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName
        OldKey = DirectCast(LangKeyList.SelectedItem.RowObject, LangTranslationsEdit.TranslationInfo).Key
        OldTrans = Translations.GetTranslation(f.CurrentCategory, Translations.Language(PrimLang), OldKey)
        f.TBoxValue1.Text = OldKey
        f.TBoxValue2.Text = OldTrans
        f.ValidateMethod = NewValuesForm.ValidateType.ValidateKey
        R = f.ShowDialog()
        If R = DialogResult.OK Then
            Key = f.TBoxValue1.Text.Trim
            Trans = f.TBoxValue2.Text.Trim
            If Not (String.IsNullOrEmpty(Key) And String.IsNullOrEmpty(Trans)) Then
                Translations.ChangeKey(f.CurrentCategory, Translations.Language(PrimLang), OldKey, OldTrans, Key, Trans)
            Else
                MsgBox("Bitte Werte eingeben")
            End If
            InitTablesAndCombos(MyNLS)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the language has translations, so a language with none is not removed here.
    ''' Translations are deleted before the language entry itself.
    ''' </summary>
    Private Sub MenuDeleteLang_Click(sender As Object, e As EventArgs) Handles MenuDeleteLang.Click
        Dim R As DialogResult
        Dim Lang As String = CboLang.SelectedItem.Name
        Dim CountT As Integer = Translations.TranslationCountByLanguage(Lang)

        If (CountT > 0) Then
            R = MsgBox(String.Format("Sollen die Übersetzungen für ""{0}"" in allen Kategorien gelöscht werden ({1} Übersetzungen gefunden)?", Translations.LanguageNameByIndex(Lang), CountT), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
            If R = DialogResult.Yes Then
                Translations.DeleteAllTranslationsForLanguage(Lang)
                Translations.DelLanguage(Lang)
                InitTablesAndCombos(MyNLS)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes a culture code. Its English name comes from CultureInfo, which is why the second field
    ''' is disabled.
    ''' </summary>
    Private Sub MenuAddLang_Click(sender As Object, e As EventArgs) Handles MenuAddLang.Click
        Dim R As DialogResult
        Dim Lang As String = ""
        Dim Langfullname As String = ""
        Dim f As New NewValuesForm

        f.LabelInfo.Text = "Bitte neue Sprache eingeben"
        f.LblValue1.Text = "Sprache (ISO-639)"
        f.LblValue2.Text = "Sprachname"
        f.TBoxValue2.Enabled = False
        f.TransEdit = Translations
        f.ValidateMethod = NewValuesForm.ValidateType.ValidateLanguage
        R = f.ShowDialog()
        If R = DialogResult.OK Then
            Lang = f.TBoxValue1.Text.Trim
            Try
                ' An unknown code throws CultureNotFoundException, which is ignored, so nothing is
                ' added and the refresh still runs.
                Dim c As New CultureInfo(f.TBoxValue1.Text)
                Translations.AddLanguage(Lang, c.EnglishName)
            Catch ex As Exception

            End Try

            InitTablesAndCombos(MyNLS)
        End If
    End Sub

    ''' <summary>
    ''' As with languages, it deletes only after confirmation and only when the category has
    ''' translations, first its translations and then the category.
    ''' </summary>
    Private Sub MenuDeleteCat_Click(sender As Object, e As EventArgs) Handles MenuDeleteCat.Click
        Dim R As DialogResult
        Dim Cat As String = DirectCast(CboCategory.SelectedItem, LangTranslationsEdit.CategoryTranslated).CatName
        Dim CountT As Integer = Translations.TranslationCountByCategory(Cat)

        If (CountT > 0) Then
            R = MsgBox(String.Format("Sollen die Übersetzungen für ""{0}"" in allen Sprachen gelöscht werden ({1} Übersetzungen gefunden)?", Cat, CountT), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2)
            If R = DialogResult.Yes Then
                Translations.DeleteAllTranslationsForCategory(Cat)
                Translations.DelCategory(Cat)
                InitTablesAndCombos(MyNLS)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The category key is required. The English name is optional and, if given, is stored as the
    ''' category's "EN" translation.
    ''' </summary>
    Private Sub MenuAddCat_Click(sender As Object, e As EventArgs) Handles MenuAddCat.Click
        Dim R As DialogResult
        Dim NewKey As String = ""
        Dim NewName As String = ""
        Dim f As New NewValuesForm

        f.LabelInfo.Text = "Bitte neue Kategorie eingeben"
        f.LblValue1.Text = "Kategorie-Schlüssel"
        f.LblValue2.Text = "Kategoriename (EN)"
        f.TransEdit = Translations
        f.CurrentCategory = ""
        f.ValidateMethod = NewValuesForm.ValidateType.ValidateCategory
        R = f.ShowDialog()
        If R = DialogResult.OK Then
            NewKey = f.TBoxValue1.Text.Trim
            NewName = f.TBoxValue2.Text.Trim

            If Not String.IsNullOrEmpty(NewKey) Then
                Translations.AddCategory(NewKey)
                If Not String.IsNullOrEmpty(NewName) Then
                    Translations.AddCategoryTranslation(NewKey, "EN", NewName)
                End If
            Else
                MsgBox("Bitte neue Kategorie eingeben")
            End If
            InitTablesAndCombos(MyNLS)
        End If
    End Sub

    ''' <summary>
    ''' Reads the global preferences path from the machine-wide, version-specific key.
    ''' Registry.GetValue returns Nothing for a missing key, so ToString throws and the empty
    ''' default is returned.
    ''' </summary>
    Private Function GetToolsGlobalPath() As String
        Dim PrefPath As String = ""
        Dim RegToolsPath As String

        RegToolsPath = ToolsRegistryPath(False, SE_Version)
        Try
            PrefPath = Registry.GetValue(RegToolsPath, REG_VAL_GLOB_PREF_PATH, "").ToString
        Catch ex As Exception

        End Try

        Return PrefPath
    End Function

    ''' <summary>
    ''' Builds a full registry key name. For example, (False, "7") gives HKEY_LOCAL_MACHINE\
    ''' followed by REG_KEY_TOOLS_BASE and \Version 7; a version of 0 omits the version subkey.
    ''' </summary>
    Private Function ToolsRegistryPath(FromUser As Boolean, CurrentSEVersion As String) As String
        Dim Root As String
        Dim Ret As String

        If FromUser Then Root = USER_ROOT Else Root = MACHINE_ROOT
        If CurrentSEVersion = 0 Then
            Ret = Root + "\" + REG_KEY_TOOLS_BASE
        Else
            Ret = Root + "\" + REG_KEY_TOOLS_BASE + "\" + String.Format(REG_KEY_TOOLS_VERSION, CurrentSEVersion)
        End If
        Return Ret
    End Function

    ''' <summary>
    ''' Chooses Culture by precedence: DefaultCulture under the user's unversioned tools key, then
    ''' the host's UI language, then the OS UI culture. When the user value is missing, the chosen
    ''' fallback is written back so later starts read it directly.
    ''' </summary>
    Private Sub GetLanguageAndVersion()
        Dim SeInstallData As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing
        Dim CultureToolUser As String = ""
        Dim CultureToolWindows As String = ""
        Dim CultureSEUI As String = ""
        Dim ToolsRegkey As String
        Culture = ""
        CultureSource = ""
        ToolsRegkey = ToolsRegistryPath(True, 0)

        Try
            CultureToolUser = Registry.GetValue(ToolsRegkey, REG_VAL_STD_CULTURE, "").ToString
        Catch ex As Exception

        End Try

        CultureToolWindows = CultureInfo.CurrentUICulture.Name
        ' Records each candidate culture in CultureSource, for example "OS: de-DE,
        ' HKEY_CURRENT_USER: " when no user value exists.
        CultureSource = "OS: " & CultureToolWindows & ", HKEY_CURRENT_USER: " & CultureToolUser

        Dim clsid As New Guid("42E042A6-18A0-11D5-BBB2-00C04F79BEA5")
        ' Without the host's install data (class not registered), SeInstallData stays Nothing.
        Try
            SeInstallData = CreateObject("SolidEdge.InstallData")
        Catch ex As Exception

        End Try
        If Not (SeInstallData Is Nothing) Then
            SE_Version = SeInstallData.GetMajorVersion.ToString

            If CultureToolUser = "" Then
                ' GetLanguageID returns a numeric locale ID, converted here to a culture name such
                ' as en-US.
                CultureSEUI = CultureInfo.GetCultureInfo(SeInstallData.GetLanguageID).Name
                CultureSource = CultureSource & ", SE: " & CultureSEUI
            End If
            ' Releases the COM reference at once instead of waiting for garbage collection.
            If System.Runtime.InteropServices.Marshal.IsComObject(SeInstallData) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(SeInstallData)
        End If
        ' Neither user nor host culture: the OS culture is used and saved. Registry.SetValue
        ' creates the key if it does not yet exist.
        If CultureToolUser = "" And CultureSEUI = "" Then
            Culture = CultureToolWindows
            Registry.SetValue(ToolsRegkey, REG_VAL_STD_CULTURE, CultureToolWindows)
            CultureToolUser = CultureToolWindows
        End If
        ' Only the host culture is known: it is saved and used. In every other case, including the
        ' branch above, the user value is used.
        If CultureToolUser = "" And Not CultureSEUI = "" Then
            Registry.SetValue(ToolsRegkey, REG_VAL_STD_CULTURE, CultureSEUI)
            Culture = CultureSEUI
        Else
            Culture = CultureToolUser
        End If
    End Sub

    Private Sub SaveEditedValues()
        Dim TPS As LangTranslationsEdit.TranslationPrimSec
        For Each TPS In TranslationList.Objects
        Next
    End Sub

#Region "Context Menus"

    ''' <summary>
    ''' Offers no menu for the first category. A click on empty space (no model) disables items 1 to
    ''' 3, while a click on a row enables 1 and 2.
    ''' </summary>
    Private Function DecideRightClickMenu(Model As Object, Column As BrightIdeasSoftware.OLVColumn) As ContextMenuStrip
        If CboCategory.SelectedIndex = 0 Then
            Return Nothing
        Else
            If Model Is Nothing Then
                ContextMenuKey.Items(1).Enabled = False
                ContextMenuKey.Items(2).Enabled = False
                ContextMenuKey.Items(3).Enabled = False
                Return ContextMenuKey
            Else
                ContextMenuKey.Items(1).Enabled = True
                ContextMenuKey.Items(2).Enabled = True
                ' As in CboLang_SelectedIndexChanged, no key is removed from the primary language.
                ContextMenuKey.Items(3).Enabled = Not SecLang = PrimLang
                Return ContextMenuKey
            End If
        End If
    End Function

#End Region

End Class
