''' <summary>
''' Simulates a nose that breathes, absorbs pollen and sneezes. Behavior, called once per frame,
''' alternates inhaling and exhaling on countdowns and starts a sneeze when Absorbed reaches
''' Sneezelimit. It then steps a twelve-frame sneeze sequence that drives breathing, fires the
''' Cannon and triggers the ShockWave. Draw renders the shock wave, nostrils, held pollen and a
''' three-LED stress meter from the same state. Locate positions the two Pollen, the Cannon and the
''' ShockWave together, so it must be set before drawing.
''' </summary>
Public Class Nose
#Region " 定数定義 "
    Public Const Radius As Byte = 23
    Public Const Sneezelimit As Byte = 2
    Public Const StressLimit As Byte = 3

    Public Const WaveSpeedDown As Byte = 1
    Public Const DeepBreahtPrice As Byte = 150

    ''' <summary>
    ''' Nostril opening per sneeze frame, indexed by SneezeCounter(0) from 0 to 11. It widens from 1
    ''' to 4 over frames 4..7 and drops to -1 for frames 8..11, after the cannon fires.
    ''' </summary>
    Private Hole As Integer() = {
    1, 0, 1, 0, 1, 2, 3, 4,
    -1, -1, -1, -1}                             '孔の状態
#End Region '============================================================================================

#Region " 構成員 "
    Private myPollen As Pollen() = New Pollen(1) {}
    Public myCannon As Cannon
    Public myShockWave As ShockWave

    Public Sub New()
        For i As Byte = 0 To 1 '花粉構成員オブジェクト生成 ======
            myPollen(i) = New Pollen()
        Next

        myCannon = New Cannon()                 '花粉砲
        myShockWave = New ShockWave()           '衝撃波
    End Sub
    Public Sub Initialize()
        Me.BreathStatus = BreathStatusNo.In     '鼻腔状態初期化
        Me.BreathCounter = 0

        Me.Absorbed = 0                         '吸気量初期値設定
        Me._SneezeFlag = False                  'くしゃみ状態均し
        Me.SneezeCounter(0) = 0                 'くしゃみカウンタ：コマ初期化
        Me.SneezeCounter(1) = 0                 'くしゃみカウンタ：コマ内初期化
        Me.Stress = 0                           'ストレス状態をリセット

        myCannon.Initialize()
        myShockWave.Initialize()
    End Sub
#End Region '============================================================================================

#Region " プロパティ "
    '座標
    Private _Locate As Point
    Public Property Locate() As Point
        Get
            Return Me._Locate
        End Get
        Set(ByVal value As Point)
            Me._Locate = value

            ' Unlike the Cannon's pollen, these get absolute positions, 10 px either side of the
            ' center.
            myPollen(0).Locate = Me._Locate + New Size(-10, 0)
            myPollen(1).Locate = Me._Locate + New Size(10, 0)

            'あとはみんな同じ場所
            myCannon.Locate = Me._Locate
            myShockWave.Locate = Me._Locate
        End Set
    End Property

    '呼吸状態
#Region " 状態 "
    Public Enum BreathStatusNo
        [Stop] = 0
        [In] = -1
        Out = 1
        '特殊呼吸状態
        Deep = -2
        Compulsion = -4
    End Enum
#End Region '----------------------------------------------------------------------------------------

    Private _BreathStatus As BreathStatusNo
    Public Property BreathStatus() As BreathStatusNo
        Get
            Return Me._BreathStatus
        End Get
        Set(ByVal value As BreathStatusNo)
            Me._BreathStatus = value

            ' Stop and Deep restart the breath countdown, and Deep also holds the cycle for 30
            ' frames through DeepBreathCounter.
            Select Case Me._BreathStatus
                Case BreathStatusNo.Stop
                    Me.BreathCounter = 0

                Case BreathStatusNo.Deep
                    Me.BreathCounter = 0
                    Me.DeepBreathCounter = 30
            End Select
        End Set
    End Property
    Private BreathCounter As Integer
    Private DeepBreathCounter As Integer

    '容器に残っている空気の量
    Private _Absorbed As Byte
    Public Property Absorbed() As Byte
        Get
            Return Me._Absorbed
        End Get
        Set(ByVal value As Byte)
            Me._Absorbed = value
        End Set
    End Property

    'くしゃみ発進フラグと抑制カウンタ
    Private _SneezeFlag As Boolean
    Public ReadOnly Property Sneezing()
        Get
            Return Me._SneezeFlag
        End Get
    End Property
    Private SneezeCounter As Byte() = New Byte(1) {}
    '====0:コマ番号, 1:コマ内カウンタ

    'ストレス値（くしゃみを連発させると溜まる）
    Private _Stress As Byte
    Public Property Stress() As Byte
        Get
            Return Me._Stress
        End Get
        Set(ByVal value As Byte)
            Me._Stress = value
        End Set
    End Property
#End Region '============================================================================================

    Public Sub Behavior()
        '呼吸状況判定
        '--------------------------------------------------
        If Me.DeepBreathCounter > 0 Then
            Me.DeepBreathCounter -= 1
        ElseIf Me.BreathCounter > 0 Then
            Me.BreathCounter -= 1
        ElseIf Not Me._SneezeFlag Then
            Select Case Me.BreathStatus
                Case BreathStatusNo.Stop, BreathStatusNo.Out
                    'インスペクション開始
                    Me.BreathStatus = BreathStatusNo.In
                    Me.BreathCounter = 60
                Case Else
                    'エクスペクション開始
                    Me.BreathStatus = BreathStatusNo.Out
                    Me.BreathCounter = 50
            End Select
        End If

        'くしゃみ発動？
        '--------------------------------------------------
        If Not Me._SneezeFlag AndAlso Me.Absorbed >= Nose.Sneezelimit Then
            '自然発生
            Me._SneezeFlag = True
        End If

        'くしゃみ中？
        '--------------------------------------------------
        If Me._SneezeFlag Then
            '前処理
            Me.SneezeCounter(1) = (Me.SneezeCounter(1) + 1) Mod 4
            ' The sneeze advances one frame every fourth call, so a full pass from frame 0 back to
            ' 0 takes 48 calls.
            If Me.SneezeCounter(1) = 0 Then
                '次のコマへ
                Me.SneezeCounter(0) = (Me.SneezeCounter(0) + 1) Mod 12

                Select Case Me.SneezeCounter(0)
                    Case 8 '花粉砲発動
                        ' Firing costs two units of Absorbed.
                        Me.Absorbed -= Cannon.PowerLost
                        Me.myCannon.Shot()

                    Case 10
                        '衝撃波
                        Me.myShockWave.Occur(IIf(Me.Stress < 1, ShockWave.SpeedLevel.Hi, ShockWave.SpeedLevel.Middle))

                    ' A sneeze repeats if more than one unit is still absorbed. It jumps to frame
                    ' 3, skipping two breath frames, and adds one Stress; otherwise the sneeze
                    ' ends and Stress returns to 0.
                    Case 0 '初期タイミング
                        If Me.Absorbed > 1 Then
                            'くしゃみ発動！
                            Me.SneezeCounter(0) = 3
                            Me.Stress += 1
                        Else
                            'くしゃみ回避
                            Me._SneezeFlag = False
                            Me.Stress = 0
                        End If

                    Case 1 To 7 '呼吸制御
                        ' Only frames 5..7 have Hole values above 1, so frames 1..4 stop breathing
                        ' and 5..7 inhale.
                        If Me.Hole(Me.SneezeCounter(0)) > 1 Then
                            'ウェーブ
                            Me.BreathStatus = BreathStatusNo.In
                        Else
                            '呼吸停止
                            Me.BreathStatus = BreathStatusNo.Stop
                        End If

                End Select
            End If
        End If

        '波紋
        '--------------------------------------------------
        Me.myShockWave.Behavior()
    End Sub

#Region " 描画 "
    Public Sub Draw(ByVal Grp As Graphics)
        With Grp

            '波紋
            '--------------------------------------------------
            myShockWave.Draw(Grp)

            '呼吸：インスペクション（セパレータ鮮明化）
            '--------------------------------------------------
            If Me.BreathStatus = BreathStatusNo.Deep Then
                ' The ring is sized from Radius + DeepBreathCounter, 53 when the breath starts,
                ' shrinking toward 23 as the counter runs down.
                Dim myOuterEdge As Rectangle = GameCommon.GraphicMethodEx.convCircle(Me.Locate, Nose.Radius + Me.DeepBreathCounter, 1)
                Using EdgePen As New Pen(Color.LightSkyBlue, 3)
                    .DrawEllipse(EdgePen, myOuterEdge)      '分離縁
                End Using
                .DrawEllipse(Pens.SkyBlue, myOuterEdge)            '分離縁
            End If

            'くしゃみ：外枠の作成
            '--------------------------------------------------
            Dim MaxPoint As Byte
            Dim CurrentHole As Integer = Me.Hole(Me.SneezeCounter(0))
            '孔の状態に合わせて外枠を作成
            MaxPoint = CByte(Nose.Radius + CurrentHole)
            Dim Percentage As Byte = Nose.Radius
            Dim PercentN As Single = CSng(Percentage / MaxPoint)
            Dim OuterEdge As RectangleF
            OuterEdge = GameCommon.GraphicMethodEx.convCircle(Me.Locate.X, Me.Locate.Y, MaxPoint, PercentN)
            .FillEllipse(Brushes.Black, OuterEdge)

            '花粉
            '--------------------------------------------------
            For i As Byte = 1 To IIf(Me._Absorbed < Nose.Sneezelimit, Me._Absorbed, Nose.Sneezelimit)
                Me.myPollen(i - 1).Draw(Grp)
            Next

            'くしゃみ
            '--------------------------------------------------
            Dim SepPath As Drawing2D.GraphicsPath
            Dim SepPart1, SepPart2 As RectangleF
            '縁

            MaxPoint = 8 + CurrentHole              '視覚効果
            Percentage = 14                         '鮮明度
            PercentN = CSng(Percentage / MaxPoint)
            ' Nostrils sit 10 + Hole px either side of center; the copy is offset by twice that
            ' distance to mirror it. Hole 4 puts them 14 px out with PercentN 14/12 ≈ 1.17.
            SepPart1 = GameCommon.GraphicMethodEx.convCircle(Me.Locate.X - (10 + CurrentHole), Me.Locate.Y, Percentage, PercentN)
            SepPart2 = SepPart1
            SepPart2.Offset((10 + CurrentHole) * 2, 0)

            ' The path keeps the default alternate fill, so the nostrils inside the outline stay
            ' unfilled and the black disc and pollen drawn earlier show through. That is why those
            ' are drawn before this path.
            SepPath = New Drawing2D.GraphicsPath
            With SepPath
                .AddEllipse(OuterEdge)
                .AddEllipse(SepPart1)
                .AddEllipse(SepPart2)
            End With

            '鼻腔の描画
            .FillPath(Brushes.Cornsilk, SepPath)
            .DrawEllipse(Pens.BlanchedAlmond, OuterEdge)
            .DrawEllipse(Pens.Bisque, SepPart1)
            .DrawEllipse(Pens.Bisque, SepPart2)
            SepPath.Dispose()

            For i As Byte = 0 To 2
                ' Three 15×15 LEDs, 17 px apart, starting 25 px left of center and 32 px below it,
                ' coloured blue, yellow and red.
                Dim myLED As New Rectangle(Me.Locate.X - Int(51 / 2) + 17 * i, Me.Locate.Y + 32, 15, 15)
                Dim LEDColor, LEDShadowColor As Color
                Select Case i
                    Case 2
                        LEDColor = Color.FromArgb(255, 170, 0, 0)
                    Case 1
                        LEDColor = Color.FromArgb(255, 170, 170, 0)
                    Case Else
                        LEDColor = Color.FromArgb(255, 0, 0, 170)
                End Select
                ' LED i lights when i < Stress, with each channel scaled by 1.5 (170 becomes 255);
                ' Stress 2 lights blue and yellow.
                If i < Stress Then
                    LEDShadowColor = Color.FromArgb(LEDColor.A, LEDColor.R * 1.5, LEDColor.G * 1.5, LEDColor.B * 1.5)
                Else
                    LEDShadowColor = Color.Black
                End If
                Using LEDBrush As New SolidBrush(LEDShadowColor), LEDPen As New Pen(LEDColor)
                    .FillRectangle(LEDBrush, myLED)
                    .DrawRectangle(LEDPen, myLED)
                End Using
            Next

            'デバッグ表示
            If SystemParameter.DebagMode Then
                .DrawString(_Absorbed.ToString, FormMain.Font, Brushes.DarkGray, Me.Locate + New Size(Radius, Radius))
            End If

            '----------------------------------------------------------------
        End With
    End Sub

    Public Sub CopyClipboard()
        ' Draws at (23,23) into a 47×47 bitmap so the nose fits. Restoring Locate afterward also
        ' moves the pollen, cannon and shock wave back.
        Dim SavePoint As Point = Me.Locate
        Me.Locate = New Point(Radius, Radius)

        Dim GrpPage As New GameCommon.GraphicUnit(Radius * 2 + 1, Radius * 2 + 1)
        Me.Draw(GrpPage.Grp)
        Clipboard.SetImage(GrpPage.Bmp)

        Me.Locate = SavePoint

    End Sub
    '----------------------------------------------------------------------------------------------------

#End Region '============================================================================================

End Class
