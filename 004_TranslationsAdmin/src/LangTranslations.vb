Imports System.Data

Public Class LangTranslations

    ' Const for Language initial datatable on schema
    Protected Const DT_LAN As String = "P_Languages"
    Protected Const DF_LAN_ID As String = "LangID"
    Protected Const DF_LAN_LOC As String = "LocalName"
    Protected Const DF_LAN_LOC_NAME As String = "LongLocalName"
    ' Primary Language code
    Public Const DF_LAN_PRIM_LAN As String = "EN"

    ' Const for Category initial datatable on schema
    Protected Const DT_CAT As String = "P_Categories"
    Protected Const DF_CAT_ID As String = "CatID"
    Protected Const DF_CAT_NAME As String = "CategoryName"
    ' Internal category
    Public Const DF_CAT_INTERNAL_NAME As String = "INTERN"

    Protected Const DT_TRAN As String = "P_Translations"
    ' Cons for translations DataTable
    Protected Const DF_TRAN_CAT_ID As String = "CategoryID"
    Protected Const DF_TRAN_LAN_ID As String = "LangID"
    Protected Const DF_TRAN_KEY As String = "Keyword"
    Protected Const DF_TRAN_TEXT As String = "LocalText"

    Private _DS As DataSet
    Protected _SourceFile As String = ""
    Protected _DataChanged As Boolean = False


    ' Base constructor
    Protected Sub New()
        _DS = CreateBaseDataset()
    End Sub


    ' Base constructor with file
    Public Sub New(DataSetFile As String)
        ' When the path is empty or the file is missing, _DS stays Nothing. The counts and lookups
        ' then fail, and GetTranslation throws ArgumentNullException.
        If String.IsNullOrEmpty(DataSetFile) Then Return
        If IO.File.Exists(DataSetFile) Then
            _DS = New DataSet
            ' Column types, keys and relations come only from an inline schema in the file.
            ' Without one, ReadXml infers String columns, and the Field(Of Integer) lookups below
            ' need integer IDs.
            _DS.ReadXml(DataSetFile)
            _SourceFile = DataSetFile
        End If

    End Sub

#Region "Properties"

    ' Return the data model
    Public ReadOnly Property Dataset As DataSet
        Get
            Return _DS
        End Get
    End Property

    ' Source file
    Public ReadOnly Property SourceFile As String
        Get
            Return _SourceFile
        End Get
    End Property

    ' Return if there are unsaved changes
    Public ReadOnly Property DataChanged As Boolean
        Get
            Return _DataChanged
        End Get
    End Property

    ' Return number of categories
    Public ReadOnly Property CategoryCount As Integer
        Get
            Return _DS.Tables(DT_CAT).Rows.Count
        End Get
    End Property

    ' Return number of languages
    Public ReadOnly Property LanguageCount As Integer
        Get
            Return _DS.Tables(DT_LAN).Rows.Count
        End Get
    End Property

    ' Return number of translations
    Public ReadOnly Property TranslationCount As Integer
        Get
            Return _DS.Tables(DT_TRAN).Rows.Count
        End Get
    End Property

    ' Return the existence of a category
    Default Public ReadOnly Property HasCategory(CatName As String) As Boolean
        Get
            ' Category IDs start at 0, the internal category, so 0 counts as found.
            Return CategoryIndex(CatName) >= 0
        End Get
    End Property

    ' Return the existence of a language
    Public ReadOnly Property HasLanguage(LangName As String) As Boolean
        Get
            ' In the base set, language IDs start at 1 with the primary language, so only IDs
            ' above 0 count as found.
            Return LanguageIndex(LangName) > 0
        End Get
    End Property

    ' Language name / local alias of a language
    Public ReadOnly Property Language(index As Integer) As String
        Get
            ' Get the Language by the index
            Dim Filter As String = String.Format("{0} = '{1}'", DF_LAN_ID, index.ToString)
            ' The quoted ID is converted for the integer column. DV(0) throws when no row has that
            ' ID.
            Dim DV As New DataView(_DS.Tables(DT_LAN), Filter, DF_LAN_ID, DataViewRowState.CurrentRows)
            Return DV(0)(DF_LAN_LOC).ToString
        End Get
    End Property

    ' Category name of index
    Public ReadOnly Property Category(index As Integer) As String
        Get
            ' Get the Category by the index
            Dim Filter As String = String.Format("{0} = '{1}'", DF_CAT_ID, index.ToString)
            ' DV(0) throws when no category has that ID.
            Dim DV As New DataView(_DS.Tables(DT_CAT), Filter, DF_CAT_ID, DataViewRowState.CurrentRows)
            Return DV(0)(DF_CAT_NAME).ToString
        End Get
    End Property

#End Region

#Region "PP Methods"

    ' Given a Category name, Return the index
    Public Function CategoryIndex(CatName As String) As Integer
        ' find the row by name
        Dim Result = From L In _DS.Tables(DT_CAT) Where L.Field(Of String)(DF_CAT_NAME) = CatName.ToUpper
        ' Names are stored upper-case, so matching against CatName.ToUpper makes the lookup
        ' case-insensitive. A Nothing name throws.
        If Result.Count > 0 Then
            Return Result.First.Field(Of Integer)(DF_CAT_ID)
        End If
        Return -1
    End Function

    ' Given a Language name, Return the index
    Public Function LanguageIndex(LangName As String) As Integer
        ' find the row by name
        Dim Result = From L In _DS.Tables(DT_LAN) Where L.Field(Of String)(DF_LAN_LOC) = LangName.ToUpper
        ' Uses the same upper-case matching as CategoryIndex, and -1 means not found.
        If Result.Count > 0 Then
            Return Result.First.Field(Of Integer)(DF_LAN_ID)
        End If
        Return -1
    End Function

    ' Translation operations
    Public Function DoTranslation(CatName As String, LangLocal As String, Key As String) As String
        Return GetTranslation(CatName, LangLocal, Key)
    End Function


    ' Get the translation value of a keyword
    Public Function GetTranslation(CatName As String, LangLocal As String, Key As String) As String

        If _DS Is Nothing Then Throw New ArgumentNullException
        Dim CatIndex = CategoryIndex(CatName)
        Dim LanIndex = LanguageIndex(LangLocal)

        ' A missing category or language gives an empty string rather than an error.
        If (CatIndex < 0 Or LanIndex < 0) Then Return ""

        ' get the row by primary key
        Dim Result = From L In _DS.Tables(DT_TRAN) Where L.Field(Of Integer)(DF_TRAN_CAT_ID) = CatIndex And _
                                                         L.Field(Of Integer)(DF_TRAN_LAN_ID) = LanIndex And _
                                                         L.Field(Of String)(DF_TRAN_KEY) = Key

        ' Unlike category and language names, the keyword is matched exactly, with case.
        If Result.Count > 0 Then
            Return Result.First.Field(Of String)(DF_TRAN_TEXT)
        End If

        Return ""
    End Function


#End Region

#Region "Base dataset creation"

    Private Function CreateBaseDataset() As DataSet
        Dim DS As New DataSet
        Dim DT_Lang = GetLanguagesTable()
        Dim DT_Cat = GetCategoriesTable()
        Dim DT_Translations = GetTranslationsTable()
        ' Add tables
        DS.Tables.Add(DT_Cat)
        DS.Tables.Add(DT_Lang)
        DS.Tables.Add(DT_Translations)
        ' Add relations
        DS.Relations.Add("CategoryTranslations", New DataColumn() {DT_Cat.Columns(0)}, New DataColumn() {DT_Translations.Columns(0)}, True)
        ' Both relations create foreign key constraints on translation columns 0 (CategoryID) and
        ' 1 (LangID), so every translation must point at an existing category and language. The
        ' seed row passes because category 0 and language 1 exist.
        DS.Relations.Add("LanguageTranslations", New DataColumn() {DT_Lang.Columns(0)}, New DataColumn() {DT_Translations.Columns(1)}, True)

        Return DS
    End Function

    Private Function GetLanguagesTable() As DataTable
        Dim DT As New DataTable
        DT.TableName = DT_LAN
        DT.Columns.Add(New DataColumn(DF_LAN_ID, GetType(Integer)))      ' ID (Primary)
        DT.Columns.Add(New DataColumn(DF_LAN_LOC, GetType(String)))     ' Language locale name
        DT.Columns.Add(New DataColumn(DF_LAN_LOC_NAME, GetType(String))) ' Language name (EN language)
        'Primary key
        DT.PrimaryKey = {DT.Columns(0)}
        ' "EN" is the neutral English culture, so the long name stored for language 1 is
        ' "English".
        Dim PrimLanC = New Globalization.CultureInfo(DF_LAN_PRIM_LAN)
        DT.Rows.Add(1, DF_LAN_PRIM_LAN, PrimLanC.EnglishName)
        ' Accepting the seed rows marks them Unchanged, so a fresh set holds no pending row
        ' changes.
        DT.AcceptChanges()
        Return DT
    End Function

    Private Function GetCategoriesTable() As DataTable
        Dim DT As New DataTable
        DT.TableName = DT_CAT
        DT.Columns.Add(New DataColumn(DF_CAT_ID, GetType(Integer)))      ' ID (Primary)
        DT.Columns.Add(New DataColumn(DF_CAT_NAME, GetType(String)))     ' Category locale name
        ' Primary key
        DT.PrimaryKey = {DT.Columns(0)}
        ' Add base data
        DT.Rows.Add(0, DF_CAT_INTERNAL_NAME)
        ' ID 0 is reserved for INTERN, so AddCategory numbers new categories from 1.
        DT.AcceptChanges()
        Return DT
    End Function

    Private Function GetTranslationsTable() As DataTable
        Dim DT As New DataTable
        DT.TableName = DT_TRAN

        DT.Columns.Add(New DataColumn(DF_TRAN_CAT_ID, GetType(Integer)))     ' Category ID
        DT.Columns.Add(New DataColumn(DF_TRAN_LAN_ID, GetType(Integer)))      ' Language Id
        DT.Columns.Add(New DataColumn(DF_TRAN_KEY, GetType(String)))      ' Keyword
        DT.Columns.Add(New DataColumn(DF_TRAN_TEXT, GetType(String)))     ' Local text
        ' Primary key
        DT.PrimaryKey = {DT.Columns(0), DT.Columns(1), DT.Columns(2)}
        ' Add base data
        DT.Rows.Add(0, 1, DF_CAT_INTERNAL_NAME, "Internal")
        ' The key is category, language and keyword, so adding a second row with the same three
        ' values throws ConstraintException. The seed row names INTERN in category 0 for language
        ' 1.
        DT.AcceptChanges()
        Return DT
    End Function

#End Region

End Class
