' Renders a tree as five layered 65x65 bitmaps, a trunk and four concentric translucent leaf
' discs, which the constructor builds once and every Draw reuses. Draw stacks the layers centred
' on Locate. While Tremor is on, each Draw call uses up one step of Vibration and nudges the leaf
' layers in alternating directions, and the shake ends by itself. CopyClipboard merges the same
' layers into one image for the clipboard.
Option Explicit On
Option Infer On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Pollen.GameCommon

Public Class Tree
    Public Enum PageIndex As Byte
        Trunk
        LeafBottom
        LeafMiddleLow
        LeafMiddleHi
        LeafTop
        Count
    End Enum
    Public Const Radius As Byte = 32
    ''' <summary>
    ''' Holds one prepared bitmap per PageIndex entry below Count; Count only sizes the array.
    ''' </summary>
    Private GrpPage(PageIndex.Count - 1) As GraphicUnit
    Private _Locate As Point
    Private _Distance As Integer
    Private _Tremor As Boolean
    ''' <summary>
    ''' Counts the frames left in the current shake; its parity picks the direction of the offset in
    ''' Draw.
    ''' </summary>
    Private Vibration As Byte

#Region " Method Function Sub Draw.. "
    Public Sub New()
        ' Builds the graphics once
        MakeGraphic()
    End Sub
    Private Sub MakeGraphic()
        ' Bottom Center Trunk
        GrpPage(PageIndex.Trunk) = New GraphicUnit(65, 65)
        With GrpPage(PageIndex.Trunk).Grp
            Dim PathTrunk As GraphicsPath
            PathTrunk = New GraphicsPath
            With PathTrunk
                .AddLine(0, 0, GrpPage(PageIndex.Trunk).Center.Width, GrpPage(PageIndex.Trunk).Center.Height - 4)
                .AddLine(GrpPage(PageIndex.Trunk).Bmp.Width - 1, 0, GrpPage(PageIndex.Trunk).Center.Width + 4, GrpPage(PageIndex.Trunk).Center.Height)
                .AddLine(GrpPage(PageIndex.Trunk).Bmp.Width - 1, GrpPage(PageIndex.Trunk).Bmp.Height - 1, GrpPage(PageIndex.Trunk).Center.Width, GrpPage(PageIndex.Trunk).Center.Height + 4)
                .AddLine(0, GrpPage(PageIndex.Trunk).Bmp.Height - 1, GrpPage(PageIndex.Trunk).Center.Width - 4, GrpPage(PageIndex.Trunk).Center.Height)
                ' Joins the four segments into one closed outline so FillPath paints a single
                ' trunk shape.
                .CloseAllFigures()
            End With
            .FillPath(Brushes.Maroon, PathTrunk)
            .DrawPath(Pens.Crimson, PathTrunk)

            .FillEllipse(Brushes.Maroon, convCircle(GrpPage(PageIndex.Trunk).Center.Width, GrpPage(PageIndex.Trunk).Center.Height, 7, 1))
            .DrawEllipse(Pens.Crimson, convCircle(GrpPage(PageIndex.Trunk).Center.Width, GrpPage(PageIndex.Trunk).Center.Height, 7, 1))

        End With

        Dim Stepper As Integer
        Dim LeafRadius As Integer
        Dim Hatcher As Drawing2D.HatchBrush
        ' Half-transparent colours let the larger, lower leaf discs show through the smaller ones
        ' drawn over them.
        Hatcher = New HatchBrush(HatchStyle.LargeConfetti, Color.FromArgb(128, Color.LawnGreen), Color.FromArgb(128, Color.ForestGreen))
        For Stepper = PageIndex.LeafBottom To PageIndex.LeafTop
            ' Leaf Angled Circle
            LeafRadius = Radius - (10 * (Stepper - 1))
            GrpPage(Stepper) = New GraphicUnit(65, 65)

            With GrpPage(Stepper).Grp
                Dim CircleRect As Rectangle
                CircleRect = convCircle(GrpPage(Stepper).Center.Width, GrpPage(Stepper).Center.Height, LeafRadius, 1)
                .FillEllipse(Hatcher, CircleRect)
                .DrawEllipse(Pens.LawnGreen, CircleRect)
            End With
        Next Stepper
    End Sub

#Region " Property Get Let Set .. "
    Property Locate() As Point
        Set(ByVal Value As Point)
            _Locate = Value
        End Set
        Get
            Return _Locate
        End Get
    End Property

    Property Distance() As Integer
        Set(ByVal Value As Integer)
            ' Write-once: a value is kept only while the stored distance is still 0, so assigning
            ' 0 leaves it open to a later set.
            If _Distance = 0 Then _Distance = Value
        End Set
        Get
            Return _Distance
        End Get
    End Property

    Property Tremor() As Boolean
        Set(ByVal Value As Boolean)
            _Tremor = Value
            ' Setting True restarts a two-frame shake even if one is already running; setting
            ' False leaves Vibration unchanged.
            If Value Then Vibration = 2
        End Set
        Get
            Return _Tremor
        End Get
    End Property
#End Region

    Public Sub Draw(ByVal Grp As Graphics)
        Dim Pivot As Point
        ' Subtracting the page centre puts the middle of each bitmap on Locate rather than its
        ' top-left corner.
        Pivot = Locate - GrpPage(PageIndex.Trunk).Center
        Dim xMotion As Integer
        If Tremor Then
            Vibration -= 1
            ' Vibration starts at 2, so the first call leaves 1 (odd, +1) and the second leaves 0
            ' (even, -1), after which Tremor switches itself off.
            xMotion = IIf(Vibration Mod 2 = 0, -1, 1)
            If Vibration = 0 Then Tremor = False
        Else
            xMotion = 0
        End If
        With Grp
            ' Layers are drawn bottom-up so the smaller upper discs sit on top; the four leaf
            ' layers shift by 4, 3, -2 and -1 pixels on alternating axes.
            .DrawImage(GrpPage(PageIndex.Trunk).Bmp, Pivot)
            .DrawImage(GrpPage(PageIndex.LeafBottom).Bmp, _
                Pivot.X + (xMotion * 4),
                Pivot.Y)
            .DrawImage(GrpPage(PageIndex.LeafMiddleLow).Bmp, _
                Pivot.X,
                Pivot.Y + (xMotion * 3))
            .DrawImage(GrpPage(PageIndex.LeafMiddleHi).Bmp, _
                Pivot.X - (xMotion * 2),
                Pivot.Y)
            .DrawImage(GrpPage(PageIndex.LeafTop).Bmp, _
                Pivot.X,
                Pivot.Y - (xMotion))
        End With
    End Sub

    Public Sub CopyClipboard()
        Dim CopyPage As GraphicUnit
        CopyPage = New GraphicUnit(65, 65)

        ' Covers all five pages, trunk first, drawn at the origin in the same order Draw uses.
        For Count As Byte = 0 To PageIndex.LeafTop
            CopyPage.Grp.DrawImage(GrpPage(Count).Bmp, 0, 0)
        Next
        If Not (CopyPage.Bmp Is Nothing) Then
            Windows.Forms.Clipboard.SetImage(CopyPage.Bmp)
        End If
        CopyPage = Nothing
    End Sub
#End Region

End Class
