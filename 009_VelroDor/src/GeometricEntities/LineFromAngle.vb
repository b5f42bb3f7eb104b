Namespace GeometricEntities
Partial Public Class Line

    ''' <summary>
    ''' A line from startPoint in the XY direction angleRadians (from +X) of the given length.
    ''' </summary>
    Public Sub New(ByVal startPoint As Point, ByVal angleRadians As Double, ByVal length As Double, ByVal createEntity As Boolean)

        Me.CreateBaseLine(startPoint, startPoint + New Vector(angleRadians, length), createEntity)

    End Sub

End Class
End Namespace
