Imports LandaTix.MonoFlat

Public Class RoundRectangleTests
    <Fact>
    Public Sub PathIsBoundedByItsRectangleWithRightArcsAtXPlusWidthLessTwoCurves()
        Using path = RoundRect(New Rectangle(10, 20, 100, 60), 10)
            Assert.Equal(New RectangleF(10, 20, 100, 60), path.GetBounds())
            ' The top right arc's box starts at 10 + 100 - 2 * 10 = 90, so the arc starts at its top middle.
            Assert.Contains(New PointF(100, 20), path.PathPoints)
        End Using
    End Sub
End Class
