' Stand-in for the maker's geometry types VALRETIA.Framework.Geometry.Point2D and Area2D, which
' can't be had. Only the members that the parts call.

Namespace VALRETIA.Framework.Geometry

    ''' <summary>A point on a sheet (metres). Public fields, so that it can be kept as XML.</summary>
    Public Class Point2D
        Public x As Double
        Public y As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal other As Point2D)
            x = other.x
            y = other.y
        End Sub
    End Class

    ''' <summary>A rectangle given by its edges, as a range call returns them.</summary>
    Public Class Area2D
        Public Left As Double
        Public Top As Double
        Public Right As Double
        Public Bottom As Double

        Public Sub New(ByVal left As Double, ByVal top As Double, ByVal right As Double, ByVal bottom As Double)
            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub
    End Class

End Namespace
