''' <summary>
''' The global preferences of version 0, read only to upgrade them (ToolGlobalPreferences.
''' UpgradeFromPreviousVersion). They had one start position per paper size in fields of their own:
''' _L (wide) and _P (tall) for A4, wide only for A3 to A0 (metres).
''' </summary>
<XmlRootAttribute("SymbColectionProperties1")>
Public Class ToolGlobalPreferences0
    Public Property DataSourceForGeneralData As ToolGlobalPreferences.GeneralDataSource = ToolGlobalPreferences.GeneralDataSource.Interactive
    Public Property DataSourceStopAtModelError As Boolean = True
    Public Property AllowAssemblyDrawings As Boolean = True
    Public Property PropertyNameForDefaultSymbol As String = "Surfaces"
    Public Property PropertyNameForPlaceholders As String = "GeneralSymbol"
    Public Property ListProductionMethod As New List(Of String) From {"geschliffen/ground", "hohnen", "poliert"}
    Public Property ListSurfaceRoughness As New List(Of String) From {"Ra 0,8", "Ra 1,6", "Ra 3,2", "Ra 6,3", "Ra 12,5"}
    Public Property ListPlaceholderDefinitions As New List(Of String) From {"Rz10", "(x)Ra6.3"}
    Public Property ListSurfaceRoughnessExcludes As New List(Of String) From {"Bearbeitungszugabe", "WN238", "^manufact[uo]ring\s+allowance$"}
    Public Property ListProductionMethodExcludes As New List(Of String) From {"Lackiert"}
    Public Property GroupName As String = "Oberflaechensymbole"
    Public Property DoCommas As Boolean = False
    Public Property Gap1 As Double = 0.001
    Public Property Gap2 As Double = 0.0005
    Public Property Font As String = "Arial"
    Public Property TextSize As Double = 0.0025
    Public Property PosX_A4_L As Double = 0.087
    Public Property PosY_A4_L As Double = 0.1
    Public Property PosX_A4_P As Double = 0.0
    Public Property PosY_A4_P As Double = 0.1
    Public Property PosX_A3 As Double = 0.21
    Public Property PosY_A3 As Double = 0.1
    Public Property PosX_A2 As Double = 0.384
    Public Property PosY_A2 As Double = 0.1
    Public Property PosX_A1 As Double = 0.631
    Public Property PosY_A1 As Double = 0.1
    Public Property PosX_A0 As Double = 0.979
    Public Property PosY_A0 As Double = 0.1
End Class

Friend Module PreferencesExtensions

    ''' <summary>The start position kept for a paper size, or Nothing when the list has none.</summary>
    <Extension()>
    Friend Function LookupByPaperSize(ByVal StartPos As List(Of ToolGlobalPreferences.PaperSizeStartPoint), ByVal Size As ToolGlobalPreferences.PaperSize) As ToolGlobalPreferences.PaperSizeStartPoint
        Return StartPos.Find(Function(sp) sp.SizeName = Size)
    End Function

End Module
