''' <summary>
''' Settings for one command, keyed by the ID fixed at construction and added to the display data
''' inherited from ToolInterfaceInfo. They hold the CommandBehavior that runs the command, whether
''' it runs and terminates, whether it wants mouse, keyboard and dialog events, and which form types
''' serve as its dialogs. The properties store values without checks;
''' ToolBehavior_GenSymbList.InitStep reads DoDialog and creates an instance of DialogTypes(0).
''' </summary>
Friend Class CommandDefinition
    Inherits ToolInterfaceInfo

    Private _CommandID As Integer = 0
    Private _Behavior As Tool11.CommandBehavior
    ''' <summary>
    ''' This flag alone defaults to True; the event and dialog flags start False.
    ''' </summary>
    Private _RunAndTerminate As Boolean = True
    Private _DoMouseEvents As Boolean = False
    Private _DoKeyboardEvents As Boolean = False
    Private _DoDialog As Boolean = False
    ''' <summary>
    ''' Starts empty, so a command with DoDialog set needs a type added here before InitStep reads
    ''' entry 0, which would otherwise throw.
    ''' </summary>
    Private _DialogTypes As New System.Collections.Generic.List(Of System.Type)
    Private _DialogFloating As Boolean = False

    Friend Sub New(id As Integer)
        _CommandID = id
    End Sub

    Friend ReadOnly Property CommandID() As Integer
        Get
            Return _CommandID
        End Get
    End Property

    Friend Property Behavior() As Tool11.CommandBehavior
        Get
            Return _Behavior
        End Get
        Set(ByVal value As Tool11.CommandBehavior)
            _Behavior = value
        End Set
    End Property

    Friend Property RunAndTerminate() As Boolean
        Get
            Return _RunAndTerminate
        End Get
        Set(ByVal value As Boolean)
            _RunAndTerminate = value
        End Set
    End Property

    Friend Property DoMouseEvents() As Boolean
        Get
            Return _DoMouseEvents
        End Get
        Set(ByVal value As Boolean)
            _DoMouseEvents = value
        End Set
    End Property

    Friend Property DoKeyboardEvents() As Boolean
        Get
            Return _DoKeyboardEvents
        End Get
        Set(ByVal value As Boolean)
            _DoKeyboardEvents = value
        End Set
    End Property

    Friend Property DoDialog() As Boolean
        Get
            Return _DoDialog
        End Get
        Set(ByVal value As Boolean)
            _DoDialog = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the live list, so callers may add to it in place; the setter swaps in
    ''' another list.
    ''' </summary>
    Friend Property DialogTypes() As System.Collections.Generic.List(Of System.Type)
        Get
            Return _DialogTypes
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of System.Type))
            _DialogTypes = value
        End Set
    End Property

    Friend Property DialogFloating() As Boolean
        Get
            Return _DialogFloating
        End Get
        Set(ByVal value As Boolean)
            _DialogFloating = value
        End Set
    End Property
End Class
