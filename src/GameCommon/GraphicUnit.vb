Namespace GameCommon
Partial Public Class GraphicUnit
    ''' <summary>
    ''' Makes Bmp, the Grp drawing on it, and Center. An odd size has one centre pixel: 37 gives 18
    ''' and 639 gives 319.
    ''' </summary>
    Private Sub MakeBitmap(ByVal Width As Integer, ByVal Height As Integer)
        Bmp = New Bitmap(Width, Height)
        Grp = Graphics.FromImage(Bmp)
        Center = New Size(Width \ 2, Height \ 2)
    End Sub
End Class
End Namespace
