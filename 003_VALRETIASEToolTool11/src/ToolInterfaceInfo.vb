''' <summary>
''' Display data for a command: its text, tooltip, status-bar text, group, icon and style number.
''' Each is a plain get/set property with no checks and no defaults beyond Nothing or zero.
''' CommandDefinition inherits it to add behavior settings.
''' </summary>
Class ToolInterfaceInfo

    Private _CommandText As String
    Public Property CommandText() As String
        Get
            Return _CommandText
        End Get
        Set(ByVal value As String)
            _CommandText = value
        End Set
    End Property

    Private _CommandToolTip As String
    Public Property CommandToolTip() As String
        Get
            Return _CommandToolTip
        End Get
        Set(ByVal value As String)
            _CommandToolTip = value
        End Set
    End Property

    Private _CommandStatusText As String
    Public Property CommandStatusText() As String
        Get
            Return _CommandStatusText
        End Get
        Set(ByVal value As String)
            _CommandStatusText = value
        End Set
    End Property

    Private _CommandGroup As String
    Public Property CommandGroup() As String
        Get
            Return _CommandGroup
        End Get
        Set(ByVal value As String)
            _CommandGroup = value
        End Set
    End Property

    ''' <summary>
    ''' The icon is held as a string; nothing here loads it.
    ''' </summary>
    Private _CommandIcon As String
    Public Property CommandIcon() As String
        Get
            Return _CommandIcon
        End Get
        Set(ByVal value As String)
            _CommandIcon = value
        End Set
    End Property

    Private _CommandStyle As Integer
    Public Property CommandStyle() As Integer
        Get
            Return _CommandStyle
        End Get
        Set(ByVal value As Integer)
            _CommandStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Returns CommandText, so a list control or string conversion shows the command's text instead
    ''' of the type name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return CommandText
    End Function

End Class
