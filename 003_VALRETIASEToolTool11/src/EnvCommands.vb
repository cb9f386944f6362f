''' <summary>
''' Pairs a category ID string with the list of command IDs under it. Both are plain properties that
''' start as Nothing, so a caller must assign a collection before adding IDs.
''' </summary>
Class EnvCommands

    Private _Catid As String
    Public Property Catid As String
        Get
            Return _Catid
        End Get
        Set(ByVal value As String)
            _Catid = value
        End Set
    End Property

    Private _CommandIDs As System.Collections.ObjectModel.Collection(Of Integer)
    Public Property CommandIDs As System.Collections.ObjectModel.Collection(Of Integer)
        Get
            Return _CommandIDs
        End Get
        Set(ByVal value As System.Collections.ObjectModel.Collection(Of Integer))
            _CommandIDs = value
        End Set
    End Property

End Class
