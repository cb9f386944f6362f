''' <summary>
''' Finds, deletes and creates a named group on a drawing sheet, using the name given to the
''' constructor or the default when that name is empty. All three methods get the sheet's Groups
''' collection and release it before returning. The lookup and delete methods scan from the highest
''' index down and act only on the first match, so with several same-named groups only the
''' highest-indexed one is used or removed. Errors on single items are ignored and the scan
''' continues.
''' </summary>
Friend Class SEGroup

    Private _GroupName As String = "Oberflaechensymbole"

    Public Sub New(ByVal GroupName As String)
        If GroupName <> "" Then _GroupName = GroupName
    End Sub

    ''' <summary>
    ''' Returns Nothing when no group matches. The first two coordinates of the group's range go
    ''' into the returned point; the other two are read but not used.
    ''' </summary>
    Public Function GetSymbolGroupPosition(ByVal thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As VALRETIA.Framework.Geometry.Point2D
        Dim foundPosition As VALRETIA.Framework.Geometry.Point2D = Nothing
        Dim sheetGroups As SolidEdgeFrameworkSupport_VALRETIA.Groups = Nothing
        Dim topLeftX As Double
        Dim topLeftY As Double

        sheetGroups = DirectCast(thisSheet.Groups, SolidEdgeFrameworkSupport_VALRETIA.Groups)

        ' Last created group should be in front of all others
        For i As Integer = sheetGroups.Count To 1 Step -1
            Try
                If sheetGroups.Item(i).UserDefinedName = _GroupName Then
                    foundPosition = New VALRETIA.Framework.Geometry.Point2D
                    sheetGroups.Item(i).Range(foundPosition.x, foundPosition.y, topLeftX, topLeftY)
                    Exit For
                End If

            Catch ex As Exception

            End Try
        Next
        ReleaseCOM(sheetGroups)
        Return foundPosition
    End Function

    ''' <summary>
    ''' Removes one group per call; clearing several groups with the same name takes repeated calls.
    ''' </summary>
    Public Sub DeleteGroup(ByVal thisSheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim sheetGroups As SolidEdgeFrameworkSupport_VALRETIA.Groups = Nothing
        sheetGroups = DirectCast(thisSheet.Groups, SolidEdgeFrameworkSupport_VALRETIA.Groups)

        For i As Integer = sheetGroups.Count To 1 Step -1
            Try
                If sheetGroups.Item(i).UserDefinedName = _GroupName Then
                    sheetGroups.Item(i).Delete()
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next
        ReleaseCOM(sheetGroups)
    End Sub

    ''' <summary>
    ''' Returns Nothing if getting the collection or adding fails, so callers must check before
    ''' using the group.
    ''' </summary>
    Public Function AddGroup(ByVal thisSheet As SolidEdgeDraft_VALRETIA.Sheet) As SolidEdgeFrameworkSupport_VALRETIA.Group
        Dim newGroup As SolidEdgeFrameworkSupport_VALRETIA.Group
        Dim sheetGroups As SolidEdgeFrameworkSupport_VALRETIA.Groups = Nothing
        Try
            sheetGroups = DirectCast(thisSheet.Groups, SolidEdgeFrameworkSupport_VALRETIA.Groups)
            newGroup = sheetGroups.Add(_GroupName)
        Catch ex As Exception
            newGroup = Nothing
        Finally
            ReleaseCOM(sheetGroups)
        End Try
        Return newGroup
    End Function

End Class
