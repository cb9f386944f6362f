Imports System.Globalization
Public Class LangTranslationsEdit
    Inherits LangTranslationsInit

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initialisiert ein neues Objekt: DataSet aus dateisystem laden
    ''' </summary>
    ''' <param name="DataSetFile">Name der xml-Datei.</param>
    Public Sub New(ByVal DataSetFile As String)
        MyBase.New(DataSetFile)

    End Sub

    ''' <summary>
    ''' Gibt den Sprach-Langnamen zurück
    ''' </summary>
    ''' <param name="index">Index 1 = erstes Element</param>
    Default ReadOnly Property LongLanguage(ByVal index As Integer) As String
        Get
            Dim datView As DataView
            Dim sqlString As String

            sqlString = String.Format("{0} = '{1}'", "LangID", index.ToString)

            ' The filter is built as text, and the first row of the LangID-sorted view is
            ' returned. If no language has this ID, datView(0) throws.
            datView = New DataView(Dataset.Tables(DT_LAN), sqlString, "LangID", DataViewRowState.CurrentRows)
            Return datView(0).Item(DF_LAN_LOC_NAME).ToString()
        End Get
    End Property

    ''' <summary>
    ''' Gibt die Lang/Locale-Darstellung einer Sprache zurück
    ''' </summary>
    ''' <param name="LangLocal">Name der Sprache</param>
    Public Function LanguageNameByIndex(ByVal LangLocal As String) As String
        Dim sqlResult As EnumerableRowCollection(Of DataRow)
        Dim langID As Integer = LanguageIndex(LangLocal)

        sqlResult = From L As DataRow In Dataset.Tables(DT_LAN) Where L.Field(Of Integer)("LangID") = langID

        If sqlResult.Count > 0 Then
            ' Returns the DF_LAN_LOC_NAME column of the language found by name, or "" when no row
            ' has that ID.
            Return sqlResult.ElementAtOrDefault(0).Item(DF_LAN_LOC_NAME)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Gibt die Liste aller Sprachen zurück
    ''' </summary>
    ''' <returns>List(Of String), die Language Lang</returns>
    Public Function GetLanguages() As List(Of String)
        Dim sqlResult As EnumerableRowCollection(Of String)
        ' Rows come in table order, unsorted.
        sqlResult = From L As DataRow In Dataset.Tables(DT_LAN) Select L.Field(Of String)(DF_LAN_LOC)

        Return sqlResult.ToList
    End Function

    ''' <summary>
    ''' Gibt die nach dem String sortierte Liste aller Sprachen Lang zurück
    ''' </summary>
    ''' <returns>List(Of String), die Language Lang</returns>
    Public Function GetLanguagesSorted() As List(Of String)
        Dim sqlResult As EnumerableRowCollection(Of String)
        ' Sorted with the default string comparer, which is culture-sensitive.
        sqlResult = From L As DataRow In Dataset.Tables(DT_LAN) Order By L.Field(Of String)(DF_LAN_LOC) Select L.Field(Of String)(DF_LAN_LOC)

        Return sqlResult.ToList
    End Function

    ''' <summary>
    ''' Validiert die Language und füllt den Display Namen der Sprache
    ''' </summary>
    ''' <param name="Language">Language (ByRef) - Language wird als aufbereiteter "Kurzname" der Sprache übergeben. Die Größe von Shortcut wird angepaßt oder auf leer gesetzt, wenn nicht valide.</param>
    ''' <param name="LangDisplayName">Display name der Sprache</param>
    ''' <param name="errorMessage">Fehlermeldung, wenn Sprache nicht valid</param>
    ''' <returns>True = Language valid</returns>
    Public Function ValidLanguage(ByRef Language As String, ByRef LangDisplayName As String, ByRef errorMessage As String) As Boolean
        ' Cleared first so that any failure leaves no display name behind.
        LangDisplayName = ""

        Try
            ' Aufbereiten und Anzeige
            Dim tmpCulture As CultureInfo = New CultureInfo(Language)

            Language = tmpCulture.Name
            LangDisplayName = tmpCulture.DisplayName

            ' Eintrag schon vorhanden?
            Dim sprachID As Integer = LanguageIndex(Language)
            ' The duplicate check uses the normalised name, and only an index above 0 counts as
            ' existing.
            If (sprachID > 0) Then
                ' ja
                errorMessage = String.Format("Sprache {0} existiert bereits.", Language)
                Return False
            End If

            ' Sprache neu
            errorMessage = ""
            Return True
        Catch ex As Exception
            errorMessage = String.Format("Sprache {0} ungültig.", Language)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Löscht eine Spache mit allen Einträgen
    ''' </summary>
    ''' <param name="LangLocal">Name der Sprache</param>
    ''' <returns>True, wenn löschen erfolgreich</returns>
    Public Function DelLanguage(ByVal LangLocal As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim langID As Integer = LanguageIndex(LangLocal)
        If langID <= 0 Then
            Return False
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)

        ' Sprache löschen
        sqlResult = From L As DataRow In Dataset.Tables(DT_LAN) Where L.Field(Of Integer)("LangID") = langID
        If sqlResult.Count > 0 Then
            sqlResult.ElementAtOrDefault(0).Delete()
            _DataChanged = True
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Gibt die Liste aller Kategorien zurück
    ''' </summary>
    ''' <returns>List(Of CategoryTranslated), Daten in CategoryTranslated gespeichert</returns>
    Public Function GetCategories() As List(Of CategoryTranslated)
        Dim sqlResult As EnumerableRowCollection(Of CategoryTranslated)
        ' Rows with a negative CatID are left out. Translation is filled with the category name
        ' itself, not a translated text.
        sqlResult = From cat As DataRow In Dataset.Tables(DT_CAT) _
                    Where cat.Field(Of Integer)(DF_CAT_ID) >= 0 _
                    Select New CategoryTranslated With {.CatID = cat.Field(Of Integer)(DF_CAT_ID), _
                                                        .CatName = cat.Field(Of String)(DF_CAT_NAME), _
                                                        .Translation = cat.Field(Of String)(DF_CAT_NAME)}

        Return sqlResult.ToList
    End Function

    ''' <summary>
    ''' Gibt die Liste aller Kategorien mit Übersetzung der übergebenen Sprache zurück
    ''' </summary>
    ''' <returns>List(Of CategoryTranslated), Daten in CategoryTranslated gespeichert</returns>
    Public Function GetTranslatedCategories(ByVal LangId As Integer) As List(Of CategoryTranslated)
        Dim sqlResult As IEnumerable(Of CategoryTranslated)
        ' Inner join of category names against translation keys of every category. A category
        ' without a row in LangId is dropped. A category whose name is a key in several categories
        ' for that language appears once per match.
        sqlResult = From tmp In (From cat As DataRow In Dataset.Tables(DT_CAT) _
                                Join trans As DataRow In Dataset.Tables(DT_TRAN) _
                                On cat.Field(Of String)(DF_CAT_NAME) Equals trans.Field(Of String)(DF_TRAN_KEY) _
                                Select cat, trans) _
                    Where tmp.trans.Field(Of Integer)("LangID") = LangId And tmp.cat.Field(Of Integer)("CatID") >= 0 _
                    Select New CategoryTranslated With {.CatID = tmp.cat.Field(Of Integer)(DF_CAT_ID), _
                                                        .CatName = tmp.cat.Field(Of String)(DF_CAT_NAME), _
                                                        .Translation = tmp.trans.Field(Of String)(DF_TRAN_TEXT)}

        Return sqlResult.ToList
    End Function

    ''' <summary>
    ''' Validiert die Kategorie
    ''' </summary>
    ''' <returns>True = Kategorie valid</returns>
    ''' <param name="CategoryName">Category name</param>
    ''' <param name="errorMessage">Fehlermeldung, wenn Kategorie nicht valide</param>
    Public Function ValidCategory(ByVal CategoryName As String, ByRef errorMessage As String) As Boolean

        ' Eingabe leer
        If CategoryName.Length = 0 Then
            errorMessage = "Category is required"
            Return False
        End If

        Try
            ' zuerst mal schauen ob es den Eintrag gibt
            Dim categoryId As Integer = CategoryIndex(CategoryName)
            ' Here an index of 0 already counts as existing.
            If categoryId >= 0 Then
                ' ja
                errorMessage = "Kategorie ist schon vorhanden."
                Return False
            End If

            ' Kategorie neu
            errorMessage = ""
            Return True

        Catch ex As Exception
            ' sonstige Fehler
            errorMessage = "Not a valid category"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Löscht eine Kategorie und alle Einträge
    ''' </summary>
    ''' <param name="CatName">Name der Kategorie</param>
    ''' <returns>True, wenn löschen erfolgreich</returns>
    Public Function DelCategory(ByVal CatName As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim CategoryID As Integer = CategoryIndex(CatName)

        If CategoryID <= 0 Then
            Return False
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)

        sqlResult = From L As DataRow In Dataset.Tables(DT_CAT) Where L.Field(Of Integer)("CatID") = CategoryID
        If sqlResult.Count > 0 Then
            sqlResult.ElementAtOrDefault(0).Delete()
            _DataChanged = True
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Gibt zurück, wieviele Übersetzungen eine Kategorie hat.
    ''' </summary>
    ''' <param name="CatName">Kategorie</param>
    ReadOnly Property TranslationCountByCategory(ByVal CatName As String) As Integer
        Get
            Dim sqlResult As EnumerableRowCollection(Of DataRow)
            Dim catID As Integer = CategoryIndex(CatName)

            If catID < 0 Then
                Return 0
            End If

            sqlResult = From trans As DataRow In Dataset.Tables(DT_TRAN) Where trans.Field(Of Integer)("CategoryID") = catID

            ' Counts rows over all languages; an unknown category gives 0.
            Return sqlResult.Count
        End Get
    End Property

    ''' <summary>
    ''' Gibt zurück, wieviele Übersetzungen eine Sprache hat.
    ''' </summary>
    ''' <param name="LanName">Name der Sprache</param>
    ReadOnly Property TranslationCountByLanguage(ByVal LanName As String) As Integer
        Get
            Dim sqlResult As EnumerableRowCollection(Of DataRow)
            Dim LangID As Integer = LanguageIndex(LanName)

            If LangID < 0 Then
                Return 0
            End If

            sqlResult = From trans As DataRow In Dataset.Tables(DT_TRAN) Where trans.Field(Of Integer)("LangID") = LangID

            Return sqlResult.Count
        End Get
    End Property

    ''' <summary>
    ''' Löscht eine Übersetzung zu einer Sprache.
    ''' </summary>
    ''' <param name="CatName">Kategorie</param>
    ''' <param name="LangLocal">Sprach-Name</param>
    ''' <param name="Key">Schlüsselwort</param>
    Public Function DeleteTranslation(ByVal CatName As String, ByVal LangLocal As String, ByVal Key As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)
        Dim CategoryID As Integer = CategoryIndex(CatName)
        Dim languageID As Integer = LanguageIndex(LangLocal)

        If (CategoryID <= 0) Or (languageID <= 0) Then
            Return False
        End If

        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) _
                    Where (L.Field(Of Integer)("CategoryID") = CategoryID) _
                              And (L.Field(Of Integer)("LangID") = languageID) _
                              And (L.Field(Of String)("Keyword") = Key)
        If sqlResult.Count > 0 Then
            ' DataRow.Delete marks the row Deleted until AcceptChanges; rows added since the last
            ' AcceptChanges are removed at once. Only the first match is deleted.
            sqlResult.ElementAtOrDefault(0).Delete()
            _DataChanged = True
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Löscht alle Übersetzungen für einen Key in allen Sprachen.
    ''' </summary>
    ''' <param name="CatName">Kategorie</param>
    ''' <param name="Key">Schlüsselwort.</param>
    Public Function DeleteTranslation(ByVal CatName As String, ByVal Key As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim CategoryID As Integer = CategoryIndex(CatName)

        If CategoryID <= 0 Then
            Return False
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)

        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) _
                    Where (L.Field(Of Integer)("CategoryID") = CategoryID) _
                              And (L.Field(Of String)("Keyword") = Key)
        If sqlResult.Count > 0 Then
            ' The query is lazy and runs again on every Count and ElementAtOrDefault call.
            ' Counting down keeps the lower indexes on the same rows when a deletion takes a row
            ' out of the table.
            For i As Integer = sqlResult.Count - 1 To 0 Step -1
                sqlResult.ElementAtOrDefault(i).Delete()
            Next

            _DataChanged = True
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Löscht alle Übersetzungen einer Sprache
    ''' </summary>
    ''' <param name="LangLocal">Sprache</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function DeleteAllTranslationsForLanguage(ByVal LangLocal As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim langID As Integer = LanguageIndex(LangLocal)

        If langID <= 0 Then
            Return False
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)

        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) Where L.Field(Of Integer)("LangID") = langID
        ' Counts down for the same reason as in DeleteTranslation(CatName, Key).
        For i As Integer = sqlResult.Count - 1 To 0 Step -1
            sqlResult.ElementAtOrDefault(i).Delete()
            ' _DataChanged is set only when at least one row is deleted, but the method returns
            ' True either way.
            _DataChanged = True
        Next

        Return True
    End Function

    ''' <summary>
    ''' Löscht alle Übersetzungen einer Kategorie
    ''' </summary>
    ''' <param name="CategoryName">Kategorie</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function DeleteAllTranslationsForCategory(ByVal CategoryName As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim CategoryID As Integer = CategoryIndex(CategoryName)

        If CategoryID <= 0 Then
            Return False
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)

        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) Where L.Field(Of Integer)("CategoryID") = CategoryID
        ' Counts down for the same reason as in DeleteTranslation(CatName, Key).
        For i As Integer = sqlResult.Count - 1 To 0 Step -1
            sqlResult.ElementAtOrDefault(i).Delete()
            _DataChanged = True
        Next

        ' Category names are themselves translated as keywords (see GetTranslatedCategories). This
        ' second pass removes the name translations, in every category, whose key equals
        ' CategoryName. Rows the first pass only marked as deleted can no longer be read.
        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) Where L.RowState <> DataRowState.Deleted AndAlso L.Field(Of String)("Keyword") = CategoryName
        For i As Integer = sqlResult.Count - 1 To 0 Step -1
            sqlResult.ElementAtOrDefault(i).Delete()
            _DataChanged = True
        Next

        Return True
    End Function

    ''' <summary>
    ''' Gibt eine Liste der Übersetzungen zu einer Sprache zurück.
    ''' </summary>
    ''' <param name="CatName">Name der Kategorie.</param>
    ''' <param name="LangID">ID der Sprache. (If LangID = 0, then only sum and key and sum lang returend!)</param>
    ''' <returns>List(Of TranslationInfo) or nothing on failure.</returns>
    Public Function GetTranslationKeyInfo(ByVal LangID As Integer, ByVal CatName As String) As List(Of TranslationInfo)
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim CategoryID As Integer = CategoryIndex(CatName)

        ' Callers get Nothing, not an empty list, for an unknown category.
        If CategoryID < 0 Then
            Return Nothing
        End If

        If LangID = 0 Then
            ' if LangID = 0 only sum and key and sum lang
            Dim sqlResult As IEnumerable(Of TranslationInfo)

            ' Grouped per key over all languages. LangCount is the number of rows for the key: a
            ' key with rows in de-DE and en-US gives 2. Translation is the text of the first row
            ' in table order, so its language is not fixed.
            sqlResult = From trans As DataRow In Dataset.Tables(DT_TRAN) _
                        Where trans.Field(Of Integer)("CategoryID") = CategoryID _
                        Group trans By trKey = trans.Field(Of String)(DF_TRAN_KEY) _
                        Into transgr = Group, TranslCount = Count(), ft = First() _
                        Select New TranslationInfo With {.Key = trKey, .LangCount = TranslCount, .Translation = ft.Field(Of String)(DF_TRAN_TEXT)}

            Return sqlResult.ToList
        Else
            ' alles mit Sprache
            Dim sqlResult As EnumerableRowCollection(Of TranslationInfo)

            ' LangCount is not computed in this branch and stays 0.
            sqlResult = From trans As DataRow In Dataset.Tables(DT_TRAN) _
                        Where (trans.Field(Of Integer)("CategoryID") = CategoryID) And (trans.Field(Of Integer)("LangID") = LangID) _
                        Select New TranslationInfo With {.Key = trans.Field(Of String)(DF_TRAN_KEY), .LangCount = 0, .Translation = trans.Field(Of String)(DF_TRAN_TEXT)}

            Return sqlResult.ToList
        End If
    End Function

    ''' <summary>
    ''' Gibt true, wenn schon Schlüsselwort vorhanden
    ''' </summary>
    ''' <param name="CatName">Kategorie</param>
    ''' <param name="Lang">Sprache</param>
    ''' <param name="Key">Schlüssel</param>
    Public Function HasTranslationKey(ByVal CatName As String, ByVal Lang As String, ByVal Key As String) As Boolean
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim CatID As Integer = CategoryIndex(CatName)
        Dim LangID As Integer = LanguageIndex(Lang)

        If (CatID < 0) And (LangID <= 0) Then
            Return False
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)

        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) _
                        Where (L.Field(Of Integer)("CategoryID") = CatID) _
                        And (L.Field(Of Integer)("LangID") = LangID) _
                        And (L.Field(Of String)("Keyword") = Key)

        Return sqlResult.Count > 0
    End Function

    ''' <summary>
    ''' Gibt die Anzahl der Übersetzungen für ein Schlüsselwort.
    ''' </summary>
    ''' <param name="CatName">Kategorie</param>
    ''' <param name="Key">Schlüssel</param>
    ''' <returns>Integer, sum(LangID) with Key</returns>
    Public Function TranslationCountByKey(ByVal CatName As String, ByVal Key As String) As Integer
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim CatID As Integer = CategoryIndex(CatName)

        If CatID < 0 Then
            Return 0
        End If

        Dim sqlResult As EnumerableRowCollection(Of DataRow)

        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) Where (L.Field(Of Integer)("CategoryID") = CatID) And (L.Field(Of String)("Keyword") = Key)

        ' Counts the key's rows in all languages of the category, that is, how many languages have
        ' it.
        Return sqlResult.Count
    End Function

    ''' <summary>
    ''' Class of Category Name in Table Entries
    ''' </summary>
    Class CategoryTranslated

        Public Property CatID As Integer
        Public Property CatName As String
        Public Property Translation As String

    End Class

    ''' <summary>
    ''' Class of Translation Info
    ''' </summary>
    Class TranslationInfo

        Public Property Key As String
        Public Property Translation As String
        Public Property LangCount As Integer

    End Class

    ''' <summary>
    ''' Gibt eine Liste der Übersetzungen zu übergebenem Sprach Index.
    ''' </summary>
    ''' <param name="LangID1">Sprach-Index (primäre Sprache)</param>
    ''' <param name="LangID2">Sprach-Index (sekundäre Sprache)</param>
    ''' <param name="CatName">Name der Kategorie.</param>
    ''' <returns>List(Of TranslationPrimSec) or nothing on failure.</returns>
    Public Function GetTranslationList(ByVal LangID1 As Integer, ByVal LangID2 As Integer, ByVal CatName As String) As List(Of TranslationPrimSec)
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim CatID As Integer = CategoryIndex(CatName)

        If CatID < 0 Then
            Return Nothing
        End If

        ' join translations prim_lang mit translations sec_lang
        Dim sqlResult As IEnumerable(Of TranslationPrimSec)
        ' Left outer join on the key. Every key of the primary language yields a row, and keys
        ' present only in the secondary language are left out. A missing secondary text becomes
        ' String.Empty, and two secondary rows for one key give two result rows.
        sqlResult = From trans1 In (From trans As DataRow In Dataset.Tables(DT_TRAN) Where (trans.Field(Of Integer)("CategoryID") = CatID) And (trans.Field(Of Integer)("LangID") = LangID1)) _
                    Group Join trans2 In (From trans As DataRow In Dataset.Tables(DT_TRAN) Where (trans.Field(Of Integer)("CategoryID") = CatID) And (trans.Field(Of Integer)("LangID") = LangID2)) _
                    On trans1.Field(Of String)(DF_TRAN_KEY) Equals trans2.Field(Of String)(DF_TRAN_KEY) Into gj = Group _
                    From trans In gj.DefaultIfEmpty() _
                    Select New TranslationPrimSec With {.Key = trans1.Field(Of String)(DF_TRAN_KEY), .TranslationPrim = trans1.Field(Of String)(DF_TRAN_TEXT), .TranslationSec = If(trans Is Nothing, String.Empty, trans.Field(Of String)(DF_TRAN_TEXT))}

        Return sqlResult.ToList
    End Function

    ''' <summary>
    ''' Klasse der ÜbersetzungsListe prim-lang, sec-lang
    ''' </summary>
    Class TranslationPrimSec

        Public Property Key As String

        Public Property TranslationPrim As String

        Public Property TranslationSec As String

    End Class

    ''' <summary>
    ''' Gibt ein DataSet zur Übersetzungsliste mit allen übergebenen Sprachen zurück.
    ''' </summary>
    ''' <param name="CategoryName">Name der Kategorie oder leer wenn alle Kategorien.</param>
    ''' <param name="Languages">List of String, Liste der zu exportierenden Sprachen.</param>
    ''' <returns>DataSet, translations data of categories and languages</returns>
    Public Function GetTranslationDataSet(ByVal CategoryName As String, ByVal Languages As List(Of String)) As DataSet
        If Dataset Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim retDataset As New DataSet

        ' Liste Cat
        Dim catList As New List(Of String)
        ' Empty or Nothing means every category with a non-negative ID, as returned by
        ' GetCategories.
        If String.IsNullOrEmpty(CategoryName) Then
            For Each catData In GetCategories()
                catList.Add(catData.CatName)
            Next
        Else
            catList.Add(CategoryName)
        End If

        Dim LoopCount As Integer
        For Each tmpCat In catList
            Dim retTable As DataTable = GetCatTranslationsTable(tmpCat, Languages)
            retDataset.Tables.Add(retTable)

            Dim catId = CategoryIndex(tmpCat)
            ' lang index
            Dim languageIdx As New List(Of Integer)
            For Each lan In Languages
                languageIdx.Add(LanguageIndex(lan))
            Next

            Dim AllKeysList As List(Of TranslationInfo) = GetTranslationKeyInfo(0, tmpCat)
            ' An unknown category has no key list and stays an empty table.
            If AllKeysList Is Nothing Then Continue For
            For Each keyInfo In AllKeysList
                ' Rows.Add with one value fills only the key column; the language columns are set
                ' below. The primary key on that column holds because the key list is grouped per
                ' key.
                Dim newRow As DataRow = retTable.Rows.Add(keyInfo.Key)
                For LoopCount = 0 To languageIdx.Count - 1
                    ' Column 0 is the key, so the language at position i sits in column i + 1; for
                    ' Languages {"de-DE", "en-US"}, en-US goes to column 2. The bound equals
                    ' Languages.Count because one index is added per language.
                    newRow(LoopCount + 1) = GetTranslation(tmpCat, Languages(LoopCount), keyInfo.Key)
                Next
            Next
        Next

        Return retDataset
    End Function

    Private Function GetCatTranslationsTable(ByVal Cat As String, ByVal LangList As List(Of String)) As DataTable
        Dim catTable As New DataTable
        ' Each category becomes its own table named after it. DataSet.Tables.Add throws if two
        ' tables get the same name.
        catTable.TableName = Cat

        ' table header
        catTable.Columns.Add(New DataColumn(DF_TRAN_KEY, GetType(String)))
        For Each catLang In LangList
            ' Each language name becomes a column name, so Languages must not contain the same
            ' name twice, or DataColumnCollection.Add throws DuplicateNameException.
            catTable.Columns.Add(New DataColumn(catLang, GetType(String)))
        Next
        catTable.PrimaryKey = {catTable.Columns(0)}
        catTable.AcceptChanges()

        Return catTable
    End Function

    Public Function ValidKey(ByVal TransKey As String, ByVal CurCat As String, ByRef errorMessage As String) As Boolean
        ' Validierung
        '   neues Schlüsselwort:
        '       eindeutig in Kategorie
        '       Mindestlänge 1
        ' Namen
        If (String.IsNullOrEmpty(TransKey)) Or (String.IsNullOrEmpty(CurCat)) Then
            Return False
        End If

        Try
            ' zuerst mal schauen ob es den Eintrag gibt
            If Me.TranslationCountByKey(CurCat, TransKey) > 0 Then
                ' ja
                errorMessage = String.Format("Schlüssel {0} existiert bereits.", TransKey)
                Return False
            End If

            ' Schlüssel neu
            errorMessage = ""
            Return True

            ' sonstige Fehler
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Neuer Key
    ''' </summary>
    ''' <param name="Category">Name der Kategorie</param>
    ''' <param name="Lang">Name der Sprache</param>
    ''' <param name="Key">Neues Schlüsselwort</param>
    ''' <param name="PrimText">Neue übersetzung</param>
    Public Sub AddKey(ByVal Category As String, ByVal Lang As String, ByVal Key As String, ByVal PrimText As String)
        ' The key must be absent in every language of the category, not only in Lang. The MsgBox
        ' blocks until the user closes it.
        If TranslationCountByKey(Category, Key) <> 0 Then
            MsgBox(String.Format("Schüssel {0} existiert schon in {1}.", Key, Category))
            Exit Sub
        End If

        ' Key-Translation anfügen
        Me.AddTranslation(Category, Lang, Key, PrimText)
    End Sub

    ''' <summary>
    ''' Key ändern
    ''' </summary>
    ''' <param name="Category">Category name</param>
    ''' <param name="Lang">Sprache</param>
    ''' <param name="OldKey">Altes Schlüsselwort</param>
    ''' <param name="OldPrimText">Text der primären Sprache</param>
    ''' <param name="NewKey">Neues Schlüsselwort</param>
    ''' <param name="NewPrimText">Neuer Primärer Text</param>
    Public Function ChangeKey(ByVal Category As String, ByVal Lang As String, ByVal OldKey As String, ByVal OldPrimText As String, ByVal NewKey As String, ByVal NewPrimText As String) As Boolean
        ' ist neuer Key vorhanden?
        ' erlaubt 
        ' A: Key haben primary, secondary ..., gesucht(old key)
        ' B: Key haben primary, secondary ..., gesucht(old key), new-key
        Dim sqlResult As EnumerableRowCollection(Of DataRow)
        Dim CatID As Integer = CategoryIndex(Category)
        Dim LangID As Integer = LanguageIndex(Lang)

        If (CatID < 0) And (LangID <= 0) Then
            Return False
        End If

        sqlResult = From L As DataRow In Dataset.Tables(DT_TRAN) _
                        Where (L.Field(Of Integer)("CategoryID") = CatID) _
                        And (L.Field(Of String)("Keyword") = OldKey)

        If sqlResult.Count > 0 Then
            ' Text der Primär-Sprache ändern
            For Each trans As DataRow In sqlResult
                If trans("LangID") = LangID Then
                    trans.Item(DF_TRAN_TEXT) = NewPrimText
                End If
                trans.Item(DF_TRAN_KEY) = NewKey
            Next

            _DataChanged = True
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' resprective Key löschen
    ''' </summary>
    ''' <param name="Category">Name der Kategorie</param>
    ''' <param name="Lang">Name der Sprache</param>
    ''' <param name="Key">Zu löschendes Schlüsselwort</param>
    Public Sub DelKey(ByVal Category As String, ByVal Lang As String, ByVal Key As String)
        Dim CategoryId As Integer = Me.CategoryIndex(Category)

        If CategoryId > 0 Then
            ' An empty Lang deletes the key in every language after a Yes/No confirmation.
            ' Otherwise only the row of that language is removed, without asking.
            If String.IsNullOrEmpty(Lang) Then
                ' nur Key löschen
                Dim translationCount As Integer = TranslationCountByKey(Category, Key)
                ' translationCount is used as a Boolean, so any nonzero count means there is
                ' something to delete.
                If translationCount Then
                    If vbYes = MsgBox(String.Format("Alle {0} Übersetzungen für Schüssel {1} löschen?", translationCount, Key), MsgBoxStyle.YesNo) Then
                        ' Alle Sprachen löschen
                        Me.DeleteTranslation(Category, Key)
                    End If
                End If
            Else
                ' Löschen Key & Lang
                Dim LanguageId As Integer = LanguageIndex(Lang)
                If LanguageId > 0 Then
                    If HasTranslationKey(Category, Lang, Key) Then
                        ' Sprache löschen
                        Me.DeleteTranslation(Category, Lang, Key)
                    End If
                End If
            End If
        End If
    End Sub

End Class
