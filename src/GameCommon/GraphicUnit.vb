Imports System.Drawing.Imaging
Namespace GameCommon
''' <summary>Make Bitmap and Graphic.</summary>
Partial Public Class GraphicUnit
    ''' <summary>Bitmap that Grp draws on.</summary>
    Public Bmp As Bitmap
    ''' <summary>Real Graphic.</summary>
    Public Grp As Graphics
    ''' <summary>Bmp's Center.</summary>
    Public Center As Size
    ''' <summary>Make Bitmap and Graphic from PictureBox.</summary>
    Public Sub New(ByVal objPic As PictureBox)
        ' The new bitmap becomes the PictureBox's image, so drawing on Grp changes what the box
        ' shows.
        Me.MakeBitmap(objPic.ClientSize.Width, objPic.ClientSize.Height)
        objPic.Image = Bmp
    End Sub
    ''' <summary>Make Bitmap and Graphic from Size.</summary>
    Public Sub New(ByVal BmpSize As Size)
        Me.MakeBitmap(BmpSize.Width, BmpSize.Height)
    End Sub
    ''' <summary>Make Bitmap and Graphic from Width + Height.</summary>
    Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
        Me.MakeBitmap(Width, Height)
    End Sub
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
''' <summary>Make ColorMatrix and ImageAttributes</summary>
Public Class MatrixGraphicUnit : Inherits GraphicUnit
    ''' <summary>Image Attr</summary>
    Public ImageAttr As New ImageAttributes
    ''' <summary>
    ''' MakeMatrix only replaces ClrMx. The matrix has no effect on drawing until it is passed to
    ''' MakeAttributes.
    ''' </summary>
    Public ClrMx As New ColorMatrix
    ''' <summary>Graphic and Attr from PictureBox.</summary>
    Public Sub New(ByVal objPic As PictureBox)
        MyBase.New(objPic)
    End Sub
    ''' <summary>Graphic and Attr from Size.</summary>
    Public Sub New(ByVal BmpSize As Size)
        MyBase.New(BmpSize)
    End Sub
    ''' <summary>Graphic and Attr from Width + Height.</summary>
    Public Sub New(ByVal Width As Integer, ByVal Height As Integer)
        MyBase.New(Width, Height)
    End Sub
    ''' <summary>Make Color Matix</summary>
    Public Sub MakeMatrix(ByVal Matrix As Single()())
        ClrMx = New ColorMatrix(Matrix)
    End Sub
    ''' <summary>Make Attributes and register Matrix to him.</summary>
    Public Sub MakeAttributes(ByVal Matrix As ColorMatrix, Optional ByVal Mode As ColorMatrixFlag = ColorMatrixFlag.Default, Optional ByVal Type As ColorAdjustType = ColorAdjustType.Bitmap)
        ' By default the matrix applies to bitmap drawing with this ImageAttr.
        ImageAttr.SetColorMatrix(Matrix, Mode, Type)
    End Sub
    ''' <summary>
    ''' This is the 5x5 identity matrix: rows for R, G, B and A, plus a translation row. Drawing
    ''' with it leaves colours unchanged. Setting the value at row 3, column 3 to 0.5 would halve
    ''' alpha.
    ''' </summary>
    Public Function StandardMatrix() As Single()()
        Dim ReturnMatrix(4)() As Single
        ReturnMatrix(0) = New Single() {1, 0, 0, 0, 0}
        ReturnMatrix(1) = New Single() {0, 1, 0, 0, 0}
        ReturnMatrix(2) = New Single() {0, 0, 1, 0, 0}
        ReturnMatrix(3) = New Single() {0, 0, 0, 1, 0}
        ReturnMatrix(4) = New Single() {0, 0, 0, 0, 1}
        Return ReturnMatrix
    End Function
End Class
End Namespace
