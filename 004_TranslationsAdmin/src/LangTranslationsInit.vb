Public Class LangTranslationsInit
    Inherits LangTranslations

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(DataSetFile As String)
        MyBase.New(DataSetFile)
    End Sub

#Region "Other operations"

    ' Save the dataset to its XML file when there are changes
    Public Function SaveToXMLFile(CreateSchema As Boolean) As Boolean
        ' With the parameterless constructor the source file is empty, so the write throws, its
        ' message is shown and False is returned.
        Return SaveToXMLFile(_SourceFile, CreateSchema)
    End Function

    ' Save the dataset to an XML file when there are changes or the file does not exist
    Public Function SaveToXMLFile(DataSetFile As String, CreateSchema As Boolean) As Boolean
        Try
            ' A file that does not exist yet is written even without changes, so a fresh base set
            ' can be put on disk.
            If DataChanged Or Not IO.File.Exists(DataSetFile) Then
                ' Without the schema, a reload infers String columns and loses keys and relations.
                Dim schemamode As XmlWriteMode = XmlWriteMode.IgnoreSchema
                If CreateSchema Then
                    schemamode = XmlWriteMode.WriteSchema
                End If
                Me.Dataset.WriteXml(DataSetFile, schemamode)
                ' These are set only after WriteXml succeeds, so a failed write keeps the changes
                ' flagged and the old source file.
                _DataChanged = False
                _SourceFile = DataSetFile
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Any write error, such as a bad path or denied access, is shown, then False returned.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Return False
        End Try
    End Function

#End Region

#Region "Language management"

    ' Add a language
    Public Function AddLanguage(LangLocal As String, LangLong As String) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException

        Dim Result = From L In Dataset.Tables(DT_LAN) Where L.Field(Of String)("LocalName") = LangLocal.ToUpper
        ' Duplicates are checked on the upper-case name, so "fr" and "FR" are the same language. A
        ' new ID is the current maximum plus one, so IDs 1 and 2 give 3. The seeded EN row keeps
        ' Max from running on an empty table.
        If Result.Count > 0 Then Return False

        ' Find out maximum ID
        Dim MaxID = (From L In Dataset.Tables(DT_LAN) Select L.Field(Of Integer)("LangID")).Max
        ' Add
        Dataset.Tables(DT_LAN).Rows.Add(MaxID + 1, LangLocal.ToUpper, LangLong)
        ' Save Changes State
        _DataChanged = True

        Return True
    End Function

#End Region


#Region "Category management"

    ' Add a category
    Public Function AddCategory(CatName As String) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException

        Dim Result = From L In Dataset.Tables(DT_CAT) Where L.Field(Of String)("CategoryName") = CatName.ToUpper
        ' With the seeded INTERN row at 0, the first added category gets ID 1.
        If Result.Count > 0 Then Return False

        ' Find out maximum ID
        Dim MaxID = (From L In Dataset.Tables(DT_CAT) Select L.Field(Of Integer)(DF_CAT_ID)).Max
        ' Add
        Dataset.Tables(DT_CAT).Rows.Add(MaxID + 1, CatName.ToUpper)
        ' Save Changes State
        _DataChanged = True

        Return True

    End Function

#End Region


#Region "Translation management"

    ' Add a translation of a Category
    Public Function AddCategoryTranslation(CatName As String, LangLocal As String, Value As String) As Boolean
        Return AddCategoryTranslation(CatName, LangLocal, Value, False)
    End Function

    ' Add a translation of a Category
    Public Function AddCategoryTranslation(CatName As String, LangLocal As String, Value As String, Overwrite As Boolean) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException
        Dim CatIndex = CategoryIndex(CatName)
        Dim LanIndex = LanguageIndex(LangLocal)

        ' CatIndex 0 is allowed here, so the internal category can itself get a translated name.
        If (CatIndex < 0 Or LanIndex <= 0) Then Return False

        ' Category names are stored as keywords of category 0, one row per language. For example,
        ' (0, 2, "MENU", text) names category MENU in language 2.
        Dim Result = From L In Dataset.Tables(DT_TRAN) Where L.Field(Of Integer)(DF_TRAN_CAT_ID) = 0 And _
                                                             L.Field(Of Integer)(DF_TRAN_LAN_ID) = LanIndex And _
                                                             L.Field(Of String)(DF_TRAN_KEY) = CatName.ToUpper

        If Result.Count > 0 Then
            ' overwrite ?
            If Overwrite Then
                ' Overwriting edits the existing row in place, and no row is added.
                Result(0)(DF_TRAN_TEXT) = Value
                _DataChanged = True
                Return True
            Else
                Return False
            End If
        End If

        ' Add
        Dataset.Tables(DT_TRAN).Rows.Add(0, LanIndex, CatName.ToUpper, Value)
        ' Save Changes State
        _DataChanged = True

        Return True
    End Function

    ' Add a translation
    Public Function AddTranslation(CatName As String, LangLocal As String, Key As String, Value As String) As Boolean
        Return AddTranslation(CatName, LangLocal, Key, Value, False)
    End Function

    ' Add a translation
    Public Function AddTranslation(CatName As String, LangLocal As String, Key As String, Value As String, Overwrite As Boolean) As Boolean
        If Dataset Is Nothing Then Throw New ArgumentNullException
        Dim CatIndex = CategoryIndex(CatName)
        Dim LanIndex = LanguageIndex(LangLocal)

        ' CatIndex 0 is rejected, so ordinary keywords cannot go into the internal category.
        ' Category names go through AddCategoryTranslation.
        If (CatIndex <= 0 Or LanIndex <= 0) Then Return False

        Dim Result = From L In Dataset.Tables(DT_TRAN) Where L.Field(Of Integer)(DF_TRAN_CAT_ID) = CatIndex And _
                                                             L.Field(Of Integer)(DF_TRAN_LAN_ID) = LanIndex And _
                                                             L.Field(Of String)(DF_TRAN_KEY) = Key

        If Result.Count > 0 Then
            ' overwrite ?
            If Overwrite Then
                Result(0)(DF_TRAN_TEXT) = Value
                _DataChanged = True
                Return True
            Else
                Return False
            End If
        End If

        ' Add
        Dataset.Tables(DT_TRAN).Rows.Add(CatIndex, LanIndex, Key, Value)
        ' Save Changes State
        _DataChanged = True

        Return True
    End Function

#End Region

#Region "Support dataset creation"

    ' Return a populated table for a screen
    Private Function GetCatTranslationsTable(Cat As String, LangList As List(Of String)) As DataTable
        ' The table has one row per keyword and one String column per language in LangList, with
        ' Keyword as the key. A repeated language name throws DuplicateNameException.
        Dim DT As New DataTable
        DT.TableName = Cat

        DT.Columns.Add(New DataColumn(DF_TRAN_KEY, GetType(String)))      ' Keyword

        For Each Lan In LangList
            DT.Columns.Add(New DataColumn(Lan, GetType(String)))
        Next
        ' Primary key
        DT.PrimaryKey = {DT.Columns(0)}
        DT.AcceptChanges()
        Return DT
    End Function

#End Region

End Class
