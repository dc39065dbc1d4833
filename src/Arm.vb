''' <summary>
''' Models one arm segment that rotates about an anchor point. It keeps a reach and a half-width,
''' and it recomputes its tip (Cap) whenever Anchor or Angle is set. Draw renders the arm as a
''' rounded capsule with two slot cut-outs, plus a hub at the anchor that glows when the arm is
''' active. Arms are chained by copying one arm's Cap into the next arm's Anchor.
''' </summary>
Public Class Arm
    Private _Reach As Byte
    Private _HalfWidth As Byte
    Private _Anchor As PointF
    Private _Cap As PointF
    Private _Angle As Integer
    Public Sub New(ByVal ReachValue As Byte, ByVal HalfWidthValue As Byte)
        _Reach = ReachValue
        _HalfWidth = HalfWidthValue
        ' Going through the property rather than the field computes the first Cap. Anchor is still
        ' (0,0) at this point, so Cap starts at (Reach, 0).
        Angle = 0
    End Sub
#Region "Property"
    Public ReadOnly Property Reach() As Byte
        Get
            Return _Reach
        End Get
    End Property
    Public ReadOnly Property HalfWidth() As Byte
        Get
            Return _HalfWidth
        End Get
    End Property
    Public Property Anchor() As PointF
        Get
            Return _Anchor
        End Get
        Set(ByVal Value As PointF)
            _Anchor = Value
            SetCap()
        End Set
    End Property
    Public ReadOnly Property Cap() As PointF
        Get
            Return _Cap
        End Get
    End Property
    Public Property Angle() As Integer
        Get
            Return _Angle
        End Get
        Set(ByVal Value As Integer)
            _Angle = Value
            ' The wrap is applied once and only upward, so 400 becomes 40 and negative angles stay
            ' negative. CircleMotion accepts any angle, so the Cap is still placed correctly.
            If _Angle > 359 Then _Angle -= 360
            SetCap()
        End Set
    End Property
#End Region
#Region "Method"
    Private Sub SetCap()
        ' Cap is Anchor plus Reach times (cos, sin) of Angle in degrees. Because screen Y points
        ' down, a growing Angle turns the arm clockwise.
        _Cap = GameCommon.MathEx.CircleMotion(Anchor, Reach, Angle)
    End Sub
    Public Sub Draw(ByVal Grp As Graphics, ByVal Active As Boolean)
        Dim StartRect, EndRect As Rectangle
        Dim LineColor, FillColor As Color
        Dim ArmPath As Drawing2D.GraphicsPath
        Dim Direction As PointF
        Dim Segment As Byte
        With Grp
            ArmPath = New Drawing2D.GraphicsPath
            StartRect = GameCommon.GraphicMethodEx.convCircle(Anchor, _HalfWidth)
            EndRect = GameCommon.GraphicMethodEx.convCircle(Cap, _HalfWidth)
            With ArmPath
                ' Two half-circle arcs, one at each end and facing opposite ways, are joined by
                ' CloseFigure into a capsule 2 × HalfWidth wide along the arm.
                .AddArc(StartRect, Angle + 90, 180)
                .AddArc(EndRect, Angle + 270, 180)
                .CloseFigure()
            End With
            ' Integer division splits the reach into sevenths, for example 106 \ 7 = 15. The two
            ' slots span sevenths 1 to 3 and 4 to 6 from the anchor.
            Segment = Reach \ 7
            ' This is the unit vector pointing along the arm, used to step the slot centres out
            ' from the anchor.
            Direction = GameCommon.MathEx.CircleMotion(New PointF(0, 0), 1, Angle)
            StartRect = GameCommon.GraphicMethodEx.convCircle(Anchor.X + Direction.X * Segment, Anchor.Y + Direction.Y * Segment, _HalfWidth \ 2)
            EndRect = GameCommon.GraphicMethodEx.convCircle(Anchor.X + Direction.X * Segment * 3, Anchor.Y + Direction.Y * Segment * 3, _HalfWidth \ 2)
            With ArmPath
                ' The slot figures lie inside the capsule. Under the path's default alternate fill
                ' mode they are left unfilled, so they show as holes.
                .AddArc(StartRect, Angle + 90, -180)
                .AddArc(EndRect, Angle + 270, 180)
                .CloseFigure()
            End With
            StartRect = GameCommon.GraphicMethodEx.convCircle(Anchor.X + Direction.X * Segment * 4, Anchor.Y + Direction.Y * Segment * 4, _HalfWidth \ 2)
            EndRect = GameCommon.GraphicMethodEx.convCircle(Anchor.X + Direction.X * Segment * 6, Anchor.Y + Direction.Y * Segment * 6, _HalfWidth \ 2)
            With ArmPath
                .AddArc(StartRect, Angle + 90, 180)
                .AddArc(EndRect, Angle + 270, -180)
                .CloseFigure()
            End With
            .FillPath(Brushes.White, ArmPath)
            .DrawPath(Pens.Gray, ArmPath)
            FillColor = Color.DarkRed
            LineColor = Color.Red
            If Active Then
                ' An active arm swaps the hub to a red fill with a dark-red outline. It also
                ' paints three translucent glow discs of radius 16, 12 and 8, which get more
                ' opaque toward the centre.
                GameCommon.MathEx.Swap(FillColor, LineColor)
                Using Glow1 As New SolidBrush(Color.FromArgb(32, FillColor)), Glow2 As New SolidBrush(Color.FromArgb(64, FillColor)), Glow3 As New SolidBrush(Color.FromArgb(96, FillColor))
                    .FillEllipse(Glow1, GameCommon.GraphicMethodEx.convCircle(Anchor, 16))
                    .FillEllipse(Glow2, GameCommon.GraphicMethodEx.convCircle(Anchor, 12))
                    .FillEllipse(Glow3, GameCommon.GraphicMethodEx.convCircle(Anchor, 8))
                End Using
            End If
            Using HubBrush As New SolidBrush(FillColor), HubPen As New Pen(LineColor)
                .FillEllipse(HubBrush, GameCommon.GraphicMethodEx.convCircle(Anchor, 6))
                .DrawEllipse(HubPen, GameCommon.GraphicMethodEx.convCircle(Anchor, 6))
            End Using
            ' Two short white arcs on a radius-4 circle, at 180–185° and 200–270°, give the hub a
            ' highlight on its upper left.
            .DrawArc(Pens.White, GameCommon.GraphicMethodEx.convCircle(Anchor, 4), 180, 5)
            .DrawArc(Pens.White, GameCommon.GraphicMethodEx.convCircle(Anchor, 4), 200, 70)
        End With
        ' Only the path needs disposing here, because the brushes and pens were released by their
        ' Using blocks.
        ArmPath.Dispose()
    End Sub
#End Region
End Class
