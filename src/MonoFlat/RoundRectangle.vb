' Builds the outline of a rounded rectangle as a GraphicsPath. It adds four quarter-circle arcs,
' one per corner, going clockwise from the top-left. GDI+ joins each arc to the one before with a
' straight edge, and a final line runs up the left side.
Imports System.Drawing.Drawing2D

Namespace MonoFlat
Module RoundRectangle

    Public Function RoundRect(ByVal Rectangle As Rectangle,
                          ByVal Curve As Integer) As GraphicsPath

        Dim P As GraphicsPath = New GraphicsPath
        ' The corner arc boxes are squares with a side of twice the radius. For example, with
        ' Curve 5 on a 100x40 rectangle at (0,0), the 10x10 boxes sit at (0,0), (90,0), (90,30)
        ' and (0,30).
        Dim ArcWidth As Integer = Curve * 2

        P.AddArc(New Rectangle(Rectangle.X, Rectangle.Y, ArcWidth, ArcWidth), -180, 90)
        P.AddArc(New Rectangle(Rectangle.Width - ArcWidth + Rectangle.X,
        Rectangle.Y, ArcWidth, ArcWidth), -90, 90)
        P.AddArc(New Rectangle(Rectangle.Width - ArcWidth + Rectangle.X,
        Rectangle.Height - ArcWidth + Rectangle.Y, ArcWidth, ArcWidth), 0, 90)
        P.AddArc(New Rectangle(Rectangle.X, Rectangle.Height - ArcWidth +
        Rectangle.Y, ArcWidth, ArcWidth), 90, 90)
        P.AddLine(New Point(Rectangle.X, Rectangle.Height - ArcWidth +
        Rectangle.Y), New Point(Rectangle.X, Curve + Rectangle.Y))

        Return P

    End Function

End Module
End Namespace
