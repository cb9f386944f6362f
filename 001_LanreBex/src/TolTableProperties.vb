' Holds an editable copy of tolerance-table preferences and exposes it to a WPF settings view
' through bindable properties. The constructor stores the object returned by ShallowCopy and then
' runs Init. Init reads that object's language settings, may clear its stored second language, and
' fills the choice lists the view offers: second languages found as files, decimal samples, line
' widths, installed fonts, localized alignment and table-form labels, and a sample data grid.
' Nearly every property ending in WPF reads or writes one field of the preferences object and then
' raises OnPropertyChanged, which comes from BaseModel. The second-language setter normalizes the
' stored value and then calls UpdateSecondLanguage, which rebuilds the column headers in that
' language.
Imports System.ComponentModel
Imports System.IO
Imports VALRETIA.Framework.Text

Friend Class TolTableProperties
    Inherits BaseModel

    ''' <summary>
    ''' The preferences object that every WPF property reads and writes. It is set only in the
    ''' constructor, and callers get it back through TablePreferences to apply the edits.
    ''' </summary>
    Private _TablePreferences As TolTablePreferences
    ''' <summary>
    ''' Text source for the second-language column headers. UpdateSecondLanguage sets it to Nothing
    ''' when no language is given, when multi-language mode is on, or when the language file reports
    ''' an error.
    ''' </summary>
    Private _SecondLangNls As NLS
    Private Const ATTR_LIST_NAME As String = "PBUSETools"
    Private Const ATTR_NAME_TOL_TAB As String = "TolTableAttr"

    ''' <summary>
    ''' List of the column headers in the currently selected secondary language
    ''' </summary>
    ''' <remarks></remarks>
    Private _TextHeadersSecLang As List(Of String) = New List(Of String)(New String() {"  Passmaß   ", " Abmaß ", " Höchstmaß ", " Mindestmaß ", " Grenzmaß "})
    ''' <summary>
    ''' List that contains the available secondary languages
    ''' </summary>
    ''' <remarks></remarks>
    Private _LangList As New List(Of String)
    ''' <summary>
    ''' Each key is a number of decimal places and each value is a sample number written with that
    ''' many digits after the point. For example, key 3 pairs with "1.123".
    ''' </summary>
    Private _Decimals As List(Of KeyValuePair(Of Integer, String)) = New List(Of KeyValuePair(Of Integer, String))
    ''' <summary>
    ''' Each label is a width in millimetres, and each value is that figure divided by 1000, which
    ''' is the same length in metres. For example, "0.35 mm" pairs with 0.00035.
    ''' </summary>
    Private _LineWidthList As List(Of KeyValuePair(Of String, Double)) = New List(Of KeyValuePair(Of String, Double))
    ''' <summary>
    ''' Family names of the fonts installed on the machine, filled once by Init.
    ''' </summary>
    Private _FontList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Pairs each horizontal alignment value with its localized label. The list stays empty if Init
    ''' gets no text source.
    ''' </summary>
    Private _AlignmentList As List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)) = New List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String))
    ''' <summary>
    ''' Pairs each TableForm value with a localized label, in the order Tolerances, Limits,
    ''' TolerancesLimits, ToleranceUpperLower, UpperLower.
    ''' </summary>
    Private _TableColumnsList As List(Of KeyValuePair(Of TolTablePreferences.TableForm, String)) = New List(Of KeyValuePair(Of TolTablePreferences.TableForm, String))
    ''' <summary>
    ''' Outer list of rows, each holding four strings. The last two rows repeat the two rows before
    ''' them.
    ''' </summary>
    Private _SampleDataArray As List(Of List(Of String)) = New List(Of List(Of String))
    ''' <summary>
    ''' Backing field for SheetInfoWPF. This is the only displayed value that is not stored in the
    ''' preferences object.
    ''' </summary>
    Private sheetInfo As String

    ''' <summary>
    ''' Only the SelectPosWPF setter sets this to True, and nothing in this class sets it back. The
    ''' code that reads the flag has to reset it through SelectPosChanged.
    ''' </summary>
    Private _SelectPosChanged As Boolean = False
    ''' <summary>
    ''' Number of header entries UpdateSecondLanguage builds. The default of 5 matches the five
    ''' entries in _TextHeadersSecLang.
    ''' </summary>
    Private _ColumnCount As Integer = 5

    ''' <summary>
    ''' Returns the object that all setters have modified, not the TablePrefs instance that was
    ''' passed to the constructor.
    ''' </summary>
    Public ReadOnly Property TablePreferences As TolTablePreferences
        Get
            Return _TablePreferences
        End Get
    End Property

    'standard constructor
    Public Sub New(ByVal TablePrefs As TolTablePreferences)
        ' make a copy of the original
        _TablePreferences = TablePrefs.ShallowCopy()
        ' Must run after _TablePreferences is assigned, because Init reads DoMultiLanguage,
        ' PrimaryLanguage and SecondLanguageRow from it and may clear SecondLanguageRow.
        Init()
    End Sub


#Region "Image"

    ''' <summary>
    ''' The image properties return fixed resource paths for the view. Browsable(False) from
    ''' System.ComponentModel hides these properties, like the others in this class, from
    ''' property-grid style editors.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ImagePositionTopLeft As String
        Get
            Return "/ClsTab_219;Component/Images/Links oben.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImagePositionTopRight As String
        Get
            Return "/ClsTab_219;Component/Images/Rechts oben.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImagePositionBottomLeft As String
        Get
            Return "/ClsTab_219;Component/Images/Links unten.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImagePositionBottomRight As String
        Get
            Return "/ClsTab_219;Component/Images/Rechts unten.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImageFilterAll As String
        Get
            Return "/ClsTab_219;Component/Images/Optionen_Alles_32.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImageFilterFit As String
        Get
            Return "/ClsTab_219;Component/Images/Optionen_h7_32.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImageFilterTol As String
        Get
            Return "/ClsTab_219;Component/Images/Optionen_+-_32.ico"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Starts with five fixed header strings. UpdateSecondLanguage clears this list and then
    ''' refills it, leaving it empty when no separate language is loaded.
    ''' </summary>
    <Browsable(False)>
    Public Property TextHeadersSecLang() As List(Of String)
        Get
            Return _TextHeadersSecLang
        End Get
        Set
            _TextHeadersSecLang = Value
        End Set
    End Property

    ''' <summary>
    ''' After Init, index 0 holds the blank "no second language" entry and any real choices start at
    ''' index 1. SecondLanguageWPF and LangTipWPF both depend on this layout.
    ''' </summary>
    <Browsable(False), DisplayName("LangList")>
    Public Property LangList() As List(Of String)
        Get
            Return _LangList
        End Get
        Set
            _LangList = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property Decimals() As List(Of KeyValuePair(Of Integer, String))
        Get
            Return _Decimals
        End Get
        Set
            _Decimals = Value
        End Set
    End Property

    <Browsable(False), DisplayName("LineWidthList")>
    Public Property LineWidthList() As List(Of KeyValuePair(Of String, Double))
        Get
            Return _LineWidthList
        End Get
        Set
            _LineWidthList = Value
        End Set
    End Property

    <Browsable(False), DisplayName("FontList")>
    Public Property FontList() As List(Of String)
        Get
            Return _FontList
        End Get
        Set
            _FontList = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property AlignmentList() As List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String))
        Get
            Return _AlignmentList
        End Get
        Set
            _AlignmentList = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property TableColumnsList() As List(Of KeyValuePair(Of TolTablePreferences.TableForm, String))
        Get
            Return _TableColumnsList
        End Get
        Set
            _TableColumnsList = Value
        End Set
    End Property

    <Browsable(False)>
    Public Property SampleDataArray() As List(Of List(Of String))
        Get
            Return _SampleDataArray
        End Get
        Set
            _SampleDataArray = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the language list on every call. Every other list is filled only while it is empty, so
    ''' calling Init again leaves those entries as they are but appends the language entries again.
    ''' </summary>
    Public Sub Init()
        Dim errorNum As Integer
        ' The alignment block tests this text source for Nothing before using it.
        Dim textNls As NLS = VALRETIAToolInfo.GetNLS()

        Try

            ' The blank entry comes first so that clearing the second language is always offered
            ' at index 0.
            LangList.Add(String.Empty)
            ' In multi-language mode the list gets a single real entry, the localized translate
            ' label at index 1. No language files are scanned, and the stored SecondLanguageRow is
            ' left unchanged.
            If _TablePreferences.DoMultiLanguage Then
                LangList.Add(textNls.GetNLString("FormMainTab3.SecondLanguageTranslate", errorNum))
            Else
                ' Language files are looked up in the folder returned by GetLanguageSource for the
                ' application directory. The multi-language branch of UpdateSecondLanguage returns
                ' before reaching the line that loads a language from this folder.
                Dim directoryOfLanguageFiles As String = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
                Dim di As DirectoryInfo = New DirectoryInfo(directoryOfLanguageFiles)
                Dim languageFilePrefix As String = "ClsTab_lan_"
                ' The file filter becomes "ClsTab_lan_*.txt". A file named ClsTab_lan_fr.txt
                ' therefore yields the entry "fr" after the prefix and extension are removed.
                Dim filter As String = languageFilePrefix & "*" & ".txt"
                ' Only the folder itself is searched; subfolders are not. If the folder is
                ' missing, the exception is handled by the Catch block below.
                Dim languageFiles() As FileInfo = di.GetFiles(filter, SearchOption.TopDirectoryOnly)
                Dim langModeAllowedWithoutDM As Boolean = False
                For Each langFile As FileInfo In languageFiles
                    ' Skips the primary language with a case-insensitive substring test. With
                    ' primary "en", ClsTab_lan_EN.txt is skipped, and so is any name containing
                    ' "_lan_en", such as ClsTab_lan_eng.txt.
                    If Not langFile.Name.ToLower.Contains("_lan_" & _TablePreferences.PrimaryLanguage.ToLower) Then
                        ' Replace removes every occurrence of the prefix and of ".txt" from the
                        ' name, not only the leading prefix and trailing extension.
                        Dim strCopy As String = langFile.Name.Replace(languageFilePrefix, "")
                        strCopy = strCopy.Replace(".txt", "")
                        LangList.Add(strCopy)
                        ' This is an exact, case-sensitive match against the stored second
                        ' language, so "FR" stored with a file named "fr" does not count as a
                        ' match.
                        If _TablePreferences.SecondLanguageRow = strCopy Then
                            langModeAllowedWithoutDM = True
                        End If
                    End If
                Next
                ' If no remaining file matched the stored value, including the case where it names
                ' the primary language, the value is cleared. This keeps SecondLanguageWPF from
                ' returning anything that LangList lacks.
                If Not langModeAllowedWithoutDM Then
                    _TablePreferences.SecondLanguageRow = ""
                End If
            End If
        Catch ex As Exception
            ' The language list is incomplete, so a stored second language may have no entry in it.
            If Not _TablePreferences.DoMultiLanguage Then _TablePreferences.SecondLanguageRow = ""
        End Try

        ' Filled only when empty, so entries already present survive another Init call.
        If Decimals.Count <= 0 Then
            ' Keys 0 to 7 are added in order, so the list index equals the number of decimals.
            Decimals.Add(New KeyValuePair(Of Integer, String)(0, "1"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(1, "1.1"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(2, "1.12"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(3, "1.123"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(4, "1.1234"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(5, "1.12345"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(6, "1.123456"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(7, "1.1234567"))
        End If

        If LineWidthList.Count <= 0 Then
            ' The labels use a point as decimal separator regardless of culture, because they are
            ' fixed strings.
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.13 mm", 0.00013))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.18 mm", 0.00018))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.25 mm", 0.00025))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.35 mm", 0.00035))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.5 mm", 0.0005))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.7 mm", 0.0007))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("1.0 mm", 0.001))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("1.4 mm", 0.0014))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("2.0 mm", 0.002))
        End If

        If FontList.Count <= 0 Then
            ' The list follows the order in which InstalledFontCollection returns its families. No
            ' names are filtered or removed as duplicates.
            Dim installedFontCollection As New System.Drawing.Text.InstalledFontCollection
            For Each installedFamily As System.Drawing.FontFamily In installedFontCollection.Families
                FontList.Add(installedFamily.Name)
            Next
        End If

        If AlignmentList.Count <= 0 Then
            ' Without a text source the list stays empty, and a later Init call tries again
            ' because of the emptiness check.
            If textNls IsNot Nothing Then
                Dim outputString As String = textNls.GetNLString("FormMainTab3.ColAlignLeft", errorNum)
                AlignmentList.Add(New KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)(TolTablePreferences.SETextHzAlignment.TextHzAlignLeft, outputString))
                outputString = textNls.GetNLString("FormMainTab3.ColAlignRight", errorNum)
                AlignmentList.Add(New KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)(TolTablePreferences.SETextHzAlignment.TextHzAlignRight, outputString))
                outputString = textNls.GetNLString("FormMainTab3.ColAlignCenter", errorNum)
                AlignmentList.Add(New KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)(TolTablePreferences.SETextHzAlignment.TextHzAlignCenter, outputString))
            End If
        End If

        If TableColumnsList.Count <= 0 Then
            ' Labels come from the keys FormMain.ToolBarDD1 to FormMain.ToolBarDD5, taken in the
            ' same order as the TableForm values they pair with.
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.Tolerances, textNls.GetNLString("FormMain.ToolBarDD1", errorNum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.Limits, textNls.GetNLString("FormMain.ToolBarDD2", errorNum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.TolerancesLimits, textNls.GetNLString("FormMain.ToolBarDD3", errorNum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.ToleranceUpperLower, textNls.GetNLString("FormMain.ToolBarDD4", errorNum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.UpperLower, textNls.GetNLString("FormMain.ToolBarDD5", errorNum)))
        End If

        ' The sample values use a comma as decimal separator. They are display text only and are
        ' never parsed here.
        If SampleDataArray.Count <= 0 Then
            SampleDataArray.Add(New List(Of String)({"25k6", "28f8", "32", "34a11"}))
            SampleDataArray.Add(New List(Of String)({"-0,310", "+0,200", "-0,02", "0,015"}))
            SampleDataArray.Add(New List(Of String)({"-0,470", "0,000", "-0,053", "0,002"}))
            SampleDataArray.Add(New List(Of String)({"33,690", "32,200", "27,980", "25,015"}))
            SampleDataArray.Add(New List(Of String)({"33,530", "32,000", "27,947", "25,002"}))
            SampleDataArray.Add(New List(Of String)({"33,690", "32,200", "27,980", "25,015"}))
            SampleDataArray.Add(New List(Of String)({"33,530", "32,000", "27,947", "25,002"}))
        End If

    End Sub

#Region "Preferences File"

    ''' <summary>
    ''' Calls GetNLS again on every read and returns the result typed as Object.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property TextWPF() As Object
        Get
            Return VALRETIAToolInfo.GetNLS()
        End Get
    End Property

    ''' <summary>
    ''' Unlike the preference-backed properties, this one keeps its value only in this object.
    ''' </summary>
    <Browsable(False)>
    Public Property SheetInfoWPF() As String
        Get
            Return sheetInfo
        End Get
        Set(ByVal Value As String)
            sheetInfo = Value
            OnPropertyChanged("SheetInfoWPF")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Since the Table Position Combobox is tied in with the image below it
    ''' As soon as the SelectPos variable changes the shown image must also change
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property SelectPosChanged() As Boolean
        Get
            ' The view can use this flag to tell a position change apart from its other refreshes,
            ' and then set it back to False.
            Return _SelectPosChanged
        End Get
        Set(ByVal Value As Boolean)
            _SelectPosChanged = Value
        End Set
    End Property
    <Browsable(False)>
    Public Property SelectPosWPF() As TolTablePreferences.TablePosition
        Get
            Return _TablePreferences.SelectPos
        End Get
        Set(ByVal Value As TolTablePreferences.TablePosition)
            _TablePreferences.SelectPos = Value
            'Triggers the change of the displayed table position image due to the changed click event
            _SelectPosChanged = True
            ' The flag is set before the notification is raised, so a handler for SelectPosWPF
            ' already sees SelectPosChanged as True.
            OnPropertyChanged("SelectPosWPF")
        End Set
    End Property
    ''' <summary>
    ''' Each of the eight offset properties from here to BottomRWPF passes its value straight to the
    ''' matching preferences field without a range check. Each setter raises the change notice only
    ''' for its own name.
    ''' </summary>
    <Browsable(False)>
    Public Property BottomLWPF() As Double
        Get
            Return _TablePreferences.BottomL
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.BottomL = Value
            OnPropertyChanged("BottomLWPF")
        End Set
    End Property
    <Browsable(False)>
    Public Property LeftBWPF() As Double
        Get
            Return _TablePreferences.LeftB
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.LeftB = Value
            OnPropertyChanged("LeftBWPF")
        End Set
    End Property
    <Browsable(False)>
    Public Property LeftTWPF() As Double
        Get
            Return _TablePreferences.LeftT
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.LeftT = Value
            OnPropertyChanged("LeftTWPF")
        End Set
    End Property
    <Browsable(False)>
    Public Property TopLWPF() As Double
        Get
            Return _TablePreferences.TopL
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.TopL = Value
            OnPropertyChanged("TopLWPF")
        End Set
    End Property
    <Browsable(False)>
    Public Property TopRWPF() As Double
        Get
            Return _TablePreferences.TopR
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.TopR = Value
            OnPropertyChanged("TopRWPF")
        End Set
    End Property
    <Browsable(False)>
    Public Property RightTWPF() As Double
        Get
            Return _TablePreferences.RightT
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.RightT = Value
            OnPropertyChanged("RightTWPF")
        End Set
    End Property
    <Browsable(False)>
    Public Property RightBWPF() As Double
        Get
            Return _TablePreferences.RightB
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.RightB = Value
            OnPropertyChanged("RightBWPF")
        End Set
    End Property
    <Browsable(False)>
    Public Property BottomRWPF() As Double
        Get
            Return _TablePreferences.BottomR
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.BottomR = Value
            OnPropertyChanged("BottomRWPF")
        End Set
    End Property

#Region "Table Alignment"

    ''' <summary>
    ''' AutoAlignWPF and NoAutoAlignWPF are two opposite views of the single AutoAlign flag. Each
    ''' setter announces only its own name.
    ''' </summary>
    <Browsable(False)>
    Public Property AutoAlignWPF() As Boolean
        Get
            Return _TablePreferences.AutoAlign
        End Get
        Set(ByVal Value As Boolean)
            _TablePreferences.AutoAlign = Value
            OnPropertyChanged("AutoAlignWPF")
        End Set
    End Property

    ''' <summary>
    ''' Setting False here turns AutoAlign on. For example, assigning False stores AutoAlign = True.
    ''' </summary>
    <Browsable(False)>
    Public Property NoAutoAlignWPF() As Boolean
        Get
            Return Not _TablePreferences.AutoAlign
        End Get
        Set(ByVal Value As Boolean)
            _TablePreferences.AutoAlign = Not Value
            OnPropertyChanged("NoAutoAlignWPF")
        End Set
    End Property

#End Region
#Region "Limits Setting"

    ''' <summary>
    ''' Has no change notice. It controls how many headers UpdateSecondLanguage loads; for example,
    ''' a value of 3 loads Table.Header1 to Table.Header3.
    ''' </summary>
    <Browsable(False)>
    Public Property ColumnCount() As Integer
        Get
            Return _ColumnCount
        End Get
        Set(ByVal Value As Integer)
            _ColumnCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Both names are raised because both properties read the same ColumnHeaderAtTop flag. A view
    ''' bound to either one stays in step.
    ''' </summary>
    <Browsable(False)>
    Public Property ColumnHeaderAtTopWPF() As Boolean
        Get
            Return _TablePreferences.ColumnHeaderAtTop
        End Get
        Set(ByVal Value As Boolean)
            _TablePreferences.ColumnHeaderAtTop = Value
            OnPropertyChanged("ColumnHeaderAtTopWPF")
            OnPropertyChanged("ColumnHeaderAtBottomWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property ColumnHeaderAtBottomWPF() As Boolean
        Get
            Return Not _TablePreferences.ColumnHeaderAtTop
        End Get
        Set(ByVal Value As Boolean)
            ' Setting True here stores ColumnHeaderAtTop = False, and the opposite value for
            ' False.
            _TablePreferences.ColumnHeaderAtTop = Not Value
            OnPropertyChanged("ColumnHeaderAtTopWPF")
            OnPropertyChanged("ColumnHeaderAtBottomWPF")
        End Set
    End Property

    ''' <summary>
    ''' The valid values are the keys that Init places in TableColumnsList.
    ''' </summary>
    <Browsable(False)>
    Public Property TabellenFormWPF() As TolTablePreferences.TableForm
        Get
            Return _TablePreferences.TabellenForm
        End Get
        Set(ByVal Value As TolTablePreferences.TableForm)
            _TablePreferences.TabellenForm = Value
            OnPropertyChanged("TabellenFormWPF")
        End Set
    End Property

    ''' <summary>
    ''' The five width properties from here to BreiteGrenzmassWPF store their values unchanged, with
    ''' no rounding or range check, unlike the rounded line height and line width getters.
    ''' </summary>
    <Browsable(False)>
    Public Property BreiteMassWPF() As Double
        Get
            Return _TablePreferences.BreiteMass
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.BreiteMass = Value
            OnPropertyChanged("BreiteMassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property BreiteAbmassWPF() As Double
        Get
            Return _TablePreferences.BreiteAbmass
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.BreiteAbmass = Value
            OnPropertyChanged("BreiteAbmassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property BreiteHoechstmassWPF() As Double
        Get
            Return _TablePreferences.BreiteHoechstmass
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.BreiteHoechstmass = Value
            OnPropertyChanged("BreiteHoechstmassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property BreiteMindestmassWPF() As Double
        Get
            Return _TablePreferences.BreiteMindestmass
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.BreiteMindestmass = Value
            OnPropertyChanged("BreiteMindestmassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property BreiteGrenzmassWPF() As Double
        Get
            Return _TablePreferences.BreiteGrenzmass
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.BreiteGrenzmass = Value
            OnPropertyChanged("BreiteGrenzmassWPF")
        End Set
    End Property

    ''' <summary>
    ''' The five alignment properties take SETextHzAlignment values, the same values that serve as
    ''' keys in AlignmentList.
    ''' </summary>
    <Browsable(False)>
    Public Property HAlignMassWPF() As TolTablePreferences.SETextHzAlignment
        Get
            Return _TablePreferences.HAlignMass
        End Get
        Set(ByVal Value As TolTablePreferences.SETextHzAlignment)
            _TablePreferences.HAlignMass = Value
            OnPropertyChanged("HAlignMassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property HAlignAbmassWPF() As TolTablePreferences.SETextHzAlignment
        Get
            Return _TablePreferences.HAlignAbmass
        End Get
        Set(ByVal Value As TolTablePreferences.SETextHzAlignment)
            _TablePreferences.HAlignAbmass = Value
            OnPropertyChanged("HAlignAbmassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property HAlignHoechstmassWPF() As TolTablePreferences.SETextHzAlignment
        Get
            Return _TablePreferences.HAlignHoechstmass
        End Get
        Set(ByVal Value As TolTablePreferences.SETextHzAlignment)
            _TablePreferences.HAlignHoechstmass = Value
            OnPropertyChanged("HAlignHoechstmassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property HAlignMindestmassWPF() As TolTablePreferences.SETextHzAlignment
        Get
            Return _TablePreferences.HAlignMindestmass
        End Get
        Set(ByVal Value As TolTablePreferences.SETextHzAlignment)
            _TablePreferences.HAlignMindestmass = Value
            OnPropertyChanged("HAlignMindestmassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property HAlignGrenzmassWPF() As TolTablePreferences.SETextHzAlignment
        Get
            Return _TablePreferences.HAlignGrenzmass
        End Get
        Set(ByVal Value As TolTablePreferences.SETextHzAlignment)
            _TablePreferences.HAlignGrenzmass = Value
            OnPropertyChanged("HAlignGrenzmassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property FilterWPF() As TolTablePreferences.DimFilterConstants
        Get
            Return _TablePreferences.Filter
        End Get
        Set(ByVal Value As TolTablePreferences.DimFilterConstants)
            _TablePreferences.Filter = Value
            OnPropertyChanged("FilterWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property UseSEValueDisplayWPF() As Boolean
        Get
            Return _TablePreferences.UseSEValueDisplay
        End Get
        Set(ByVal Value As Boolean)
            _TablePreferences.UseSEValueDisplay = Value
            OnPropertyChanged("UseSEValueDisplayWPF")
        End Set
    End Property

    ''' <summary>
    ''' The three rounding settings are stored as given integers without validation.
    ''' </summary>
    <Browsable(False)>
    Public Property RundenMassWPF() As Integer
        Get
            Return _TablePreferences.RundenMass
        End Get
        Set(ByVal Value As Integer)
            _TablePreferences.RundenMass = Value
            OnPropertyChanged("RundenMassWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property RundenToleranzWPF() As Integer
        Get
            Return _TablePreferences.RundenToleranz
        End Get
        Set(ByVal Value As Integer)
            _TablePreferences.RundenToleranz = Value
            OnPropertyChanged("RundenToleranzWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property RundenGrenzeWPF() As Integer
        Get
            Return _TablePreferences.RundenGrenze
        End Get
        Set(ByVal Value As Integer)
            _TablePreferences.RundenGrenze = Value
            OnPropertyChanged("RundenGrenzeWPF")
        End Set
    End Property

#End Region
#Region "Table Appearance"

    ''' <summary>
    ''' In multi-language mode the getter returns "" when nothing is stored, or otherwise LangList
    ''' item 1, the translate label. For example, a stored "all" reads back as that label, so the
    ''' combobox finds a matching entry.
    ''' </summary>
    <Browsable(False)>
    Public Property SecondLanguageWPF() As String
        Get
            If _TablePreferences.DoMultiLanguage Then
                If String.IsNullOrWhiteSpace(_TablePreferences.SecondLanguageRow) Then
                    Return ""
                Else
                    Return _LangList.Item(1)
                End If
            Else
                Return _TablePreferences.SecondLanguageRow
            End If
        End Get
        Set(ByVal Value As String)
            ' In multi-language mode any non-blank choice is stored as "all", while a blank choice
            ' is stored unchanged. In single-language mode the chosen file code, such as "fr", is
            ' stored as it is.
            _TablePreferences.SecondLanguageRow = Value
            If _TablePreferences.DoMultiLanguage Then
                If Not String.IsNullOrWhiteSpace(Value) Then
                    _TablePreferences.SecondLanguageRow = "all"
                End If
            End If

            ' Uses the stored value rather than Value, so in multi-language mode
            ' UpdateSecondLanguage receives "all" and takes its early branch.
            UpdateSecondLanguage(_TablePreferences.SecondLanguageRow)
            OnPropertyChanged("SecondLanguageWPF")
        End Set
    End Property

    ''' <summary>
    ''' Returns True after loading the headers, and also when there is nothing to load: an empty
    ''' language or multi-language mode. In both of those cases the header list is left empty. It
    ''' returns False after showing a message box when the language file reports an error.
    ''' </summary>
    Public Function UpdateSecondLanguage(ByVal lang As String) As Boolean
        'Clear List since the language has changed
        TextHeadersSecLang.Clear()
        Dim errorNum As Integer
        ' An empty language or multi-language mode leaves no separate text source.
        ' TextHeadersSecLang stays empty and no change notice is raised for it.
        If String.IsNullOrEmpty(lang) Or _TablePreferences.DoMultiLanguage Then
            _SecondLangNls = Nothing
            UpdateSecondLanguage = True
        Else
            'Language selection in preferences defined. Language file imported over nls-access file to retrieve tool specific translation
            _SecondLangNls = New NLS("ClsTab", lang, ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath))

            ' Any non-empty LastError counts as failure. The header list then stays cleared, and
            ' the caller learns of the failure only through the False result.
            If _SecondLangNls.LastError <> "" Then
                MsgBox("Language file error: " & _SecondLangNls.LastError, MsgBoxStyle.Exclamation, "Tolerance Table")
                _SecondLangNls = Nothing
                UpdateSecondLanguage = False
            Else
                ' Because the list was cleared above, each pass appends, so header i + 1 ends up
                ' at index i. For example, with ColumnCount 5, Table.Header1 to Table.Header5 fill
                ' indexes 0 to 4.
                For i As Integer = 0 To ColumnCount - 1
                    'Change the second lang header name of just the changed column
                    If TextHeadersSecLang.Count > i Then
                        TextHeadersSecLang(i) = _SecondLangNls.GetNLString("Table.Header" & (i + 1).ToString, errorNum)
                    Else
                        TextHeadersSecLang.Add(_SecondLangNls.GetNLString("Table.Header" & (i + 1).ToString, errorNum))
                    End If
                Next
                ' The list object is changed in place, so the notice is raised here explicitly to
                ' make bindings re-read it.
                OnPropertyChanged("TextHeadersSecLang")
                UpdateSecondLanguage = True
            End If
        End If

    End Function

    ''' <summary>
    ''' The tooltip text is rebuilt on every read and has no change notice of its own. A view reads
    ''' it fresh whenever it asks for it.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property LangTipWPF() As String
        Get
            Dim outputString As String
            Dim errorNum As Integer
            Dim textNls As NLS = VALRETIAToolInfo.GetNLS()
            If _TablePreferences.DoMultiLanguage Then
                'Display differently if DoMultiLanguage is active 
                'since in this mode a list of checkboxes is shown and not a combobox for the secondary language
                outputString = textNls.GetNLString("FormMainTab3.SecondLanguageMultiToolTip", errorNum, New String() {_TablePreferences.PrimaryLanguage, _TablePreferences.SecondaryLanguages})
            Else
                Dim allVariants As String = ""
                ' In single-language mode the tooltip lists every LangList entry from index 1 on,
                ' joined by commas, e.g. "en,fr". Index 0 is the blank entry and is skipped; with
                ' no other entry the list stays empty.
                If _LangList.Count > 1 Then allVariants = _LangList.Item(1)
                For i As Integer = 2 To _LangList.Count - 1
                    allVariants = allVariants & "," & _LangList.Item(i)
                Next
                ' The template receives the primary language and the comma-joined list built
                ' above, for example "de" and "en,fr".
                outputString = textNls.GetNLString("FormMainTab3.SecondLanguageToolTip", errorNum, New String() {_TablePreferences.PrimaryLanguage, allVariants})
            End If
            Return outputString
        End Get
    End Property

    ''' <summary>
    ''' The getter rounds to five decimals, so 0.0045000001 reads back as 0.0045. The setter stores
    ''' the value exactly as given.
    ''' </summary>
    <Browsable(False)>
    Public Property LineHeightWPF() As Double
        Get
            Return Math.Round(_TablePreferences.CellHeight, 5)
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.CellHeight = Value
            OnPropertyChanged("LineHeightWPF")
        End Set
    End Property

    <Browsable(False), DisplayName("LineWidthWPF")>
    Public Property LineWidthWPF() As Double
        Get
            ' Rounding to five decimals lets a stored width such as 0.000350000001 read back as
            ' 0.00035, which equals the value paired with "0.35 mm" in LineWidthList.
            Return Math.Round(_TablePreferences.LineWidth, 5)
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.LineWidth = Value
            OnPropertyChanged("LineWidthWPF")
        End Set
    End Property

    <Browsable(False), DisplayName("SortAscendingWPF")>
    Public Property SortAscendingWPF() As Boolean
        Get
            Return _TablePreferences.SortAscending
        End Get
        Set(ByVal Value As Boolean)
            _TablePreferences.SortAscending = Value
            OnPropertyChanged("SortAscendingWPF")
        End Set
    End Property

    ''' <summary>
    ''' Stores any font name, even one that is not listed in FontList.
    ''' </summary>
    <Browsable(False)>
    Public Property SchriftartWPF() As String
        Get
            Return _TablePreferences.Schriftart
        End Get
        Set(ByVal Value As String)
            _TablePreferences.Schriftart = Value
            OnPropertyChanged("SchriftartWPF")
        End Set
    End Property

    <Browsable(False)>
    Public Property SchriftgradWPF() As Double
        Get
            Return _TablePreferences.Schriftgrad
        End Get
        Set(ByVal Value As Double)
            _TablePreferences.Schriftgrad = Value
            OnPropertyChanged("SchriftgradWPF")
        End Set
    End Property

    ''' <summary>
    ''' The colour is stored as the string the view supplies, with no parsing here.
    ''' </summary>
    <Browsable(False)>
    Public Property SchriftfarbeWPF() As String
        Get
            Return _TablePreferences.Schriftfarbe
        End Get
        Set(ByVal Value As String)
            _TablePreferences.Schriftfarbe = Value
            OnPropertyChanged("SchriftfarbeWPF")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The members have explicit values 0 to 2, so reordering them in the source does not change
    ''' the integer each one stands for.
    ''' </summary>
    Friend Enum TablePositionOption As Integer
        CalculatedPosition = 0
        FindExistingTablePosition = 1
        RestorePreviousPosition = 2
    End Enum

End Class
