''' <summary>
''' Turns collected pollen into power units. Generate starts a cycle only when at least Necessity
''' (4) PollenCatch objects are held. Behavior counts the cycle down, produces one unit midway and
''' consumes four pollen at the end, and GeneratedPower hands units out one per read. Draw renders
''' the held pollen and, during a cycle, four rotating sparks from the bitmap built in MakeGraphic.
''' </summary>
Public Class Generator
#Region " 定数 "
    Public Const Necessity As Byte = 4          '必要量
    Public Const GenerateInterval As Byte = 5   '発電間隔
#End Region '============================================================================================

#Region " 管理 "
    Public myPollen As Collections.Generic.List(Of PollenCatch) '保有花粉リスト
#End Region '============================================================================================

#Region " グラフィック定義 "
    Private GrpPage As GameCommon.GraphicUnit   'グラフィック・オブジェクト
    ''' <summary>
    ''' Draws the spark sprite into a 33×17 bitmap: a black radial glow fading to nearly transparent
    ''' at the ellipse edge, a yellow bolt across the center and a small turquoise diamond on top.
    ''' One path is reset and reused for all three shapes.
    ''' </summary>
    Private Sub MakeGraphic()
        GrpPage = New GameCommon.GraphicUnit(33, 17)
        With GrpPage.Grp
            '環状部：放射
            Dim myCenter As Point = New Point(GrpPage.Center)
            Dim OuterPath As New Drawing2D.GraphicsPath
            OuterPath.AddEllipse(0, 0, GrpPage.Bmp.Width, GrpPage.Bmp.Height)
            Dim myBrush As New Drawing2D.PathGradientBrush(OuterPath)
            With myBrush
                .CenterColor = Color.Black
                .SurroundColors = {Color.FromArgb(5, Color.Black)}
                .CenterPoint = New Point(GrpPage.Center)
            End With
            .FillPath(myBrush, OuterPath)
            myBrush.Dispose()

            '内陸部：放射
            With OuterPath
                .Reset()
                .AddPolygon(New Point() {
                    myCenter + New Size(-12, 0), _
                    myCenter + New Size(-4, 0), _
                    myCenter + New Size(0, -4), _
                    myCenter + New Size(12, 0), _
                    myCenter + New Size(4, 0), _
                    myCenter + New Size(0, 4)})
                .CloseFigure()
            End With
            .FillPath(Brushes.Yellow, OuterPath)
            .DrawPath(Pens.BlueViolet, OuterPath)

            '発電装置：トゲ【外】
            With OuterPath
                .Reset()
                .AddPolygon(New Point() {
                    myCenter + New Size(-2, 0), _
                    myCenter + New Size(0, -2), _
                    myCenter + New Size(2, 0), _
                    myCenter + New Size(0, 2)})
                .CloseFigure()
            End With
            .FillPath(Brushes.PaleTurquoise, OuterPath)
            .DrawPath(Pens.White, OuterPath)

            '処理オブジェクト開放
            OuterPath.Dispose()
        End With
    End Sub
#End Region '============================================================================================

    Public Sub New()
        MakeGraphic()                           'グラフィックの設置

        'オブジェクト生成
        myPollen = New Collections.Generic.List(Of PollenCatch)
    End Sub

    Public Sub Initialize()
        myPollen.Clear()
        _GeneratingFlag = False
    End Sub

#Region " 座標 "
    Private _Locate As Point                    '座標
    Public Property Locate() As Point
        Get
            Return Me._Locate
        End Get
        Set(ByVal value As Point)
            Me._Locate = value
            ' Only the pollen already in the list when Locate is assigned get the new center.
            For i As Integer = 0 To myPollen.Count - 1 '飼っている花粉に中心位置を教えてやる
                myPollen(i).NetCenter = Me.Locate
            Next
        End Set
    End Property
#End Region '============================================================================================

#Region " 燃焼状態 "
    Private _GeneratingFlag As Boolean           '発電中フラグ
    Public ReadOnly Property Generating() As Boolean
        Get
            Return Me._GeneratingFlag
        End Get
    End Property
    Private _Generated As Byte 'フリップ・カウンタ
    Public ReadOnly Property GeneratedPower() As Boolean
        Get
            ' Reading has a side effect: each True result takes one unit from the counter, so two
            ' pending units yield True, True, then False.
            GeneratedPower = Me._Generated > 0
            If GeneratedPower Then
                '１個づつ返す
                Me._Generated -= 1
            End If
        End Get
    End Property
    Private SparkCounter As Byte
    Private SparkRadius As Byte
#End Region '============================================================================================

    Public Sub Generate()
        ' Ignored while a cycle is running, so repeated calls don't restart the countdown.
        If Not Me._GeneratingFlag AndAlso Me.myPollen.Count >= Generator.Necessity Then
            '発電開始
            Me._GeneratingFlag = True

            Me.SparkCounter = 30
            Me.SparkRadius = 2
        End If
    End Sub

    ''' <summary>
    ''' With SparkCounter starting at 30, the unit is produced on the 25th call and four pollen are
    ''' removed on the 30th. If the list drops below four first, the cycle stops with no removal,
    ''' and any unit already produced is kept.
    ''' </summary>
    Public Sub Behavior()
        If Me._GeneratingFlag Then
            'すでに発電中
            If Me.myPollen.Count >= Generator.Necessity Then
                'まだ必要数以上の花粉を飼っているので発電継続
                Me.SparkCounter -= 1
                If Me.SparkCounter = 5 Then
                    '発電
                    Me._Generated += 1
                ElseIf Me.SparkCounter = 0 Then
                    '消費
                    For i As Byte = 1 To Generator.Necessity
                        ' Removing index 0 each time consumes the four pollen held longest.
                        Me.myPollen.RemoveAt(0)
                    Next

                    Me._GeneratingFlag = False
                End If
            Else
                '花粉不足なので発電停止
                Me._GeneratingFlag = False
            End If
        End If
    End Sub

    Public Sub Draw(ByVal Grp As Graphics)
        For i As Integer = 0 To myPollen.Count - 1
            Me.myPollen(i).Draw(Grp)
        Next

        ' Sparks show only on even counter values above 5, so they flicker every other frame.
        If Me._GeneratingFlag AndAlso Me.SparkCounter > 5 AndAlso Me.SparkCounter Mod 2 = 0 Then
            With Grp
                ' Below 15, the radius doubles on each drawn frame: counter values 14, 12, 10, 8
                ' and 6 take it from 2 to 64, pushing the sparks outward.
                If Me.SparkCounter < 15 Then
                    Me.SparkRadius *= 2
                End If

                .TranslateTransform(Me.Locate.X, Me.Locate.Y)
                For b As Byte = 0 To 3
                    ' The first turn sets a base angle that shifts with the radius. Each later 90°
                    ' turn places the four sparks at right angles, each 16 + radius px from the
                    ' center and centred vertically on it.
                    .RotateTransform(IIf(b = 0, 45 + Me.SparkRadius, 90))
                    .DrawImage(GrpPage.Bmp, New Size(16 + Me.SparkRadius, -Me.GrpPage.Center.Height))
                Next
                .ResetTransform()
            End With
        End If
    End Sub

    Public Sub CopyClipboard()
        If GrpPage.Bmp IsNot Nothing Then
            Clipboard.SetImage(GrpPage.Bmp)
        End If
    End Sub
End Class
