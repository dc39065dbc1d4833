''' <summary>
''' Models a rechargeable energy meter. Power holds the charge, clamped between zero and
''' FullChargeMeter, and Draw renders it as slanted gauge bars inside a frame bitmap that the
''' constructor builds once. When Power reaches zero, the setter switches Status to Out. Repeated
''' Behavior calls then drop the meter off the screen, slide a replacement in from the left and,
''' once it reaches home, refill it through Initialize. Initialize must run before Behavior, because
''' it records the home position that the Ready phase steers toward.
''' </summary>
Public Class Battery
#Region " 定数 "
    Public Const OneMeter As Integer = 360                  '１メーター相当の電気量
    Public Const GaugeCount As Byte = 3                     '目盛り数
    Public Const BatteryCount As Byte = 1                   '電池数
    ''' <summary>
    ''' Total charge is 360 × 3 × 1 = 1080, so each gauge bar stands for 360 units.
    ''' </summary>
    Public Const FullChargeMeter As Integer = OneMeter * GaugeCount * BatteryCount  'フル・チャージ
    Public Const UnitPrice As Byte = 100                    '購入単位
#End Region '============================================================================================

#Region " グラフィック定義 "
    ''' <summary>
    ''' Builds the 64×32 frame once. Two open brackets, the left one with a nub between y 12 and 19,
    ''' are joined into one outline that is filled and edged in translucent black, and then the
    ''' brackets alone are redrawn in white as a highlight.
    ''' </summary>
    Private Sub MakeGraphic()
        GrpPage = New GameCommon.GraphicUnit(64, 32)    'グラフィックの設置
        With GrpPage.Grp
            '枠
            Dim myPath(2) As Drawing2D.GraphicsPath
            myPath(0) = New Drawing2D.GraphicsPath
            With myPath(0)
                .AddLines(New Point() {
                    New Point(5, 31),
                    New Point(3, 31),
                    New Point(3, 19),
                    New Point(0, 19),
                    New Point(0, 12),
                    New Point(3, 12),
                    New Point(3, 0),
                    New Point(9, 0)})
            End With
            myPath(1) = New Drawing2D.GraphicsPath
            With myPath(1)
                .AddLines(New Point() {
                    New Point(60, 0),
                    New Point(62, 0),
                    New Point(62, 31),
                    New Point(56, 31)})
            End With
            myPath(2) = New Drawing2D.GraphicsPath
            With myPath(2)
                .AddPath(myPath(0), False)
                ' Passing True connects this bracket to the end of the first one, so CloseFigure
                ' yields a single closed shape for the fill.
                .AddPath(myPath(1), True)
                .CloseFigure()
            End With
            .FillPath(New SolidBrush(Color.FromArgb(176, Color.Black)), myPath(2)) '枠下地
            .DrawPath(New Pen(Color.FromArgb(176, Color.Black)), myPath(2))     '枠線
            .DrawPath(Pens.White, myPath(0))                                    '枠(ハイライト)
            .DrawPath(Pens.White, myPath(1))                                    '枠(ハイライト)

        End With
    End Sub
#End Region '============================================================================================

    Private GrpPage As GameCommon.GraphicUnit   'グラフィックバッファ

    Public Sub New()
        MakeGraphic()
    End Sub

#Region " 状態 "
    Public Enum StatusNo As Byte
        Out = 0
        Ready
        Ok
    End Enum

    Private _Status As StatusNo
#End Region '============================================================================================

#Region " 座標 "
    Private _Locate As Point                    '座標
    Private Position As Point                   '定位置
    Private MoveValue As Size                   '移動量
#End Region '============================================================================================

#Region " 残量 "
    Private _Power As Integer
    Public Property Status() As StatusNo
        Get
            Return Me._Status
        End Get
        Set(ByVal value As StatusNo)
            Me._Status = value
        End Set
    End Property
    Public Property Locate() As Point
        Get
            Return Me._Locate
        End Get
        Set(ByVal value As Point)
            Me._Locate = value
        End Set
    End Property
    Public Property Power() As Integer
        Get
            Return Me._Power
        End Get
        Set(ByVal value As Integer)
            ' Any assignment is clamped into 0..1080. Reaching zero forces Out, but a positive
            ' value never restores Ok; only Initialize does that.
            Me._Power = value
            If Me._Power > Battery.FullChargeMeter Then
                '許容限界値
                Me._Power = Battery.FullChargeMeter
            ElseIf Me._Power < 0 Then
                '電気切れ
                Me._Power = 0
            End If
            If Me._Power = 0 Then
                Me.Status = StatusNo.Out    'からっぽになったら終了
            End If
        End Set
    End Property
#End Region '============================================================================================

    ''' <summary>
    ''' Puts a full battery at its home position.
    ''' </summary>
    Public Sub Initialize(ByVal DefaultPosition As Point)
        Position = DefaultPosition              '定位置設定
        ' MoveValue is cleared so that a later fall in the Out state starts at rest.
        Me._Locate = Position : MoveValue = Size.Empty : Power = FullChargeMeter
        Status = StatusNo.Ok                '初期状態設定
    End Sub

    Public Sub Behavior()
        Select Case Status
            Case StatusNo.Out
                ' The position moves by the current speed before the speed rises by 1, so after n
                ' frames the drop is n(n-1)/2 pixels (45 after 10 frames) until Y reaches the
                ' screen height.
                Me._Locate += MoveValue
                If Locate.Y < FormMain.picScreen.Height Then
                    MoveValue += New Size(0, 1)
                Else
                    ' A new battery enters from the left edge, level with the home position.
                    Me._Locate = New Point(-GrpPage.Bmp.Width, Position.Y) : MoveValue = New Size(4, 0)
                    Status = StatusNo.Ready
                End If
            ' Ready: the new battery slides right and, once X reaches the home position, stands
            ' there full and turns Ok.
            Case StatusNo.Ready
                Me._Locate += MoveValue
                ' Starting at x = -64 and moving 4 per frame, a home X of 100 is reached after 41
                ' frames. Initialize then snaps the battery to the exact position, so any
                ' overshoot is discarded.
                If Locate.X >= Position.X Then
                    Initialize(Position)
                End If
        End Select
    End Sub

    Public Sub Draw(ByVal Grp As Graphics)

        '充電マーク用
        Static Counter As Byte = 0

        ' One slanted parallelogram per gauge, each 16 px apart. The first spans (8,31), (12,0),
        ' (25,0) and (21,31).
        Dim myPath(BatteryCount * GaugeCount - 1) As Drawing2D.GraphicsPath
        Dim OffsetWidth As Byte = 16
        For i As Byte = 0 To myPath.Length - 1 '=================================
            myPath(i) = New Drawing2D.GraphicsPath
            With myPath(i)
                .AddPolygon(New Point() {
                    New Point(8 + OffsetWidth * i, 31),
                    New Point(8 + OffsetWidth * i + 4, 0),
                    New Point(8 + OffsetWidth * i + 4 + OffsetWidth - 3, 0),
                    New Point(8 + OffsetWidth * i + OffsetWidth - 3, 31)})
            End With
        Next '===================================================================

        With Grp
            .TranslateTransform(Locate.X, Locate.Y)     '配置
            For i As Byte = 0 To BatteryCount - 1 '========================================================
                .DrawImage(GrpPage.Bmp, 0, 0)                   '枠描画

                ' Charge left for battery i, in gauge units. Power 800 gives 2.22, so bars 0 and 1
                ' are full and bar 2 is the partial one.
                Dim Count As Single = (Power - (i * GaugeCount * OneMeter)) / OneMeter
                For j As Byte = 0 To GaugeCount - 1 '===============================================
                    If j < Int(Count) Then
                        .FillPath(Brushes.Yellow, myPath(j))
                        .DrawPath(Pens.BlueViolet, myPath(j))
                    ElseIf j < Count Then
                        ' A partial bar under half full blinks: Counter cycles 0..19 and the bar
                        ' is filled while Counter is below 10. At half or more, Counter is held at
                        ' 0 and the bar stays lit, so Power 900 (2.5) shows three solid bars.
                        If Count - Int(Count) < 0.5 Then
                            Counter = (Counter + 1) Mod 20
                        Else
                            Counter = 0
                        End If
                        If Counter < 10 Then
                            .FillPath(Brushes.Yellow, myPath(j))
                        End If
                        .DrawPath(Pens.BlueViolet, myPath(j))
                    Else
                        .DrawPath(Pens.DarkBlue, myPath(j))
                    End If
                Next '===============================================================================
                ' Shifts the origin by one frame width so that a further battery is drawn to the
                ' right of this one.
                .TranslateTransform(GrpPage.Bmp.Width, 0)                      '座標を移動
            Next '==================================================================================
            If SystemParameter.DebagMode Then       'デバッグ表示
                .DrawString(String.Format("{0}" & vbCrLf & "({1})", Me.Power, Me.Power / OneMeter),
                    FormMain.Font, Brushes.DarkGray, 0, 0)
            End If
            ' Clears every transform on Grp, including any that the caller set.
            .ResetTransform()
        End With
        For Each GaugePath As Drawing2D.GraphicsPath In myPath : GaugePath.Dispose() : Next
    End Sub

    ''' <summary>
    ''' Copies only the empty frame bitmap, not the gauges that Draw adds.
    ''' </summary>
    Public Sub CopyClipboard()
        If GrpPage.Bmp IsNot Nothing Then
            Clipboard.SetImage(GrpPage.Bmp)
        End If
    End Sub
End Class
