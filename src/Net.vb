''' <summary>
''' Represents the catching net. It builds its picture once as a bitmap: a hatched disc inside a
''' blue ring, with a red centre pixel. Draw first lets the Generator draw and then stamps the
''' bitmap centred on Locate. Setting Locate also moves the Generator, and a caught pollen is added
''' to the Generator's list as a new PollenCatch.
''' </summary>
Public Class Net
    Public Const Radius As Byte = 16 : Public Const FrameWidth As Byte = 2
    Public myGenerator As Generator
    Private GrpPage As GameCommon.GraphicUnit
    Private _Locate As Point
#Region "Define Dim. Color"
    Public Sub New()
        Me.MakeGraphic()
        myGenerator = New Generator
    End Sub
    Private Sub MakeGraphic()
        ' The side is (16 + 2) × 2 + 1 = 37 px, an odd size so there is a true centre pixel.
        Dim myPictureSide As Byte = (Radius + FrameWidth) * 2 + 1
        GrpPage = New GameCommon.GraphicUnit(myPictureSide, myPictureSide)
        With GrpPage
            ' Subtracting 1 keeps the outline inside the bitmap, and InfMin is the same circle
            ' inset by the 2 px frame.
            Dim Rect As Rectangle = New Rectangle(0, 0, .Bmp.Width - 1, .Bmp.Height - 1)
            Dim InfMin As Rectangle = Rect
            InfMin.Inflate(-FrameWidth, -FrameWidth)
            Dim myBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.OutlinedDiamond, Color.GhostWhite, Color.Transparent)
            .Grp.FillEllipse(myBrush, InfMin)
            Dim myGrphPath As New Drawing2D.GraphicsPath
            ' With both ellipses in one path, the default alternate fill paints only the ring
            ' between them, leaving the hatched interior visible.
            myGrphPath.AddEllipse(Rect)
            myGrphPath.AddEllipse(InfMin)
            .Grp.FillPath(Brushes.Blue, myGrphPath) : .Grp.DrawPath(Pens.MidnightBlue, myGrphPath)
            .Bmp.SetPixel(Me.GrpPage.Center.Width, Me.GrpPage.Center.Height, Color.Red)
        End With
    End Sub
#End Region
#Region "Property"
    ''' <summary>Net.Locate : the net's place past the tip of the arm</summary>
    Public Property Locate() As Point
        Get
            Return Me._Locate
        End Get
        Set(ByVal value As Point)
            Me._Locate = value
            Me.myGenerator.Locate = Me._Locate
        End Set
    End Property
#End Region
#Region "Method"
    Public Sub CatchedPollen(ByVal PollenLocate As Point)
        ' The catch is built at the net's position, then its Locate is set to where the pollen was
        ' and it is marked as Catching.
        Dim NewPollenCatch As New PollenCatch(Me.Locate)
        With NewPollenCatch
            .Status = PollenCatch.StatusNo.Catching
            .Locate = PollenLocate
        End With
        Me.myGenerator.myPollen.Add(NewPollenCatch)
    End Sub
    Public Sub Draw(ByVal Grp As Graphics)
        Me.myGenerator.Draw(Grp)
        With Grp
            ' Subtracting the bitmap's centre from Locate centres the picture on the net's
            ' position.
            .DrawImage(Me.GrpPage.Bmp, Me.Locate - Me.GrpPage.Center)
            If DebagMode = True Then
                ' In debug mode, the Generator's pollen count is shown down and to the right of
                ' the net.
                .DrawString(Me.myGenerator.myPollen.Count.ToString, FormMain.Font, Brushes.DarkGray, Me.Locate + New Size(Radius, Radius))
            End If
        End With
    End Sub
    Public Sub CopyClipboard()
        If Me.GrpPage.Bmp IsNot Nothing Then
            Clipboard.SetImage(Me.GrpPage.Bmp)
        End If
    End Sub
#End Region
End Class
