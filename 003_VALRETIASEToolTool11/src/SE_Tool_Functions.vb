' Shared helpers for the host CAD session: two highlight sets in the active document that show
' elements the caller picked, and tests that sort a picked graphic object into part, reference
' occurrence or circular edge. InitSEEnvironment reads the application's highlight color into
' HighlightColor1, which InitHighlight then applies, so it should run first. The sets live in
' private module fields; AddHighlight, the UpdateHighlight routines and HideHighlight act only
' after InitHighlight has created them, and DeleteHighlight ends their life. Most COM calls sit in
' a Try with an empty Catch, so a failure leaves the highlight as it was and the selection tests
' return False.
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeConstants_VALRETIA
Imports SolidEdgeGeometry_VALRETIA
Imports VALRETIA_SolidEdge


Module SE_Tool_Functions

    ''' <summary>
    ''' Set by callers; UpdateHighlight1 highlights both, UpdateHighlight2 only the first.
    ''' </summary>
    Friend oFirstElement As Object
    Friend oSecondElement As Object

    ''' <summary>
    ''' InitSEEnvironment reads HighlightColor1 from the application and fixes HighlightColor2 at
    ''' 255.
    ''' </summary>
    Friend HighlightColor1 As Integer
    Friend HighlightColor2 As Integer

    ''' <summary>
    ''' Created or reused by InitHighlight, and given up by its second branch or by DeleteHighlight.
    ''' </summary>
    Private oHighlight1 As HighlightSet
    Private oHighlight2 As HighlightSet

    Friend Sub InitSEEnvironment(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)

        ReleaseObjects(False)

        oAppl.GetGlobalParameter(Global.SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants.seApplicationGlobalHighlightColor, HighlightColor1)
        HighlightColor2 = 255

    End Sub

    Friend Sub RestoreSEEnvironment(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)

    End Sub

    Friend Sub ReleaseObjects(ByVal KeepFirst As Boolean)

    End Sub

    ''' <summary>
    ''' Two branches. With no set held yet, it fetches two sets from the active document and colors
    ''' them. With sets already held, it deletes both from the document and lets them go, so the
    ''' next call fetches new ones.
    ''' </summary>
    Public Sub InitHighlight(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application)
        ' Kept in locals so the Finally releases the document and collection wrappers even after a
        ' failure; the sets themselves stay referenced by the module fields.
        Dim oDraftDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = Nothing
        Dim oHighlights As SolidEdgeFramework_VALRETIA.HighlightSets = Nothing

        If oHighlight1 Is Nothing Then
            Try
                oDraftDoc = oAppl.ActiveDocument
                oHighlights = oDraftDoc.HighlightSets
                ' With fewer than two sets, two new ones are added, so a document holding one ends
                ' up with three. Otherwise items 1 and 2 (1-based) are reused and emptied, so a
                ' document holding three keeps three.
                If (oHighlights.Count < 2) Then
                    oHighlight1 = oHighlights.Add
                    oHighlight2 = oHighlights.Add
                Else
                    oHighlight1 = oHighlights.Item(1)
                    oHighlight2 = oHighlights.Item(2)
                    oHighlight1.RemoveAll()
                    oHighlight2.RemoveAll()
                End If

                oHighlight1.Color = HighlightColor1
                oHighlight2.Color = HighlightColor2
            Catch ex As System.Exception
            Finally
                ReleaseCOM(oHighlights)
                ReleaseCOM(oDraftDoc)
            End Try
        Else
            Try
                ' Delete failures are ignored and both fields are cleared anyway, so the following
                ' call creates or reuses sets again.
                oHighlight1.Delete()
                oHighlight2.Delete()
            Catch ex As System.Exception
            End Try
            oHighlight1 = Nothing
            oHighlight2 = Nothing
        End If
    End Sub

    Public Sub AddHighlight(ByRef oAppl As SolidEdgeFramework_VALRETIA.Application, ByRef oObject As Object)

        ' Only the first set is touched: an object is added and redrawn, while Nothing empties the
        ' set without a Draw call. Before InitHighlight, oHighlight1 is Nothing and the Catch
        ' swallows the resulting failure.
        If Not oObject Is Nothing Then
            Try
                oHighlight1.AddItem(oObject)
                oHighlight1.Draw()
            Catch ex As System.Exception
            End Try
        Else
            Try
                If (oHighlight1.Count > 0) Then
                    oHighlight1.RemoveAll()
                End If
            Catch ex As System.Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds both sets from oFirstElement and oSecondElement; clearing first drops earlier
    ''' picks, and both are redrawn so an emptied set also updates on screen.
    ''' </summary>
    Public Sub UpdateHighlight1()

        Try
            oHighlight1.RemoveAll()
            oHighlight2.RemoveAll()
            If Not oFirstElement Is Nothing Then
                oHighlight1.AddItem(oFirstElement)
            End If
            If Not oSecondElement Is Nothing Then
                oHighlight2.AddItem(oSecondElement)
            End If
            oHighlight1.Draw()
            oHighlight2.Draw()
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same as UpdateHighlight1, except that the second set stays empty even when oSecondElement is
    ''' set.
    ''' </summary>
    Public Sub UpdateHighlight2()

        Try
            oHighlight1.RemoveAll()
            oHighlight2.RemoveAll()
            If Not oFirstElement Is Nothing Then
                oHighlight1.AddItem(oFirstElement)
            End If
            oHighlight1.Draw()
            oHighlight2.Draw()
        Catch ex As System.Exception
        End Try
    End Sub

    Public Sub UpdateHighlight3()
        UpdateHighlight1()
    End Sub

    ''' <summary>
    ''' Empties and redraws the sets but keeps them, unlike DeleteHighlight; a set that is Nothing
    ''' is skipped.
    ''' </summary>
    Public Sub HideHighlight()

        If Not oHighlight1 Is Nothing Then
            Try
                oHighlight1.RemoveAll()
                oHighlight1.Draw()
            Catch ex As System.Exception
            End Try
        End If
        If Not oHighlight2 Is Nothing Then
            Try
                oHighlight2.RemoveAll()
                oHighlight2.Draw()
            Catch ex As System.Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes each set from the document, releases its wrapper and clears the field, so the next
    ''' InitHighlight takes its first branch.
    ''' </summary>
    Public Sub DeleteHighlight()
        If Not oHighlight1 Is Nothing Then
            Try
                oHighlight1.Delete()
            Catch ex As System.Exception
            End Try
        End If
        ReleaseCOM(oHighlight1)
        oHighlight1 = Nothing
        If Not oHighlight2 Is Nothing Then
            Try
                oHighlight2.Delete()
            Catch ex As System.Exception
            End Try
        End If
        ReleaseCOM(oHighlight2)
        oHighlight2 = Nothing
    End Sub


    ''' <summary>
    ''' True only for a part. A reference yields Nothing and False; any other type leaves
    ''' SelectedPart as passed and returns False.
    ''' </summary>
    Public Function GetSelectedPartOcc(ByRef GraphicDispatch As Object, ByRef SelectedPart As Object) As Boolean
        Dim ObjType As SolidEdgeConstants_VALRETIA.ObjectType = GetSEObjectCOMType(GraphicDispatch)
        Dim ReturnValue As Boolean = False

        If ObjType = SolidEdgeConstants_VALRETIA.ObjectType.igPart Then
            SelectedPart = GraphicDispatch
            ReturnValue = True
        ElseIf ObjType = SolidEdgeConstants_VALRETIA.ObjectType.igReference Then
            SelectedPart = Nothing
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' A part is returned as is; for a reference the top occurrence comes from the first output of
    ''' GetOccurrencesInPath. Other types return False and leave SelectedOcc untouched.
    ''' </summary>
    Public Function GetSelectedTopOcc(ByRef GraphicDispatch As Object, ByRef SelectedOcc As Object) As Boolean
        Dim ObjType As SolidEdgeConstants_VALRETIA.ObjectType
        Dim ReturnValue As Boolean = False
        Dim GraphicDispatchReference As SolidEdgeFramework_VALRETIA.Reference = Nothing
        Dim dispRefObj As Object = Nothing
        Dim TopOcc As Object = Nothing
        Dim dummy1, dummy2 As Integer
        Dim dummy3 As Array

        ObjType = GetSEObjectCOMType(GraphicDispatch)
        ' An empty array created up front lets the Finally loop run even if the call fails before
        ' filling it.
        dummy3 = Array.CreateInstance(GetType(Object), 0)
        If (ObjType = SolidEdgeConstants_VALRETIA.ObjectType.igPart) Then
            SelectedOcc = GraphicDispatch
            ReturnValue = True
        ElseIf (ObjType = SolidEdgeConstants_VALRETIA.ObjectType.igReference) Then
            Try
                GraphicDispatchReference = GraphicDispatch

                dispRefObj = GraphicDispatchReference.Object
                ' values returned in dummies not needed in this scenario.
                GraphicDispatchReference.GetOccurrencesInPath(TopOcc, dummy1, dummy2, dummy3)
                SelectedOcc = TopOcc
                ReturnValue = True
            Catch ex As System.Exception
            Finally
                ReleaseCOM(GraphicDispatchReference)
                ReleaseCOM(dispRefObj)
                For i As Integer = 0 To dummy3.Length - 1
                    ReleaseCOM(dummy3(i))
                Next
            End Try
        End If
        Return ReturnValue
    End Function

    Public Function GetCoodSysSelected(ByRef GraphicDispatch As Object, ByRef SelectedCS As CoordinateSystem, ByVal ParentName As String) As Boolean
        Dim oCSParent As Object = Nothing
        Dim oCSParentOwner As Object = Nothing
        Dim ReturnValue As Boolean

        ' Whatever SelectedCS held on entry is released and cleared before the new pick is tested.
        ReleaseCOM(SelectedCS)
        SelectedCS = Nothing
        ReturnValue = False
        If GetSEObjectCOMType(GraphicDispatch) = SolidEdgeConstants_VALRETIA.ObjectType.igReference Then
            Try
                oCSParent = GraphicDispatch.Parent
                oCSParentOwner = GraphicDispatch.Object

                If GetSEObjectCOMType(oCSParentOwner) = 167551093 And ParentName = oCSParent.Name Then
                End If

            Catch ex As System.Exception
            End Try
        End If

        ReleaseCOM(oCSParentOwner)
        ReleaseCOM(oCSParent)

        Return ReturnValue

    End Function

    Public Function GetSelectedCircleEdge(ByRef GraphicDispatch As Object, ByRef SelectedEdge As Edge, ByRef EdgeType As GNTTypePropertyConstants) As Boolean
        Dim tmpEdge As Edge = Nothing
        Dim tmpGeometry As Object = Nothing
        Dim ReturnValue As Boolean = False


        ' Outputs are reset first, so any failure returns False with SelectedEdge Nothing and
        ' EdgeType 0.
        SelectedEdge = Nothing
        EdgeType = 0
        Try
            ' A non-edge fails the cast here and Nothing fails at Geometry; both land in the
            ' Catch.
            tmpEdge = GraphicDispatch
            tmpGeometry = tmpEdge.Geometry
            Dim eType As GNTTypePropertyConstants = GetSEObjectCOMType(tmpGeometry)
            ' Only circle geometry qualifies; any other curve type returns False.
            If eType = GNTTypePropertyConstants.igCircle Then
                EdgeType = eType
                SelectedEdge = tmpEdge
                ReturnValue = True
            End If
        Catch ex As System.Exception
        Finally
            ' Only the geometry is released; the edge is handed back through SelectedEdge.
            ReleaseCOM(tmpGeometry)
        End Try
        Return ReturnValue
    End Function

End Module
