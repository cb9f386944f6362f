' A WPF view model for a surface symbol dialog that holds two editable string lists (production
' methods and surface roughness values), free text for each, and a selected symbol index, raising
' PropertyChanged so bindings refresh. The constructor loads three bitmaps from the calling
' assembly and then calls Update. Update fills each list with an empty entry followed by the
' global preference entries, recreates the four add and delete commands, and reads the last
' selections from sheet attributes. The add and delete commands check both the local list and the
' global list. SaveDataToSheet writes the values back under the same attribute keys that Update
' reads.
Imports VALRETIA.Framework
Imports System.Windows.Media.Imaging
Imports System.Reflection
Imports System.ComponentModel
Public Class LocalWPFOptions
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Assigned only in Update, and read by every add and delete check to keep entries that come
    ''' from global preferences fixed.
    ''' </summary>
    Private _tempGlobalProp As ToolGlobalPreferences
    Private _NLS As Framework.Text.NLS
    Private _SymbolSelValue As Integer = 0
    Public Property SymbolSelValue As Integer
        Get
            Return _SymbolSelValue
        End Get
        Set(value As Integer)
            _SymbolSelValue = value
            OnPropertyChanged("SymbolSelValue")
        End Set
    End Property
    Public ReadOnly Property NLS As Framework.Text.NLS
        Get
            Return _NLS
        End Get
    End Property
    Private _ProductionMethodSelValue As String = String.Empty
    Public Property ProductionMethodSelValue As String
        Get
            Return _ProductionMethodSelValue
        End Get
        Set(value As String)
            _ProductionMethodSelValue = value
            OnPropertyChanged("ProductionMethodSelValue")
        End Set
    End Property
    Private _ProductionMethodText As String
    Public Property ProductionMethodText As String
        Get
            Return _ProductionMethodText
        End Get
        Set(value As String)
            _ProductionMethodText = value
            OnPropertyChanged("ProductionMethodText")
        End Set
    End Property
    Private _SurfaceRoughnessSelValue As String = String.Empty
    Public Property SurfaceRoughnessSelValue As String
        Get
            Return _SurfaceRoughnessSelValue
        End Get
        Set(value As String)
            _SurfaceRoughnessSelValue = value
            OnPropertyChanged("SurfaceRoughnessSelValue")
        End Set
    End Property
    Private _SurfaceRoughnessText As String
    Public Property SurfaceRoughnessText As String
        Get
            Return _SurfaceRoughnessText
        End Get
        Set(value As String)
            _SurfaceRoughnessText = value
            OnPropertyChanged("SurfaceRoughnessText")
        End Set
    End Property

    ''' <summary>
    ''' The name passed in must match the public property name exactly, or WPF bindings on that
    ''' property will not refresh.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal strPropertyName As String)
        If (Not PropertyChangedEvent Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
        End If
    End Sub
    ''' <summary>
    ''' The setter is private and only Update assigns it, so raising PropertyChanged here lets bound
    ''' buttons pick up the new command created on each Update.
    ''' </summary>
    Public Property AddSurfaceRoughnessCommand As DelegateCommand
        Get
            Return _AddSurfaceRoughnessCommand
        End Get
        Private Set(value As DelegateCommand)
            _AddSurfaceRoughnessCommand = value
            OnPropertyChanged("AddSurfaceRoughnessCommand")
        End Set
    End Property
    Private _AddSurfaceRoughnessCommand As DelegateCommand
    ''' <summary>
    ''' The argument is the text to add. Nothing happens if the text is already in the local list or
    ''' in the global list. Otherwise it is appended and becomes the selection. Example: with global
    ''' ["mirror"], adding "mirror" does nothing and adding "matt" appends and selects "matt".
    ''' Because Update always puts an empty entry first, adding an empty string also does nothing.
    ''' </summary>
    Private Sub AddSurfaceRoughnessCommand_Execute(arg As Object)
        If ListSurfaceRoughness.Contains(CType(arg, String)) Or _tempGlobalProp.ListSurfaceRoughness.Contains(CType(arg, String)) Then
            'DO nothing
        Else
            ListSurfaceRoughness.Add(arg)
            SurfaceRoughnessSelValue = CType(arg, String)
        End If

    End Sub
    ''' <summary>
    ''' Uses the same test as the Execute handler, so it returns True only for text that is in
    ''' neither list.
    ''' </summary>
    Private Function AddSurfaceRoughnessCommand_CanExecute(arg As Object)
        If ListSurfaceRoughness.Contains(CType(arg, String)) Or _tempGlobalProp.ListSurfaceRoughness.Contains(CType(arg, String)) Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Property DeleteSurfaceRoughnessCommand As DelegateCommand
        Get
            Return _DeleteSurfaceRoughnessCommand
        End Get
        Private Set(value As DelegateCommand)
            _DeleteSurfaceRoughnessCommand = value
            OnPropertyChanged("DeleteSurfaceRoughnessCommand")
        End Set
    End Property
    Private _DeleteSurfaceRoughnessCommand As DelegateCommand
    Private Sub DeleteSurfaceRoughnessCommand_Execute(arg As Object)
        ' All three conditions must hold: the value is in the local list, it is not in the global
        ' list, and it is non-empty. Example: with local ["", "mirror", "matt"] and global
        ' ["mirror"], deleting "matt" removes it, while "mirror" and "" stay.
        If ListSurfaceRoughness.Contains(CType(arg, String)) And Not _tempGlobalProp.ListSurfaceRoughness.Contains(CType(arg, String)) And Not String.IsNullOrEmpty(arg) Then
            ListSurfaceRoughness.Remove(CType(arg, String))
        End If
    End Sub
    Public Property AddProductionMethodCommand As DelegateCommand
        Get
            Return _AddProductionMethodCommand
        End Get
        Private Set(value As DelegateCommand)
            _AddProductionMethodCommand = value
            OnPropertyChanged("AddProductionMethodCommand")
        End Set
    End Property
    Private _AddProductionMethodCommand As DelegateCommand
    ''' <summary>
    ''' Applies the same duplicate rule as the surface roughness add handler, but to the production
    ''' method lists.
    ''' </summary>
    Private Sub AddProductionMethodCommand_Execute(arg As Object)
        If ListProductionMethod.Contains(CType(arg, String)) Or _tempGlobalProp.ListProductionMethod.Contains(CType(arg, String)) Then
            'DO nothing
        Else
            ListProductionMethod.Add(arg)
            ProductionMethodSelValue = CType(arg, String)
        End If

    End Sub
    Public Property DeleteProductionMethodCommand As DelegateCommand
        Get
            Return _DeleteProductionMethodCommand
        End Get
        Private Set(value As DelegateCommand)
            _DeleteProductionMethodCommand = value
            OnPropertyChanged("DeleteProductionMethodCommand")
        End Set
    End Property
    Private _DeleteProductionMethodCommand As DelegateCommand
    ''' <summary>
    ''' Removes only locally added, non-empty values. The leading empty entry and the global
    ''' preference entries stay.
    ''' </summary>
    Private Sub DeleteProductionMethodCommand_Execute(arg As Object)
        If ListProductionMethod.Contains(CType(arg, String)) And Not _tempGlobalProp.ListProductionMethod.Contains(CType(arg, String)) And Not String.IsNullOrEmpty(arg) Then
            ListProductionMethod.Remove(CType(arg, String))
        End If
    End Sub

    ''' <summary>
    ''' Filled in the constructor with SurfaceType0.bmp through SurfaceType2.bmp, in that order.
    ''' </summary>
    Public Property SymbolList As New List(Of BitmapImage)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Sub New(globalProperties As ToolGlobalPreferences, ToolNLS As Framework.Text.NLS, sheet As SolidEdgeDraft_VALRETIA.Sheet)
        MyBase.New()
        _NLS = ToolNLS
        ' The pack URIs resolve against whichever assembly calls this constructor, so that
        ' assembly must contain the Images/SurfaceType*.bmp resources.
        Dim assemblyname As String = Assembly.GetCallingAssembly.GetName.Name
        For i As Integer = 0 To 2
            Dim imageUri As System.Uri = New System.Uri("pack://application:,,,/" & assemblyname & ";component/Images/SurfaceType" & i.ToString & ".bmp", UriKind.RelativeOrAbsolute)
            Dim bitImage As BitmapImage = New BitmapImage(imageUri)
            SymbolList.Add(bitImage)
        Next
        ' Remaining initialization goes through Update, so construction and later refreshes share
        ' one path.
        Update(globalProperties, sheet)
    End Sub
    Public Sub Update(globalProperties As ToolGlobalPreferences, sheet As SolidEdgeDraft_VALRETIA.Sheet)
        'We need to keep the a link to global preferences in order to avoid adding e.g. "mirror" to the list. 
        'Otherwise the first remove click on the already added "mirror" would remove it from the global
        'preferences since they are this way linked.
        _tempGlobalProp = globalProperties
        ' The lists are cleared and refilled in place rather than replaced, so controls already
        ' bound to these collections keep receiving change notifications.
        ListProductionMethod.Clear()
        ListSurfaceRoughness.Clear()
        ' The resulting order is the empty entry, then the global entries in their own order, then
        ' any entries added through the add commands.
        ListProductionMethod.Add(String.Empty)
        ListSurfaceRoughness.Add(String.Empty)
        DeleteProductionMethodCommand = New DelegateCommand(AddressOf DeleteProductionMethodCommand_Execute)
        AddProductionMethodCommand = New DelegateCommand(AddressOf AddProductionMethodCommand_Execute)
        DeleteSurfaceRoughnessCommand = New DelegateCommand(AddressOf DeleteSurfaceRoughnessCommand_Execute)
        AddSurfaceRoughnessCommand = New DelegateCommand(AddressOf AddSurfaceRoughnessCommand_Execute)
        ' The global entries are copied into the local list one by one, so adds and removes on the
        ' local list do not alter the global collection.
        For Each surftype As String In _tempGlobalProp.ListProductionMethod
            ListProductionMethod.Add(surftype)
        Next
        For Each surftype As String In _tempGlobalProp.ListSurfaceRoughness
            ListSurfaceRoughness.Add(surftype)
        Next
        '<Begin> Get the ST from the sheet.
        ProductionMethodText = VALRETIATool.ToolOptions.ReadAttributesFromSheet(Of String)(sheet, "UISurfaceDlg", "ProductionMethodLastSel")
        SurfaceRoughnessText = VALRETIATool.ToolOptions.ReadAttributesFromSheet(Of String)(sheet, "UISurfaceDlg", "SurfaceRoughnessLastSel")
        SymbolSelValue = VALRETIATool.ToolOptions.ReadAttributesFromSheet(Of Integer)(sheet, "UISurfaceDlg", "SymbolLastSel")

    End Sub
    ''' <summary>
    ''' Only the two text fields and the symbol index are persisted. The SelValue string properties
    ''' are not written to the sheet.
    ''' </summary>
    Public Sub SaveDataToSheet(sheet As SolidEdgeDraft_VALRETIA.Sheet)
        'Saves the Lastly Selected ST to the Sheet.
        VALRETIATool.ToolOptions.SaveAttributesToSheet(Of String)(sheet, "UISurfaceDlg", "ProductionMethodLastSel", ProductionMethodText)
        VALRETIATool.ToolOptions.SaveAttributesToSheet(Of String)(sheet, "UISurfaceDlg", "SurfaceRoughnessLastSel", SurfaceRoughnessText)
        VALRETIATool.ToolOptions.SaveAttributesToSheet(Of Integer)(sheet, "UISurfaceDlg", "SymbolLastSel", SymbolSelValue)

    End Sub

    ''' <summary>
    ''' Exposed through the ListProductionMethod property, which Update clears and refills rather
    ''' than replacing, keeping the same instance for bindings.
    ''' </summary>
    Private _ListProductionMethod = New Collections.ObjectModel.ObservableCollection(Of String)
    Public Property ListProductionMethod As Collections.ObjectModel.ObservableCollection(Of String)
        Get
            Return _ListProductionMethod
        End Get
        Set(value As Collections.ObjectModel.ObservableCollection(Of String))
            _ListProductionMethod = value
        End Set
    End Property
    ''' <summary>
    ''' Handled the same way as the production method list: Update clears and refills it in place.
    ''' </summary>
    Private _listSurfaceRoughness = New Collections.ObjectModel.ObservableCollection(Of String)
    Public Property ListSurfaceRoughness As Collections.ObjectModel.ObservableCollection(Of String)
        Get
            Return _listSurfaceRoughness
        End Get
        Set(value As Collections.ObjectModel.ObservableCollection(Of String))
            _listSurfaceRoughness = value
        End Set
    End Property

End Class
