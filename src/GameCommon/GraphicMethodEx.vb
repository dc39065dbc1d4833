' Converts a centre and radius into the bounding rectangle that GDI+ ellipse and arc calls expect,
' optionally squashing one axis to form an ellipse.
Imports System.Drawing.Drawing2D
Namespace GameCommon
Public Class GraphicMethodEx
#Region "Method"
    Public Shared Function convCircle(ByVal X As Single, ByVal Y As Single, ByVal Radius As Single, Optional ByVal Ratio As Single = 1) As Rectangle
        Dim ConvSize As Size
        ' A Ratio above 1 narrows the width and one below 1 flattens the height, so radius 10 with
        ' ratio 2 gives a 10×20 rectangle. CInt snaps sizes and corners to whole pixels.
        If Ratio > 1 Then
            ConvSize.Width = CInt(Radius / Ratio)
        Else
            ConvSize.Width = CInt(Radius)
        End If
        If Ratio < 1 Then
            ConvSize.Height = CInt(Radius * Ratio)
        Else
            ConvSize.Height = CInt(Radius)
        End If
        convCircle = New Rectangle(CInt(X - ConvSize.Width), CInt(Y - ConvSize.Height), ConvSize.Width * 2, ConvSize.Height * 2)
    End Function
    Public Shared Function convCircle(ByVal Locate As PointF, ByVal Radius As Single, Optional ByVal Ratio As Single = 1) As Rectangle
        Return convCircle(Locate.X, Locate.Y, Radius, Ratio)
    End Function
#End Region
End Class
End Namespace
