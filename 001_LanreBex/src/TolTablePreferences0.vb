''' <summary>
''' Preferences of version 0, read only to upgrade them (TolTablePreferences.UpgradeFromPreviousVersion).
''' Version 0 kept one offset from the sheet edges for every corner and a single second language.
''' </summary>
<CategoryAttribute("VALRETIAToolGlobalPreferences"), XmlRootAttribute("TolTableProperties"),
DisplayName("Preferences")>
Public Class TolTablePreferences0
    Public Property TabellenForm As TolTablePreferences.TableForm = TolTablePreferences.TableForm.TolerancesLimits
    Public Property Filter As TolTablePreferences.DimFilterConstants = TolTablePreferences.DimFilterConstants.TolerancesAndClasses
    Public Property SortAscending As Boolean = True
    Public Property SelectPos As TolTablePreferences.TablePosition = TolTablePreferences.TablePosition.TopRight
    Public Property OffsetX As Double = 0.01
    Public Property OffsetY As Double = 0.01
    Public Property TableLayerNames As String = "TolTable"
    Public Property TableGroupNames As String = "TolTable"
    Public Property RundenMass As Integer = 2
    Public Property RundenToleranz As Integer = 3
    Public Property RundenGrenze As Integer = 3
    Public Property CellHeight As Double = 0.006
    Public Property Schriftart As String = "Arial"
    Public Property Schriftgrad As Double = 0.0035
    Public Property SecondLanguage As String = ""
End Class
