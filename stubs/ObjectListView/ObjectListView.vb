' Stand-in for ObjectListView (namespace BrightIdeasSoftware), which NuGet does not serve.
' A WinForms ListView that shows a list of objects: one row per object, one column per OLVColumn
' showing the property named by its AspectName. Cells of editable columns are edited in place with
' a text box; the new value is written to the object and CellEditFinished is raised.
' Only the members that the translation editor uses.

Namespace BrightIdeasSoftware

    Public Class OLVColumn
        Inherits ColumnHeader

        Private _MinimumWidth As Integer

        Public Property AspectName As String
        Public Property IsEditable As Boolean = True
        Public Property ToolTipText As String

        Public Sub New()
        End Sub

        Public Sub New(title As String, aspect As String)
            Text = title
            AspectName = aspect
        End Sub

        Public Property HeaderImageKey As String
            Get
                Return ImageKey
            End Get
            Set(value As String)
                ImageKey = value
            End Set
        End Property

        ''' <summary>The column is never narrower than this.</summary>
        Public Property MinimumWidth As Integer
            Get
                Return _MinimumWidth
            End Get
            Set(value As Integer)
                ' The minimum is enforced only at the moment it is set. ObjectListView also keeps
                ' the user from dragging the column narrower later.
                _MinimumWidth = value
                If Width < value Then Width = value
            End Set
        End Property

        ''' <summary>
        ''' Only a single property name is looked up here. ObjectListView's aspect names can also
        ''' reach fields and methods, and can follow dotted paths such as "Owner.Name".
        ''' </summary>
        Private Function Aspect(rowObject As Object) As PropertyInfo
            If rowObject Is Nothing OrElse String.IsNullOrEmpty(AspectName) Then Return Nothing
            Return rowObject.GetType().GetProperty(AspectName)
        End Function

        Public Function GetValue(rowObject As Object) As Object
            Dim p As PropertyInfo = Aspect(rowObject)
            If p Is Nothing Then Return Nothing
            Return p.GetValue(rowObject, Nothing)
        End Function

        Public Sub PutValue(rowObject As Object, value As Object)
            Dim p As PropertyInfo = Aspect(rowObject)
            If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(rowObject, Convert.ChangeType(value, p.PropertyType), Nothing)
        End Sub

    End Class

    ''' <summary>A row: the ListViewItem of one object.</summary>
    Public Class OLVListItem
        Inherits ListViewItem

        Public Sub New(rowObject As Object)
            Me.RowObject = rowObject
        End Sub

        Public Property RowObject As Object
    End Class

    Public Class CellEditEventArgs
        Inherits EventArgs

        Public Sub New(item As OLVListItem, value As Object, newValue As Object)
            ListViewItem = item
            Me.Value = value
            Me.NewValue = newValue
        End Sub

        Public ReadOnly Property ListViewItem As OLVListItem
        ''' <summary>The value before the edit.</summary>
        Public ReadOnly Property Value As Object
        Public ReadOnly Property NewValue As Object
    End Class

    Public Class CellRightClickEventArgs
        Inherits EventArgs

        Public Sub New(model As Object, column As OLVColumn)
            Me.Model = model
            Me.Column = column
        End Sub

        ''' <summary>The object of the row under the mouse, Nothing below the last row.</summary>
        Public ReadOnly Property Model As Object
        Public ReadOnly Property Column As OLVColumn
        ''' <summary>The handler sets the menu to show; Nothing shows none.</summary>
        Public Property MenuStrip As ContextMenuStrip
    End Class

    Public Class ObjectListView
        Inherits ListView
        Implements ISupportInitialize

        Public Enum CellEditActivateMode
            None = 0
            SingleClick = 1
            ''' <summary>
            ''' Any mode other than None starts an edit on a left click on any row here. In
            ''' ObjectListView, SingleClick edits only a row that is already selected, and
            ''' SingleClickAlways edits any row.
            ''' </summary>
            SingleClickAlways = 4
        End Enum

        Private _Objects As IEnumerable = New ArrayList()
        Private Editor As TextBox
        Private EditItem As OLVListItem
        Private EditColumn As OLVColumn

        Public Event CellEditFinished As EventHandler(Of CellEditEventArgs)
        Public Event CellRightClick As EventHandler(Of CellRightClickEventArgs)

        ''' <summary>Every column, shown or not; RebuildColumns shows them.</summary>
        Public ReadOnly Property AllColumns As New List(Of OLVColumn)
        Public Property CellEditActivation As CellEditActivateMode = CellEditActivateMode.None
        ''' <summary>
        ''' Only stored in this stub and never used in drawing, unlike ObjectListView, which paints
        ''' alternate rows, groups, highlight and selection with these settings.
        ''' </summary>
        Public Property CellEditUseWholeCell As Boolean
        Public Property AlternateRowBackColor As Color
        Public Property HasCollapsibleGroups As Boolean
        Public Property HighlightBackgroundColor As Color
        Public Property HighlightForegroundColor As Color
        Public Property UseTranslucentSelection As Boolean
        Public Property UseExplorerTheme As Boolean

        ''' <summary>
        ''' This is read-only here, unlike ObjectListView, whose Objects setter loads the list. Here
        ''' a list can only be loaded through SetObjects.
        ''' </summary>
        Public ReadOnly Property Objects As IEnumerable
            Get
                Return _Objects
            End Get
        End Property

        Public ReadOnly Property SelectedItem As OLVListItem
            Get
                If SelectedItems.Count = 0 Then Return Nothing
                Return DirectCast(SelectedItems(0), OLVListItem)
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub RebuildColumns()
            Columns.Clear()
            Columns.AddRange(AllColumns.ToArray())
            BuildList()
        End Sub

        ''' <summary>
        ''' This is Protected in this stub, whereas ObjectListView's SetObjects is public.
        ''' </summary>
        Protected Sub SetObjects(list As IEnumerable)
            _Objects = If(list, New ArrayList())
            BuildList()
        End Sub

        Private Sub BuildList()
            BeginUpdate()
            Items.Clear()
            For Each rowObject As Object In _Objects
                Dim item As New OLVListItem(rowObject)
                For Cnt As Integer = 0 To Columns.Count - 1
                    Dim text As String = If(DirectCast(Columns(Cnt), OLVColumn).GetValue(rowObject), "").ToString()
                    If Cnt = 0 Then item.Text = text Else item.SubItems.Add(text)
                Next
                Items.Add(item)
            Next
            EndUpdate()
        End Sub

        ''' <summary>The row and column under a point of the client area.</summary>
        Private Sub HitCell(p As Point, ByRef item As OLVListItem, ByRef column As OLVColumn, ByRef left As Integer)
            item = DirectCast(GetItemAt(1, p.Y), OLVListItem)
            column = Nothing
            left = 0
            For Each col As OLVColumn In Columns
                If p.X < left + col.Width Then
                    column = col
                    Exit For
                End If
                left += col.Width
            Next
        End Sub

        ''' <summary>A right click (WM_CONTEXTMENU) selects the row under the mouse and raises CellRightClick; the menu its handler picks is shown.</summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg <> &H7B Then
                MyBase.WndProc(m)
                Return
            End If
            Dim p As Point = PointToClient(Cursor.Position)
            Dim item As OLVListItem = Nothing, column As OLVColumn = Nothing, left As Integer
            HitCell(p, item, column, left)
            If item IsNot Nothing Then
                SelectedItems.Clear()
                item.Selected = True
            End If
            Dim args As New CellRightClickEventArgs(If(item Is Nothing, Nothing, item.RowObject), column)
            RaiseEvent CellRightClick(Me, args)
            If args.MenuStrip IsNot Nothing Then args.MenuStrip.Show(Me, p) Else MyBase.WndProc(m)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim item As OLVListItem = Nothing, column As OLVColumn = Nothing, left As Integer
            HitCell(e.Location, item, column, left)
            If e.Button = MouseButtons.Left AndAlso CellEditActivation <> CellEditActivateMode.None AndAlso
                    item IsNot Nothing AndAlso column IsNot Nothing AndAlso column.IsEditable Then
                StartCellEdit(item, column, New Rectangle(left, item.Bounds.Top, column.Width, item.Bounds.Height))
            End If
        End Sub

        Private Sub StartCellEdit(item As OLVListItem, column As OLVColumn, bounds As Rectangle)
            FinishCellEdit(False)
            EditItem = item
            EditColumn = column
            ' Every type of value is edited with a plain text box. The text is converted with
            ' Convert.ChangeType only when the edit is kept. ObjectListView picks an editor to
            ' suit the value's type.
            Editor = New TextBox With {.Bounds = bounds, .Text = item.SubItems(column.Index).Text}
            AddHandler Editor.KeyDown, AddressOf Editor_KeyDown
            AddHandler Editor.LostFocus, Sub() FinishCellEdit(True)
            Controls.Add(Editor)
            Editor.BringToFront()
            Editor.Focus()
            Editor.SelectAll()
        End Sub

        Private Sub Editor_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then FinishCellEdit(True)
            If e.KeyCode = Keys.Escape Then FinishCellEdit(False)
        End Sub

        ''' <summary>Ends an edit; when kept, the object gets the new value and CellEditFinished is raised.</summary>
        Private Sub FinishCellEdit(keep As Boolean)
            If Editor Is Nothing Then Return
            Dim box As TextBox = Editor
            Editor = Nothing
            Controls.Remove(box)
            If Not keep Then Return
            Dim oldValue As Object = EditColumn.GetValue(EditItem.RowObject)
            EditColumn.PutValue(EditItem.RowObject, box.Text)
            EditItem.SubItems(EditColumn.Index).Text = box.Text
            RaiseEvent CellEditFinished(Me, New CellEditEventArgs(EditItem, oldValue, box.Text))
        End Sub

    End Class

    ''' <summary>An ObjectListView bound to a list; it adds a column for each property no column shows yet.</summary>
    Public Class DataListView
        Inherits ObjectListView

        Private _DataSource As Object

        Public Property DataSource As Object
            Get
                Return _DataSource
            End Get
            Set(value As Object)
                _DataSource = value
                Dim rowType As Type = Nothing
                If value IsNot Nothing Then
                    ' Row columns come only from an IEnumerable(Of T) source. A DataTable or
                    ' DataSet therefore adds no columns here, though DataListView binds to those
                    ' as well.
                    For Each i As Type In value.GetType().GetInterfaces()
                        If i.IsGenericType AndAlso i.GetGenericTypeDefinition() Is GetType(IEnumerable(Of )) Then rowType = i.GetGenericArguments()(0)
                    Next
                End If
                If rowType IsNot Nothing Then
                    For Each p As PropertyInfo In rowType.GetProperties()
                        If Not AllColumns.Exists(Function(c) c.AspectName = p.Name) Then AllColumns.Add(New OLVColumn(p.Name, p.Name))
                    Next
                End If
                RebuildColumns()
                SetObjects(TryCast(value, IEnumerable))
            End Set
        End Property

    End Class

End Namespace
