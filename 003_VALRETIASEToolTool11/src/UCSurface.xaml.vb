' Code-behind for a WPF user control whose constructor only loads its XAML layout.
Partial Public Class UCSurface
    Inherits System.Windows.Controls.UserControl

    Public Sub New()
        InitializeComponent()
    End Sub


End Class
