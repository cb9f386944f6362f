' Stand-in for the maker's geometry type VALRETIA.Framework.Geometry.Point2D, which can't be had.
' Only the members that the parts call.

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

End Namespace
