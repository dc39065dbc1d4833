' Runs the game screen of the main form. Load shapes the borderless window, builds the field
' objects and reads the ranking file. A left click on the title starts a one-shot timer whose tick
' runs PlayInit, the blocking frame loop in GameMain and then Result, one after the other. Status
' is the state shared by every part: key, mouse and timer handlers set it, GameMain keeps looping
' while it is Start1 to Play, and picScreen_Paint picks what to draw from it. Every on-screen text
' is a page registered by key in PmlSetup and printed through myPML.Run scripts, so PmlSetup has
' to run before the first paint.
Option Explicit On
Imports Pollen.PML
Imports Pollen.GameCommon
Imports System.Drawing.Drawing2D

Partial Public Class FormMain
    ''' <summary>
    ''' Besides pacing the loop, this sets the arm turn per frame in GameMain: 60 \ 30 = 2 per frame
    ''' while a button is held.
    ''' </summary>
    Public Const FrameRate As Byte = 30 'FPS

    ''' <summary>
    ''' Integer division gives 319, so the picture's client area is sized to 319 * 2 + 1 = 639
    ''' pixels square, with the centre pixel in the middle.
    ''' </summary>
    Public Const FieldRadius As Integer = 639 \ 2 'フィールドの半径 pixel

    Private Const ArmSpeed As Byte = 2        'アームの回転スピード
    Private Const StartPollen As Byte = 6     '最初から浮かんでいる花粉の数
    Private Const BonusBase As Byte = 50      'ボーナスの基本点数
    ''' <summary>
    ''' Also fixes the pop-up fade: DrawPlay sets alpha to 8 * counter - 1, so a fresh counter of 32
    ''' gives 255 and the last frame gives 7. PlayInit also subtracts it when sizing the field
    ''' gradient.
    ''' </summary>
    Private Const PopUpTime As Byte = 32      'ポップの生存時間 frame
    ''' <summary>
    ''' A pop-up rises this far for each frame it has been counting down: at counter 1 it sits (32 -
    ''' 1) * 4 = 124 pixels above its starting height.
    ''' </summary>
    Private Const PopUpSpeed As Byte = 4      'ポップの上昇速度 pixel/frame

    ''' <summary>
    ''' Only its length (16) is used. DrawTitle puts that many spaces into each ranking line as the
    ''' gap where the separate Name page is drawn.
    ''' </summary>
    Private Const NameArea As String = "XXXXXXXXXXXXXXXX"
#If DEBUG Then
    ''' <summary>
    ''' Debug builds read and write their own file, so test scores stay out of the normal ranking.
    ''' </summary>
    Private Const FileName As String = "Save(Debug).dat"
#Else
    Private Const FileName As String = "Save.dat"
#End If

    '
    'メンバー
    '
    Private myTree(7) As Tree                       '木 
    Private myPollen As List(Of PollenFloat)      '花粉
    Private myNose As Nose                          '鼻
    Private myMHT As MHT                            'ArmとNetとBatteryの集合
    Private myBuzzer As Buzzer
    Private myPML As Notebook                       '新兵器！ Magic Notebook
    Private myFRC As FrameRateController            'フレームレート制御
    Private myRipple As RippleBar                   '一定の間隔で波打つバー
    Private grpScreen As GraphicUnit                'picScreen.Imageと同じサイズのCanvas

    Private Status As StatusNo                      'ゲーム状態
    ''' <summary>
    ''' Deactivate leaves this False during InputName, so the name dialog taking focus does not dim
    ''' the screen.
    ''' </summary>
    Private UnActive As Boolean                     'UnActive = true:ゲームウィンドウはアクティブじゃない
    Private Pause As Boolean                        'Pouse中である

    Private Mouse As MouseParameter                 'マウスの状態

    ''' <summary>
    ''' Falls by MHT.LeasePrice each Play frame, so it is both the score and the time left. After a
    ''' clear, Result overwrites it with the take-home total that RankingRegestration stores.
    ''' </summary>
    Private Price As Integer                        'ゲーム中の売上金（残り時間）
    ''' <summary>
    ''' Index 0 is the deep-breath pop-up and index 1 the battery-exchange pop-up. DrawPlay counts
    ''' them down, so they fade once per paint.
    ''' </summary>
    Private PopUpCounter(1) As Byte                 'ポップの生存時間 frame
    ''' <summary>
    ''' Set to 0 when the battery runs empty. Result and the on-screen text read GetHigh for the
    ''' bonus, not the current Value.
    ''' </summary>
    Private EcoBonus As ReachInteger                'ecoボーナス（バッテリーを有効に使って何回電気が作れたか）
    Private Ranking As New List(Of Ranker)          'ランキング
    Private RankingChanged As Boolean               'ランキングは変更されたか？
    ''' <summary>
    ''' The index where the new score would be inserted. Any value equal to Ranking.Count means no
    ''' entry, and RankingRegestration then asks nothing.
    ''' </summary>
    Private RankIn As Byte                          'ランキング Nth ！！
    ''' <summary>
    ''' Written as the last, tab-free line of the save file and offered as the default name in the
    ''' name dialog.
    ''' </summary>
    Private LastName As String                      '前回最後のNAME
    ''' <summary>
    ''' Ctrl+Q clears this, so that close skips DataSave.
    ''' </summary>
    Private SavePermission As Boolean = True        'セーブの許可

    ''' <summary>
    ''' Exists only while Status is Preview, or briefly while copying a pollen image to the
    ''' clipboard.
    ''' </summary>
    Private pvPollen As Pollen                      'プレビューで使う花粉

    ''' <summary>
    ''' Holds the last wheel delta seen in play; it is shown only in the debug mouse text.
    ''' </summary>
    Private WheelTest As Integer

    ''' <summary>
    ''' One line of the save file, written as score, a tab, then the name.
    ''' </summary>
    Private Structure Ranker
        Public Name As String
        Public Score As Integer
    End Structure

    ''' <summary>
    ''' The game loop runs only for values 0 to 3. Result picks its message with Status - GameOver1,
    ''' so GameOver1 to GameOver3 must stay consecutive and in this order.
    ''' </summary>
    Private Enum StatusNo As Byte
        Start1 = 0  'ｿﾚｲｯ!!
        Start2 = 1  'キー操作ダメ
        Start3 = 2  'キー操作ダメ
        Play = 3    '花粉に対するOKなGame中
        Title = 4   'タイトル
        GameClear
        GameOver1   '赤字
        GameOver2   '花粉に覆われた
        GameOver3   'アナフィラキシーショック
        Result      '決着がついた
        ReturnTitle '決着がついてから数秒後クリックしてない時
        InputName   'ランキングに入るならNAMEを聞く
        Quit        '終了
        Preview     'チェック用
    End Enum

    '風
    Private Enum WindStatusNo As Integer
        ''' <summary>
        ''' The value is used as a sign: GameMain multiplies it into the wind strength, so Left
        ''' pushes one way and Right the other.
        ''' </summary>
        Left = -1   '左側から
        Right = 1   '右側から
    End Enum

    ' ***********************************************************************************
    '　処理
    ' ***********************************************************************************

    '初期設定
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'winodws画面調整
        Dim NeedSize As New Size(FieldRadius * 2 + 1, FieldRadius * 2 + 1)
        ' Grows the form by the gap between the picture's client size and the needed size, so the
        ' picture ends up exactly 639 x 639 whatever the border sizes are.
        Me.Width = Me.Width + (NeedSize.Width - picScreen.ClientSize.Width)
        Me.Height = Me.Height + (NeedSize.Height - picScreen.ClientSize.Height)
        Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) \ 2
        Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) \ 2
        ' The clipping figure runs along the top and right edges, then two 45-degree arcs of
        ' 256-pixel circles cut across the lower left; the figure closes back to the origin and
        ' everything outside it is clipped from the window.
        Dim FormPath As New GraphicsPath
        With FormPath
            .AddLines(New Point() {New Point(0, 0), New Point(ClientSize.Width, 0), New Point(ClientSize.Width, ClientSize.Height)})
            .AddArc(NeedSize.Width \ 2 - 255, NeedSize.Height - 256, 256, 256, 90.0!, 45.0!)
            .AddArc(0, NeedSize.Height \ 2, 256, 256, 135.0!, 45.0!)
        End With
        Me.Region = New Region(FormPath)
        ' Only debug mode shows the button that opens the developer menu (screenshots and sprite
        ' copies).
        If SystemParameter.DebagMode Then btnMenu.Visible = True

        'Gameデータのセットアップ
        grpScreen = New GraphicUnit(picScreen)    'ゲーム画面

        '木を生やす
        For I As Byte = 0 To UBound(myTree)
            myTree(I) = New Tree
        Next
        myPollen = New List(Of PollenFloat)  '浮かんでいる花粉
        myNose = New Nose                                    '鼻
        myMHT = New MHT                                      'アームとネットとバッテリー
        myBuzzer = New Buzzer                                '警報
        myPML = New Notebook                                 'ノート
        ' Registers the text pages; any Run script naming a key not added here has nothing to
        ' print.
        PmlSetup()
        Mouse = New MouseParameter
        DataLoad()
    End Sub

    Private Sub FormMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The title screen is entered only once the form is visible; until then Status still holds
        ' its default value.
        Status = StatusNo.Title
        UnActive = False
        Pause = False
    End Sub

    Private Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Masking with Integer.MaxValue keeps the tick count non-negative even after TickCount
        ' wraps, so the 3-second difference below stays meaningful.
        Dim Tick As Integer = Environment.TickCount And Integer.MaxValue
        Status = StatusNo.Quit
        Pause = False
        'グラフィックを消去して終了
        grpScreen.Grp.Clear(Color.Transparent)
        picScreen.Refresh()
        ' Saving happens before the wait, so it has already run even if the close is then
        ' cancelled.
        If SavePermission Then DataSave()
        ' The close is held for 3 seconds while the Quit text is shown. Esc in that time makes
        ' KeyUp set Status to Title, and this loop then cancels the close.
        Do While Math.Abs((Environment.TickCount And Integer.MaxValue) - Tick) < 3000
            Call FrameRateController.Pause(10)
            If Status <> StatusNo.Quit Then
                e.Cancel = True
                Exit Do
            End If
        Loop
    End Sub

    Private Sub FormMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        UnActive = False
        picTitleBar.Refresh()
        picScreen.Refresh()
    End Sub

    Private Sub FormMain_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' The name dialog shown in InputName takes focus; without this check the game would mark
        ' itself inactive behind it.
        If Status <> StatusNo.InputName Then
            UnActive = True
            picTitleBar.Refresh()
            picScreen.Refresh()
        End If
    End Sub

    'FormMain_KeyUp
    Private Sub FormMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' While the window is closing, only Esc is taken (it cancels the close).
        If Status = StatusNo.Quit AndAlso e.KeyCode <> Keys.Escape Then Exit Sub
        Select Case e.KeyCode
            ' From the title, Esc quits. From any other state, including Quit during the close
            ' wait, it returns to Title. In play, that ends the GameMain loop, and Result then
            ' takes its Case Else path.
            Case Keys.Escape    'Pause
                Select Case Status
                    Case StatusNo.Title
                        Status = StatusNo.Quit
                    Case Else
                        Status = StatusNo.Title
                End Select
            ' Ctrl+Q quits without saving the ranking.
            Case Keys.Q         'Quit
                If e.Control Then
                    SavePermission = False
                    Status = StatusNo.Quit
                End If
            ' Only the states that GameMain loops in can be paused; the loop skips whole frames
            ' while Pause is set.
            Case Keys.F1             'アクティブ時 一時停止
                Select Case Status
                    Case StatusNo.Start2, StatusNo.Start3, StatusNo.Play
                        Pause = Not Pause
                        picScreen.Refresh()
                End Select
            Case Keys.F2             'タイトル時 プレビュー画面
                Select Case Status
                    Case StatusNo.Title
                        Status = StatusNo.Preview
                    Case StatusNo.Preview
                        Status = StatusNo.Title
                End Select
            ' This clears only the list in memory.
            Case Keys.F3             'タイトル時 リセット
                Select Case Status
                    Case StatusNo.Title
                        Call RankingClear()
                End Select
        End Select

        'Status=
        Select Case Status
            Case StatusNo.Title
                ' Leaving the preview drops its pollen and wipes the canvas that SetupPreview drew
                ' on.
                If pvPollen IsNot Nothing Then pvPollen = Nothing
                grpScreen.Grp.Clear(Color.Transparent)
                picScreen.Refresh()
                Beep()
            Case StatusNo.Preview
                pvPollen = New Pollen
                SetupPreview()
                picScreen.Refresh()
                Beep()
            ' Close raises FormClosing, which shows the Quit text and waits for a possible Esc.
            Case StatusNo.Quit
                Me.Close()
        End Select
    End Sub

    Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click, tsmQuit.Click
        Me.Close()
    End Sub

    Private Sub btnSmall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSmall.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub btnMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu.Click
        ' The sender is late-bound here; the menu opens at the centre of the button.
        ContextMenuStrip1.Show(sender, sender.width \ 2, sender.height \ 2)
    End Sub

    ''' <summary>
    ''' Works with MouseUp: the press moves Result to ReturnTitle and the release then registers the
    ''' name, so one full click does both, while a release alone in Result does nothing.
    ''' </summary>
    Private Sub picScreen_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScreen.MouseDown
        Select Case Status
            Case StatusNo.Result
                Status = StatusNo.ReturnTitle
        End Select
    End Sub

    Private Sub picScreen_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picScreen.MouseUp
        Select Case Status
            Case StatusNo.Title     '[Start]
                If (e.Button And Windows.Forms.MouseButtons.Right) = Windows.Forms.MouseButtons.Right Then
                    Me.Close()
                Else
                    ' The game is not started here; the timer's tick starts it, so this handler
                    ' returns and the Start text can be painted first.
                    Status = StatusNo.Start1
                    tmrStarter.Enabled = True
                    picScreen.Refresh()
                End If
            Case StatusNo.ReturnTitle   'Resultで[Close]
                ' Status is InputName only while the registration dialog is open, which keeps
                ' Deactivate from dimming the screen.
                Status = StatusNo.InputName
                RankingRegestration()
                Status = StatusNo.Title
                picScreen.Refresh()
        End Select
    End Sub

    Private Sub FormMain_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' Stored only; GameMain reads it during Play and resets it to 0.
        Mouse.Wheel = e.Delta
    End Sub

    Private Sub tsmSShotForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmSShotForm.Click
        ' Lets the menu close and the form repaint before the screen copy, so the menu is not in
        ' the shot.
        Application.DoEvents()
        Dim ShotBmp As New Bitmap(Me.Width, Me.Height)
        Dim ShotGrp As Graphics = Graphics.FromImage(ShotBmp)
        With ShotGrp
            .CopyFromScreen(New Point(Me.Left, Me.Top), New Point(0, 0), Me.Size)
        End With
        Clipboard.SetImage(ShotBmp)
        ShotGrp.Dispose()
    End Sub

    Private Sub tsmSShotMainGrp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmSShotMainScreen.Click
        Clipboard.SetImage(picScreen.Image)
    End Sub

    Private Sub tsmCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmCopyTree.Click, _
                                                                                                     tsmCopyPollen.Click, _
                                                                                                     tsmCopyNose.Click, _
                                                                                                     tsmCopyNet.Click, _
                                                                                                     tsmCopyBattery.Click, _
                                                                                                     tsmCopySpark.Click
        ' Matches the late-bound Name of the clicked menu item, so renaming an item in the
        ' designer would silently break this.
        Select Case sender.name
            Case "tsmCopyTree"
                myTree(0).CopyClipboard()
            Case "tsmCopyPollen"
                If pvPollen Is Nothing Then pvPollen = New Pollen
                pvPollen.CopyClipboard()
                pvPollen = Nothing
            Case "tsmCopyNose"
                myNose.CopyClipboard()
            Case "tsmCopyNet"
                myMHT.myNet.CopyClipboard()
            Case "tsmCopyBattery"
                myMHT.myBattery.CopyClipboard()
            Case "tsmCopySpark"
                myMHT.myNet.myGenerator.CopyClipboard()
        End Select
    End Sub

    '開発用 （本番時は非表示）
    Private Sub SetupPreview()
        ' Draws the static background of the preview onto the canvas bitmap. DrawPreview then
        ' draws the sprites on top during each paint.
        Dim rectField As RectangleF
        With grpScreen
            rectField = GraphicMethodEx.convCircle(.Center.Width, .Center.Height, FieldRadius, 1.0!)
            .Grp.FillEllipse(Brushes.SaddleBrown, rectField)
            .Grp.DrawEllipse(Pens.SaddleBrown, rectField)
            .Bmp.SetPixel(.Center.Width, .Center.Height, Color.Red)
            .Grp.DrawEllipse(Pens.Blue, GraphicMethodEx.convCircle(.Center.Width, .Center.Height, 20, 1.25F))
            .Grp.DrawEllipse(Pens.Red, GraphicMethodEx.convCircle(.Center.Width, .Center.Height, 16, 0.75F))
            myPML.Run(.Grp, "PRINT=Preview:")
        End With
    End Sub

    Private Sub tmrStarter_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrStarter.Tick
        ' One-shot: the timer turns itself off. If Esc has already moved Status away from Start1,
        ' no game starts.
        sender.Enabled = False
        If Status = StatusNo.Start1 Then
            Status = StatusNo.Start2
            ' These three calls block the UI thread until GameMain's loop ends; the screen is kept
            ' alive by the repaints and waits inside the loop.
            Call PlayInit()
            Call GameMain()
            Call Result()
            ' A close during the game ends the program here: the game loop's DoEvents took the message
            ' that was to end the message loop.
            If Me.IsDisposed Then End
        End If
    End Sub

    Private Sub PlayInit()
        RandomGenerator.Random = New Random
        ' Sets how many one-pixel rings the field gradient uses: 319 minus the reaches of all
        ' three arms, the last arm's half width, 32 and 4.
        Dim Divisions As Integer = FieldRadius - myMHT.myArm(0).Reach - myMHT.myArm(1).Reach - myMHT.myArm(2).Reach - myMHT.myArm(2).HalfWidth - PopUpTime - PopUpSpeed
        With grpScreen
            Dim rectArea As RectangleF = GraphicMethodEx.convCircle(.Center.Width, .Center.Height, FieldRadius, 1.0!)
            'back color of the field
            Dim BColor As Color = Color.SaddleBrown
            ' Each ring darkens every colour channel by channel / (2 * Divisions). The outermost
            ' ring (I = Divisions) is therefore half the base colour, and the colour brightens to
            ' the full base colour at I = 0.
            Dim step_rgb() As Single = New Single() {BColor.R / (Divisions * 2), BColor.G / (Divisions * 2), BColor.B / (Divisions * 2)}
            With .Grp     'Canvasに書き込む時
                .SmoothingMode = SmoothingMode.AntiAlias
                For I As Integer = Divisions To 0 Step -1
                    Dim MidColor As Color = Color.FromArgb(BColor.R - (step_rgb(0) * I), BColor.G - (step_rgb(1) * I), BColor.B - (step_rgb(2) * I))
                    Using RingBrush As New SolidBrush(MidColor), RingPen As New Pen(MidColor)
                        .FillEllipse(RingBrush, rectArea)
                        .DrawEllipse(RingPen, rectArea)
                    End Using
                    ' Each ring shrinks the rectangle by one pixel on every side. After the loop
                    ' it has shrunk by Divisions + 1 pixels, and the dashed circle below marks
                    ' that inner edge.
                    rectArea.Inflate(-1.0!, -1.0!)
                Next
                Using DashPen As New Pen(Color.Khaki) With {.DashPattern = {8.0!, 4.0!}}
                    .DrawEllipse(DashPen, rectArea)
                End Using
                .SmoothingMode = SmoothingMode.Default
            End With
        End With
        ' Prints the fixed labels straight onto the canvas once per game; the changing numbers are
        ' drawn each frame by DrawPlay.
        myPML.Run(grpScreen.Grp, "REM=花粉:PRINT=Pollen1:SCALE=,2:PRINT=Pollen2:RESET: REM=タイム:PRINT=Score1:")
        '鼻
        With myNose
            .Locate = CType(grpScreen.Center, Point)
            .Initialize()
        End With
        With myMHT
            '腕
            For I As Integer = 0 To 2
                .myArm(I).Angle = 0
            Next
            .Position = myNose.Locate
            ' Angles are first zeroed and then turned by MoveAngle one arm at a time, because
            ' MoveAngle works on the arm chosen by ActiveArm.
            .ActiveArm = 0      : .MoveAngle(270, False)
            .ActiveArm = 1      : .MoveAngle(180, False)
            .ActiveArm = 2      : .MoveAngle(180, False)
            ' With -1, no arm is selected during the start states; the Start3 to Play change
            ' selects arm 0.
            .ActiveArm = -1
            '枠
            .myNet.myGenerator.Initialize()
            .myBattery.Initialize(New Point(4, 4))
        End With
        '木
        Dim PointIndex() As Integer = New Integer(7) {}                                    '木の角度とインデックスの関係 
        For I As Integer = 0 To UBound(PointIndex)
            PointIndex(I) = 45 * I
        Next
        For I As Integer = 0 To UBound(PointIndex) '木の角度とインデックスの関係をランダムに入れ替える
            Call MathEx.Swap(PointIndex(I), PointIndex(RandomGenerator.Random.Next(PointIndex.Length)))
        Next
        For I As Integer = 0 To UBound(myTree)
            With myTree(I)
                ' Distances run 166, 179, ..., 257, so each tree sits on its own ring; the
                ' shock-wave test in Hit_Tree depends on this distance.
                .Distance = 166 + 13 * I                  '木の中心までの距離
                .Locate = MathEx.CircleMotion(CType(grpScreen.Center, Point), .Distance, PointIndex(I))
            End With
        Next
        '最初の花粉達
        myPollen.Clear()
        For I As Integer = 0 To StartPollen - 1
            myPollen.Add(New PollenFloat(CType(grpScreen.Center, Point)) With {.Status = PollenFloat.StatusNo.Put, _
                                                                              .Locate = MathEx.CircleMotion(CType(grpScreen.Center, Point), FieldRadius + 16 * I, 60 * I)})
        Next

        Price = 5900
        ' Rounds down to the thousand and adds 980: 5900 becomes 5000 + 980 = 5980.
        Price = (Price \ 1000) * 1000 + 980
        EcoBonus = New ReachInteger(0)
        PopUpCounter(0) = 0
        PopUpCounter(1) = 0
    End Sub

    '
    'ゲームメイン
    '
    Private Sub GameMain()
        ' Kept across frames: Hit_Tree runs before this frame's arm input, so it sees whether the
        ' arm moved in the previous frame.
        Dim Motion As Boolean = False    'アームを動かした
        Dim WindStrength As Single, WindLimit As Single
        ' WindNext starts at 4, which is not Left, so the first time Wind reaches 0 it becomes
        ' Left. Until then the wind factor is 4.
        Dim WindNext As WindStatusNo = CType(4, WindStatusNo), Wind As Integer = 1
        myFRC = New FrameRateController(FrameRate)
        myRipple = New RippleBar(0, myFRC.GetTheory1FrameTime, 30L) With {.Locate = New Point(0, -31)}
        myFRC.Start()
        ' Ends when a key, a close or the end-of-game checks at the bottom move Status out of the
        ' four start and play states.
        Do While (Status = StatusNo.Start1) OrElse (Status = StatusNo.Start2) OrElse (Status = StatusNo.Start3) OrElse (Status = StatusNo.Play)
            ' While inactive or paused, frames are only waited out, so no game state changes and
            ' the dimmed screen painted by the handlers stays.
            If UnActive OrElse Pause Then
                myFRC.Wait()
                Continue Do
            End If
            With Mouse  'マウスの状態
                ' The mouse is polled from the cursor position each frame, not taken from events,
                ' so buttons held since before the frame still count.
                .Locate = picScreen.PointToClient(System.Windows.Forms.Cursor.Position)
                If picScreen.ClientRectangle.Contains(.Locate) Then
                    .LeftButton = (System.Windows.Forms.Control.MouseButtons And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.Left
                    .RightButton = (System.Windows.Forms.Control.MouseButtons And Windows.Forms.MouseButtons.Right) = Windows.Forms.MouseButtons.Right
                    .CenterButton = (System.Windows.Forms.Control.MouseButtons And Windows.Forms.MouseButtons.Middle) = Windows.Forms.MouseButtons.Middle
                Else
                    ' Leaving the picture releases every button, so the arm stops turning when the
                    ' cursor goes off the field.
                    If .LeftButton OrElse .RightButton OrElse .CenterButton Then
                        .LeftButton = False
                        .RightButton = False
                        .CenterButton = False
                    End If
                End If
            End With
            If Wind = 0 Then
                WindNext = CType(IIf(WindNext <> WindStatusNo.Left, WindStatusNo.Left, WindStatusNo.Right), WindStatusNo)
                ' Random.Next(91) gives 0 to 90, so each wind direction lasts 150 to 240 counted
                ' frames, 5 to 8 seconds at 30 fps. The count only falls in Start3 and Play.
                Wind = 150 + RandomGenerator.Random.Next(91)
            ElseIf (Status = StatusNo.Play) OrElse (Status = StatusNo.Start3) Then
                Wind -= 1
            End If
            With myNose
                If Status = StatusNo.Start2 Then
                    ' In Start2 the nose inhales by force until the start pollen is gone; the
                    ' checks at the bottom then move to Start3.
                    .BreathStatus = Nose.BreathStatusNo.Compulsion
                ElseIf Mouse.CenterButton AndAlso (.BreathStatus <> Nose.BreathStatusNo.Deep AndAlso Not myNose.Sneezing) Then
                    .BreathStatus = Nose.BreathStatusNo.Deep
                    Price -= Nose.DeepBreahtPrice
                    PopUpCounter(0) = PopUpTime
                End If
            End With
            '花粉→当たり判定
            For IP As Integer = myPollen.Count - 1 To 0 Step -1
                If Hit_PollonFloat(IP) = False Then
                    With myPollen(IP)
                        ' Wind depends on the case. During a deep breath there is no wind, and the
                        ' limit is the breath status's numeric value. Near a tree the wind is one
                        ' tenth and the limit half. In the open, Right gives 0.2 and a limit of
                        ' 0.7 times the breath value.
                        If myNose.BreathStatus = Nose.BreathStatusNo.Deep Then
                            WindStrength = 0.0!
                            WindLimit = myNose.BreathStatus
                        ElseIf Hit_PollenTree(IP) Then
                            WindStrength = CInt(WindNext) * 0.02
                            WindLimit = myNose.BreathStatus * 0.35
                        Else
                            WindStrength = CInt(WindNext) * 0.2
                            WindLimit = myNose.BreathStatus * 0.7
                        End If
                        .Behavior(WindStrength, WindLimit)
                    End With
                End If
            Next
            ' Backwards for the same reason: Hit_PollonCatched may remove the current item.
            For I As Integer = myMHT.myNet.myGenerator.myPollen.Count - 1 To 0 Step -1
                Call Hit_PollonCatched(I)
            Next
            '鼻
            If (Status = StatusNo.Play) OrElse (Status = StatusNo.Start3) Then myNose.Behavior()
            Call Hit_Tree(Motion, myNose.myShockWave.Enabled)
            With myMHT
                '発電機
                With .myNet.myGenerator
                    .Generate()
                    .Behavior()    '花粉を運ぶ
                    ' Each generated unit adds 180 to the battery and one to the eco count, but
                    ' only while the battery reports Ok.
                    If .GeneratedPower Then
                        If myMHT.myBattery.Status = Battery.StatusNo.Ok Then
                            myMHT.myBattery.Power += 180
                            EcoBonus.Value += 1
                        End If
                    End If
                End With
                '網&バッテリー
                If Status = StatusNo.Play Then
                    If Mouse.Wheel <> 0 Then
                        ' CInt(True) is -1 in VB, so a wheel step down gives -1 - 0 and selects
                        ' the lower arm, and a step up gives 0 - (-1) and the higher one. For
                        ' example, ActiveArm 1 with a Delta of 120 becomes 2. At either end the
                        ' guard makes both terms 0.
                        .ActiveArm += CInt(Mouse.Wheel < 0 AndAlso (0 < .ActiveArm)) - CInt(0 < Mouse.Wheel AndAlso (.ActiveArm < .ArmLength - 1))
                        WheelTest = Mouse.Wheel
                        Mouse.Wheel = 0
                        Motion = True
                    End If
                    If (Mouse.LeftButton) OrElse (Mouse.RightButton) Then
                        ' Left alone gives (-1 - 0) * 2 = -2 per frame, right alone +2, and both
                        ' together 0.
                        .MoveAngle((CInt(Mouse.LeftButton) - CInt(Mouse.RightButton)) * (60 \ FrameRate), True)
                        Motion = True
                    Else
                        Motion = False
                    End If
                    ' An empty battery stores the selection as -n - 1 (arm 0 becomes -1, arm 2
                    ' becomes -3), which disables the arm. A battery that is Ok again maps it back
                    ' with the same formula and charges Battery.UnitPrice.
                    If .myBattery.Power = 0 AndAlso (0 <= .ActiveArm) Then
                        .ActiveArm = (-1 * .ActiveArm) - 1
                        myBuzzer.SetSheet(Buzzer.PatternIndex.BatteryEmpty)
                        EcoBonus.Value = 0
                    ElseIf .myBattery.Status = Battery.StatusNo.Ok AndAlso (.ActiveArm < 0) Then
                        .ActiveArm = (-1 * .ActiveArm) - 1
                        myBuzzer.SetSheet(Buzzer.PatternIndex.BatterySet)
                        Price -= Battery.UnitPrice
                        PopUpCounter(1) = PopUpTime
                    End If
                    .myBattery.Behavior()
                    ' Money is deducted on every Play frame, which is what makes Price run down
                    ' like a clock.
                    Price -= MHT.LeasePrice
                    ' Above 1000 the low alarm sounds when Price lands on an exact thousand.
                    ' Between 501 and 1000 the high alarm sounds on exact hundreds. At 500 or less
                    ' it is restarted whenever the buzzer is idle.
                    If 1000 < Price Then
                        If Price Mod 1000 = 0 Then myBuzzer.SetSheet(Buzzer.PatternIndex.AlarmLow)
                    ElseIf 500 < Price Then
                        If Price Mod 100 = 0 Then myBuzzer.SetSheet(Buzzer.PatternIndex.AlarmHi)
                    ElseIf myBuzzer.Status = False Then
                        myBuzzer.SetSheet(Buzzer.PatternIndex.AlarmHi)
                    End If
                End If
            End With
            myBuzzer.Play()
            '開発用 （本番時は非表示）
            If SystemParameter.DebagMode Then
                'Shiftキーでマウス位置に花粉
                If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                    myPollen.Add(New PollenFloat(CType(grpScreen.Center, Point)) With {.Status = PollenFloat.StatusNo.Put, .Locate = Mouse.Locate})
                End If
                If (Control.ModifierKeys And Keys.Alt) = Keys.Alt AndAlso Status = StatusNo.Play Then
                    If Mouse.LeftButton Then
                        myPollen.RemoveAt(0)
                    ElseIf Mouse.RightButton Then
                        myMHT.myBattery.Power -= 90
                    ElseIf Mouse.CenterButton Then
                        Price = 0
                    End If
                End If
            End If
            '描画
            picScreen.Refresh()
            myFRC.Wait()
            ' Changes of state are checked after the frame is drawn and waited. In Play the checks
            ' run in order, so clearing the last pollen wins even on the frame where Price reaches
            ' 0.
            Select Case Status
                Case StatusNo.Start2
                    If myPollen.Count = 0 Then Status = StatusNo.Start3
                Case StatusNo.Start3
                    If myNose.Absorbed = 0 Then
                        Status = StatusNo.Play
                        ' Arm 0 is selected and wheel steps taken during the start states are
                        ' dropped at the moment control begins.
                        myMHT.ActiveArm = 0
                        Mouse.Wheel = 0
                    End If
                Case StatusNo.Play
                    If myPollen.Count = 0 Then
                        Status = StatusNo.GameClear
                    ElseIf Price <= 0 Then
                        Status = StatusNo.GameOver1
                    ElseIf 500 < myPollen.Count Then
                        Status = StatusNo.GameOver2
                    ElseIf Nose.StressLimit < myNose.Stress Then
                        Status = StatusNo.GameOver3
                    End If
            End Select
        Loop
        ' Stops the buzzer and timing for every way out of the loop, including Esc and closing.
        ' Pause is cleared so a pause left from the game does not carry over.
        myBuzzer.Clear()
        myFRC.Stop()
        Pause = False
    End Sub

    '
    '浮いている花粉対網・鼻
    '
    Public Function Hit_PollonFloat(ByVal Index As Integer) As Boolean
        ' Returns True only when it removed the pollen, and the caller then skips Behavior for
        ' that index. Anything not Floating returns the default False. The net is tested before
        ' the nose, so a pollen within reach of both goes into the net.
        With myPollen(Index)
            If .Status = PollenFloat.StatusNo.Float Then
                If MathEx.GetDistance_P2P(.Locate.X, .Locate.Y, myMHT.myNet.Locate.X, myMHT.myNet.Locate.Y) <= Net.Radius Then
                    myMHT.myNet.CatchedPollen(.Locate)         '花粉塊にする
                    myPollen.RemoveAt(Index)                '花粉は卒業
                    Beep()
                    Hit_PollonFloat = True
                ' Uses the pollen's own Distance value, not a point-to-point distance to the nose.
                ElseIf .Distance <= 28.0! Then
                    myPollen.RemoveAt(Index)
                    myNose.Absorbed += 1
                    Hit_PollonFloat = True
                Else
                    Hit_PollonFloat = False
                End If
            End If
        End With
    End Function

    '
    '捕まえた花粉対鼻
    '
    Public Sub Hit_PollonCatched(ByVal Index As Integer)
        ' Caught pollen carried by the generator that comes within 28 pixels of the nose is
        ' inhaled and counts as absorbed, just like floating pollen.
        With myMHT.myNet.myGenerator.myPollen(Index)
            If MathEx.GetDistance_P2P(.Locate.X, .Locate.Y, myNose.Locate.X, myNose.Locate.Y) <= 28 Then
                myMHT.myNet.myGenerator.myPollen.RemoveAt(Index)
                myNose.Absorbed += 1        '鼻が吸い込んだ
            End If
        End With
    End Sub

    '
    '花粉対木
    '
    Public Function Hit_PollenTree(ByVal PollenNo As Integer) As Boolean
        ' True when a floating pollen is within 27 pixels of any tree centre. GameMain then
        ' weakens the wind for it.
        Hit_PollenTree = False
        With myPollen(PollenNo)
            If .Status = PollenFloat.StatusNo.Float Then
                For I As Integer = 0 To myTree.Count - 1                            '木
                    If MathEx.GetDistance_P2P(.Locate.X, .Locate.Y, myTree(I).Locate.X, myTree(I).Locate.Y) <= 27 Then Return True
                Next
            End If
        End With
    End Function

    '
    '木対アーム・衝撃波
    '
    Public Sub Hit_Tree(ByVal ArmMovedFlag As Boolean, ByVal ShockWaveFlag As Boolean)
        ' Arm contact checks the net within 50 pixels and the segments of arms 2 and 1 against
        ' their half width plus Tree.Radius; arm 0 is not tested. A tree already trembling is
        ' skipped, so one swing launches one pollen.
        For I As Integer = 0 To myTree.Count - 1
            ' In debug mode Scroll Lock turns off arm contact, which makes it easy to test without
            ' launching pollen.
            If ArmMovedFlag AndAlso (Not (SystemParameter.DebagMode AndAlso My.Computer.Keyboard.ScrollLock)) Then
                If Not myTree(I).Tremor Then
                    If (MathEx.GetDistance_P2P(myTree(I).Locate.X, myTree(I).Locate.Y, myMHT.myNet.Locate.X, myMHT.myNet.Locate.Y) <= 50) OrElse _
                        (MathEx.GetDistance_P2LL(myTree(I).Locate.X, myTree(I).Locate.Y, CInt(myMHT.myArm(2).Anchor.X), CInt(myMHT.myArm(2).Anchor.Y), CInt(myMHT.myArm(2).Cap.X), CInt(myMHT.myArm(2).Cap.Y), False) <= myMHT.myArm(2).HalfWidth + Tree.Radius) OrElse _
                        (MathEx.GetDistance_P2LL(myTree(I).Locate.X, myTree(I).Locate.Y, CInt(myMHT.myArm(1).Anchor.X), CInt(myMHT.myArm(1).Anchor.Y), CInt(myMHT.myArm(1).Cap.X), CInt(myMHT.myArm(1).Cap.Y), False) <= myMHT.myArm(1).HalfWidth + Tree.Radius) Then
                        myTree(I).Tremor = True             '揺れ始める
                        myPollen.Add(New PollenFloat(CType(grpScreen.Center, Point)) With {.Status = PollenFloat.StatusNo.Launch, .Locate = myTree(I).Locate})   '花粉を放つ
                        Beep()
                    End If
                End If
            End If
            ' The shock-wave test ignores Tremor. A tree launches pollen on every frame while its
            ' ring distance is within Tree.Radius of the wave's range.
            If ShockWaveFlag Then
                If Math.Abs(myTree(I).Distance - myNose.myShockWave.Range) <= Tree.Radius Then
                    myTree(I).Tremor = True             '揺れ始める
                    myPollen.Add(New PollenFloat(CType(grpScreen.Center, Point)) With {.Status = PollenFloat.StatusNo.Launch, .Locate = myTree(I).Locate})   '花粉を放つ
                End If
            End If
        Next
    End Sub

    Private Sub Result()
        Select Case Status
            Case StatusNo.GameClear
                Dim Bonus As Integer = 0
                ' The bonus grows as a triangle number: 50 * (1 + 2 + ... + n), so 3 charges give
                ' 50 + 100 + 150 = 300.
                For I As Integer = 1 To EcoBonus.GetHigh
                    Bonus += BonusBase * I
                Next
                Dim TakingHome As Integer = Price + Bonus                                   '手取り 
                RankIn = 0
                ' Finds the first entry whose score is strictly below the take-home, so ties rank
                ' under existing entries. With scores 5000, 4000, 3000, 0, 0 and a take-home of
                ' 4000, RankIn is 2; a take-home of 0 gives Ranking.Count.
                Do While RankIn < Ranking.Count
                    With Ranking(RankIn)
                        If TakingHome <= .Score Then
                            RankIn += 1
                        Else
                            Exit Do
                        End If
                    End With
                Loop
                With myPML
                    .Item("Message").Text = "(有)鼻腔防衛網元組合は、" & vbCrLf & "被害を食い止めることに成功した。" & vbCrLf & "天晴れ！ Magic Hand Technique!!"
                    With DirectCast(.Item("Total"), Page.SolidPage)
                        If RankIn < Ranking.Count Then
                            .ForeColor = Color.Gold
                            .Text = "★ 特報 ★"
                        Else
                            .ForeColor = Color.White
                            .Text = "▼ 日報 ▼"
                        End If
                        .Text &= vbCrLf & vbCrLf & String.Format("手取り >>> {0:#,##0}円也", TakingHome)
                    End With
                    With DirectCast(.Item("Details"), Page.SolidPage)
                        .Text = "▽ 内訳 ▽" & vbCrLf & vbCrLf & _
                                String.Format("売上金 {0:C}", Price) & vbCrLf & _
                                String.Format("ecoボーナス 充電{0:#0}回分 = {1:C}", EcoBonus.GetHigh, Bonus)
                    End With
                End With
                ' Freezes the final field onto the canvas bitmap before the curtain covers it.
                ' DrawPlay also counts the pop-ups down once more.
                Call DrawPlay(grpScreen.Grp)
                Call CloseCurtain()
                Status = StatusNo.Result
                Price = TakingHome 'ランキング登録の為
            Case StatusNo.GameOver1, StatusNo.GameOver2, StatusNo.GameOver3
                With myPML
                    ' Status - GameOver1 gives 0, 1 or 2, and adding 1 gives Choose its 1-based
                    ' index into the three messages.
                    .Item("Message").Text = Choose(1 + CInt(Status - StatusNo.GameOver1), _
                                                   "(有)鼻腔防衛網元組合は、" & vbCrLf & "赤字では活動を継続できないのであった。", _
                                                   "世界は、花粉と言う名の絶望に覆われた。" & vbCrLf & "我が組合は、人々の信頼を失った。", _
                                                   "依頼人を、" & vbCrLf & "アナフィラキシーショック状態に至らしめた。" & vbCrLf & vbCrLf & "正義の味方失格だ。")
                    .Item("Total").Text = "-= GAME OVER =-"
                    .Item("Total").ForeColor = Color.Red
                    .Item("Details").Text = ""
                End With
                ' A game over never ranks in.
                RankIn = Ranking.Count
                Call DrawPlay(grpScreen.Grp)
                Call CloseCurtain()
                Status = StatusNo.Result
            ' Reached when the loop ended by Esc or by closing the window; no result screen, and
            ' nothing to register.
            Case Else
                RankIn = Ranking.Count
        End Select
        grpScreen.Grp.Clear(Color.Transparent)
        picScreen.Refresh()
    End Sub

    Private Sub CloseCurtain()
        'CloseCurtain→picScreen表示
        For R As Integer = 0 To 32 Step 2
            For Y As Integer = 0 To grpScreen.Bmp.Height \ 32
                For X As Integer = 0 To grpScreen.Bmp.Width \ 32
                    grpScreen.Grp.FillRectangle(Brushes.Black, X * 32, Y * 32, R, R)
                Next
            Next
            picScreen.Refresh()
            FrameRateController.Pause(10)
        Next
    End Sub

    Private Sub RankingRegestration()
        ' Nothing happens unless Result found a rank; after a game over or an abort RankIn equals
        ' Ranking.Count.
        If RankIn < Ranking.Count Then
            Dim ReturnText As String
            Do
                ' U+FF11 is the full-width digit one, so RankIn 0 is shown as the full-width "1".
                ReturnText = InputBox("おめでとうございます！！" & vbCrLf & _
                                      "エース組合員『" & ChrW(&HFF11 + RankIn) & "号』の座を獲得しました。" & vbCrLf & vbCrLf & _
                                      "組合員名を入力してください。" & vbCrLf & _
                                      "（※注意 >>> 長い名前は、表示しきれません。）", _
                                      "エース組合員入り", LastName)
                ' An empty answer asks for confirmation. Yes stores the anonymous name, and No
                ' shows the dialog again, so the loop ends only with a non-empty name.
                If ReturnText = "" Then
                    If MsgBox("無記名の場合は、「匿名希望」として登録されます。" & vbCrLf & vbCrLf & _
                              "よろしいですか？", _
                              MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "匿名希望さんへ") = MsgBoxResult.Yes Then
                        ReturnText = "匿名希望"
                    End If
                End If
            Loop Until ReturnText <> ""
            ' Tabs separate fields in the save file, so a tab inside a name would split it when
            ' the file is loaded.
            ReturnText = ReturnText.Replace(vbTab, "    ")
            With Ranking
                ' Inserting and then dropping the last entry keeps the list length unchanged,
                ' pushing the lowest score out.
                .Insert(RankIn, New Ranker With {.Name = ReturnText, .Score = Price})
                .RemoveAt(Ranking.Count - 1)
            End With
            LastName = ReturnText
            RankingChanged = True
        End If
    End Sub

    Private Sub picTitleBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picTitleBar.Paint
        With e.Graphics
            Dim Rect As New Rectangle(0, 0, (picTitleBar.ClientSize.Width - 1), (picTitleBar.ClientSize.Height - 1))
            ' The title bar turns lighter blue when the window is inactive; Activated and
            ' Deactivate repaint it.
            .FillRectangle(IIf(UnActive, Brushes.CornflowerBlue, Brushes.MediumBlue), Rect)
            .DrawRectangle(Pens.DodgerBlue, Rect)
            .DrawIcon(Me.Icon, New Rectangle(4, 4, 19, 19))
        End With
        myPML.Run(e.Graphics, "PRINT=TitleBar:")
    End Sub

    Private Sub picScreen_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picScreen.Paint
        ' Quit prints the closing message seen during the 3-second wait in FormClosing.
        Select Case Status
            Case StatusNo.Start1
                myPML.Run(e.Graphics, "PRINT=Start:")
            Case StatusNo.Start2, StatusNo.Start3, StatusNo.Play
                DrawPlay(e.Graphics)
            Case StatusNo.Title
                DrawTitle(e.Graphics)
            Case StatusNo.GameClear, StatusNo.GameOver1, _
                 StatusNo.GameOver2, StatusNo.GameOver3, _
                 StatusNo.Result, StatusNo.ReturnTitle, _
                 StatusNo.InputName
                DrawResult(e.Graphics)
            Case StatusNo.Quit
                myPML.Run(e.Graphics, "PRINT=Quit:")
            Case StatusNo.Preview
                DrawPreview(e.Graphics)
        End Select
        ' The near-opaque black overlay (alpha 224) covers any state while inactive or paused.
        ' Only a real pause adds the F1 resume hint.
        If UnActive OrElse Pause Then
            e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(224, Color.Black)), picScreen.ClientRectangle)
            myPML.Run(e.Graphics, CStr(IIf(Pause, "PRINT=Pause, PauseKey:", "PRINT=Pause:")))
        End If
    End Sub

    ''' <summary>
    ''' Called both from Paint during play and from Result, which draws onto the canvas. Later items
    ''' draw on top, so pollen and the cannon cover trees, nose and arms.
    ''' </summary>
    Private Sub DrawPlay(ByVal Grp As Graphics)
        With Grp       'picScreen.Imageに書き込む時
            For C As Byte = 0 To UBound(myTree)      '木
                myTree(C).Draw(Grp)
            Next
            myNose.Draw(Grp)
            With myMHT                          'アーム&バッテリー&ネット
                .Draw(Grp)
                .myBattery.Draw(Grp)                'バッテリー
            End With
            For Each C As Pollen In myPollen               '浮いている花粉
                C.Draw(Grp)
            Next
            myNose.myCannon.Draw(Grp)
            With myPML
                .Item("Pollen3").Text = StrConv(myPollen.Count.ToString, vbWide)
                .Item("Score2").Text = String.Format("{0:C}.-", Price)
                .Item("EcoBonus").Text = String.Format("ecoボーナス" & vbCrLf & "{0}回/最高{1}回", EcoBonus.Value, EcoBonus.GetHigh)
                .Run(Grp, "SCALE=,2: PRINT=Pollen3, Score2: RESET: PRINT=EcoBonus:")
                For I As Byte = 0 To UBound(PopUpCounter)
                    If PopUpCounter(I) > 0 Then
                        Dim PopUpName As String = String.Format("PopUp{0}", I)
                        With .Item(PopUpName)
                            ' Counter 32 gives alpha 255 and counter 1 gives 7, so the pop-up
                            ' fades out as it rises.
                            .forecolor = Color.FromArgb(8 * PopUpCounter(I) - 1, Color.Red)
                            ' Right-aligned at the picture's right edge. Its height starts
                            ' PopUpTime above the bottom and rises PopUpSpeed pixels for each
                            ' elapsed frame.
                            .locate = New Point(picScreen.ClientSize.Width, (picScreen.ClientSize.Height - PopUpTime - (PopUpTime - PopUpCounter(I)) * PopUpSpeed))
                        End With
                        .Run(Grp, String.Format("PRINT={0}:", PopUpName))
                        PopUpCounter(I) -= 1
                    End If
                Next
                If SystemParameter.DebagMode Then
                    .Item("Fps").Text = String.Format("{0,2}fps({1:d4}ms)", myFRC.GetFps, myFRC.GetPractice1FrameTime)
                    .Item("Mouse").Text = String.Format("({0,4}, {1,4})[{2,-5}|{3,4}({4,-5})|{5,-5}]", Mouse.Locate.X, Mouse.Locate.Y, Mouse.LeftButton, WheelTest, Mouse.CenterButton, Mouse.RightButton)
                    .Item("Status").Text = Status.ToString
                    .Run(Grp, "PRINT=Mouse, Status:")
                Else
                    .Item("Fps").Text = String.Format("{0,2}fps", myFRC.GetFps)
                End If
                ' Draws the fps text at (69, height - 69), turned 45 degrees, so it lies along the
                ' cut lower-left corner of the window.
                .Run(Grp, String.Format("TRANSLATE={0},{1}:ROTATE=45: PRINT=Fps", 69, picScreen.ClientSize.Height - 69))
            End With
            With myRipple 'バーを分割してプログレスを表示
                .NowValue = myFRC.GetProgressTime
                .Draw(Grp)
            End With
            ' Clears the translate and rotate left by the Fps script, so later drawing on this
            ' Graphics is not turned.
            Grp.ResetTransform()
        End With
    End Sub

    Private Sub DrawTitle(ByVal Grp As Graphics)
        With myPML
            ' The title is moved +3, +3 and then -1, -1 before each of three prints, leaving
            ' silver at +2, black at +1 and white at the original spot. The shadow layers build up
            ' and the location ends where it began.
            .Item("Title").Locate = CType(.Item("Title").Locate, Point) + New Size(3, 3)
            For I As Integer = 1 To 3
                .Item("Title").ForeColor = Choose(I, Color.Silver, Color.Black, Color.White)
                .Item("Title").Locate = CType(.Item("Title").Locate, Point) - New Size(1, 1)
                .Run(Grp, "PRINT=Title:")
            Next
            'MarqueeとRectangle
            Grp.FillRectangle(Brushes.Gold, 155, 157, 328, 11)
            Grp.DrawRectangle(Pens.Yellow, 155, 157, 328, 11)
            .Run(Grp, "PRINT=Brand, Ranking, Operation1, Copyright, SubTitle2: TRANSLATE=" & _
                      grpScreen.Center.Width.ToString & ",114: SCALE=2: PRINT=SubTitle1: RESET:")
            'ランキング
            For I As Integer = 0 To Ranking.Count - 1
                With .Item("Record")
                    ' The Space(16) block leaves a blank gap in the line where the Name page is
                    ' drawn separately, so a long name is cut with an ellipsis inside its box
                    ' instead of pushing the score aside.
                    .Text = String.Format("{0}号  {1}  {2,9:#,##0}円", ChrW(&HFF11 + I), Space(NameArea.Length), Ranking(I).Score)
                    .ForeColor = Choose(1 + I, Color.Red, Color.Blue, Color.Yellow, Color.HotPink, Color.Lime)
                    ' Each row is offset by (0 - Count \ 2) * 8 + I * 8 across and 8 + 20 * (I +
                    ' 1) down. With five entries that is -16, -8, 0, 8, 16 across and 28 to 108
                    ' down, a slanted list.
                    .locate = CType(myPML.Item("Ranking").locate, Point) + New Size((0 - Ranking.Count \ 2) * 8 + I * 8, 8 + 20 * (I + 1))
                End With
                With DirectCast(.Item("Name"), Page.ExtentPage)
                    .Text = Ranking(I).Name
                    .ForeColor = Color.White
                    ' The name box is placed 94 pixels left of the Record text's anchor, over the
                    ' blank gap.
                    .Extent.Location = CType(myPML.Item("Record").locate, Point) - New Size(94, 0)
                End With
                .Run(Grp, "ANTIALIAS=ON: PRINT=Record, Name: ANTIALIAS=OFF:")
            Next
        End With
    End Sub

    Private Sub DrawResult(ByVal Grp As Graphics)
        myPML.Run(Grp, "PRINT=Headline, Message, Total, Details, Operation2")
    End Sub

    ''' <summary>
    ''' Moves the shared game objects to preview spots and changes their state. This is harmless
    ''' only because PlayInit resets positions, angles and the battery at the next start.
    ''' </summary>
    Private Sub DrawPreview(ByVal Grp As Graphics)
        '木ひとつ
        myTree(0).Locate = New Point(32, 32)
        myTree(0).Draw(Grp)
        '花粉ひとつ
        pvPollen.Locate = New Point(72, 7)
        pvPollen.Draw(Grp)
        '鼻ひとつ
        myNose.Locate = New Point(23, 88)
        myNose.Absorbed = 2
        myNose.Draw(Grp)
        'バッテリーネット付MHT
        myMHT.myNet.Locate = New Point(66, 83)
        myMHT.myNet.Draw(Grp)
        myMHT.myArm(0).Anchor = New Point(55, 110)
        myMHT.myArm(0).Angle = 0
        myMHT.myArm(0).Draw(Grp, True)
        myMHT.myArm(1).Anchor = New Point(55, 127)
        myMHT.myArm(1).Angle = 0
        myMHT.myArm(1).Draw(Grp, False)
        myMHT.myArm(2).Anchor = New Point(55, 143)
        myMHT.myArm(2).Angle = 0
        myMHT.myArm(2).Draw(Grp, False)
        myMHT.myBattery.Locate = New Point(85, 65)
        myMHT.myBattery.Power = 648
        myMHT.myBattery.Draw(Grp)
        myMHT.Position = New Point(8, 120)
        myMHT.ActiveArm = 0 : myMHT.MoveAngle(+45, True)
        myMHT.ActiveArm = 1 : myMHT.MoveAngle(-45, True)
        myMHT.ActiveArm = 2 : myMHT.MoveAngle(+45, True)
        myMHT.ActiveArm = 1
        '花粉をプレビュー用に再生成
        myMHT.myNet.myGenerator.myPollen.Clear()
        For I As Byte = 0 To 3
            myMHT.myNet.myGenerator.myPollen.Add(New PollenCatch(myMHT.myNet.Locate) With {.Status = PollenCatch.StatusNo.Catching, .Locate = myMHT.myNet.Locate})
        Next
        myMHT.myNet.myGenerator.Generate()
        myMHT.Draw(Grp)
    End Sub

    ''' <summary>
    ''' Adds every page that the screens print. The defaults come first, since a page is cloned as
    ''' it is added and Clone needs Text, Font and Format.
    ''' </summary>
    Private Sub PmlSetup()
        Page.DefaultParameter.defText = "" : Page.DefaultParameter.defFont = Me.Font
        Page.DefaultParameter.defForeColor = Color.White : Page.DefaultParameter.defFormat = New StringFormat
        Dim Center As New StringFormat With {.Alignment = StringAlignment.Center}
        Dim Far As New StringFormat With {.Alignment = StringAlignment.Far}
        Dim Solid = Sub(Key As String, Text As String, Size As Single, Fore As Color, Format As StringFormat, X As Integer, Y As Integer)
                        myPML.Add(Key, New Page.SolidPage With {.Text = Text, .Font = New Font(Me.Font.FontFamily, Size, FontStyle.Bold), .ForeColor = Fore, .Format = Format, .Locate = New Point(X, Y)})
                    End Sub
        With picScreen.ClientSize
            'タイトルバー
            Solid("TitleBar", String.Join(Of Char)(vbCrLf, Me.Text), 11, Color.White, Center, picTitleBar.ClientSize.Width \ 2, 28)
            'タイトル
            Solid("Title", "花粉前線", 54, Color.White, Center, .Width \ 2, 30)
            Solid("Brand", "(有)鼻腔防衛網元組合 謹製", 10, Color.Silver, Center, .Width \ 2, 10)
            Solid("SubTitle1", "～ Magic Hand Technique ～", 10, Color.LightSkyBlue, Center, 0, 0)
            Solid("SubTitle2", "花粉を網で捕まえて発電し、鼻を守り抜け！", 8, Color.Maroon, Center, .Width \ 2, 156)
            Solid("Ranking", "▼ エース組合員 ▼", 12, Color.Gold, Center, .Width \ 2, 184)
            Solid("Operation1", "【操作】" & vbCrLf & _
                                "  左クリック ……… ゲーム開始" & vbCrLf & _
                                "  右クリック/Esc … 終了" & vbCrLf & _
                                "  F2 ……………… プレビュー" & vbCrLf & _
                                "  F3 ……………… ランキング消去" & vbCrLf & _
                                "【ゲーム中】" & vbCrLf & _
                                "  左・右ボタン …… 選んだ関節を回す" & vbCrLf & _
                                "  ホイール ……… 関節を選ぶ" & vbCrLf & _
                                "  中ボタン ……… 深呼吸（150円）" & vbCrLf & _
                                "  F1 ……………… 一時停止" & vbCrLf & _
                                "  Esc ……………… タイトルへ戻る", 10, Color.White, New StringFormat, 200, 330)
            Solid("Copyright", "Copyright (C) (有)鼻腔防衛網元組合 All rights reserved.", 9, Color.Gray, Center, 380, 616)
            Solid("Record", "", 12, Color.White, Center, 0, 0)
            ' Name is the one page with a fixed 128 x 18 box, no wrapping and ellipsis trimming,
            ' which is what keeps long names inside the ranking line.
            myPML.Add("Name", New Page.ExtentPage With {.Font = New Font(Me.Font.FontFamily, 12, FontStyle.Bold), .Extent = New Rectangle(0, 0, 128, 18), _
                                                         .Format = New StringFormat(StringFormatFlags.NoWrap) With {.Alignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}})
            'ゲーム
            Solid("Start", "ｿﾚｲｯ!!", 48, Color.Yellow, New StringFormat(Center) With {.LineAlignment = StringAlignment.Center}, .Width \ 2, .Height \ 2)
            Solid("Pollen1", "飛散花粉", 10, Color.White, Far, .Width - 4, 4)
            Solid("Pollen2", "個", 12, Color.White, Far, .Width - 4, 10)
            Solid("Pollen3", "", 12, Color.Yellow, Far, .Width - 22, 10)
            Solid("Score1", "売上金（残り時間）", 10, Color.White, Far, .Width - 4, 62)
            Solid("Score2", "", 12, Color.Yellow, Far, .Width - 4, 38)
            Solid("EcoBonus", "", 10, Color.LightGreen, Far, .Width - 4, 116)
            ' The two pop-ups start at (0, 0); DrawPlay sets their colour and position every frame
            ' they are shown.
            Solid("PopUp0", "深呼吸 -150円", 12, Color.Red, Far, 0, 0)
            Solid("PopUp1", "バッテリー交換 -100円", 12, Color.Red, Far, 0, 0)
            Solid("Fps", "", 9, Color.White, Center, 0, -14)
            Solid("Mouse", "", 9, Color.DarkGray, New StringFormat, 4, 40)
            Solid("Status", "", 9, Color.DarkGray, New StringFormat, 4, 54)
            '結果
            Solid("Headline", "≪ 鼻腔防衛網 業務報告 ≫", 16, Color.White, Center, .Width \ 2, 60)
            Solid("Message", "", 12, Color.White, Center, .Width \ 2, 130)
            Solid("Total", "", 16, Color.White, Center, .Width \ 2, 250)
            Solid("Details", "", 12, Color.Silver, Center, .Width \ 2, 370)
            Solid("Operation2", "クリックで次へ" & vbCrLf & "（エース組合員入りなら組合員名を登録してタイトルへ）", 10, Color.Gray, Center, .Width \ 2 + 40, 540)
            '一時停止・終了・プレビュー
            Solid("Pause", "一時停止中", 36, Color.White, Center, .Width \ 2, 270)
            Solid("PauseKey", "F1キーで再開", 12, Color.Silver, Center, .Width \ 2, 330)
            Solid("Quit", "終了します" & vbCrLf & vbCrLf & "（3秒以内にEscキーで取り消し）", 16, Color.White, Center, .Width \ 2, 270)
            Solid("Preview", "プレビュー" & vbCrLf & "木・花粉・鼻・網と火花・腕・バッテリー" & vbCrLf & vbCrLf & "F2キーで戻る", 12, Color.White, Center, .Width \ 2, 420)
        End With
    End Sub

    Private Sub DataLoad()
        ' The save file is kept in the program's own folder.
        Dim FilePath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, FileName)
        If IO.File.Exists(FilePath) = False Then
            Call RankingClear()
        Else
            Dim Data() As String
            Dim objReader As IO.StreamReader = Nothing
            Try
                objReader = New IO.StreamReader(FilePath, System.Text.Encoding.GetEncoding("shift_jis"))
                ' A line with a tab is a ranking entry, score first; a line without one is taken
                ' as the last name, and the last such line wins. Entries are added in file order,
                ' which DataSave writes highest first.
                Do While (objReader.Peek() <> -1)
                    Data = objReader.ReadLine.Split(CChar(vbTab))
                    If Data.Length > 1 Then
                        With Ranking
                            .Add(New Ranker With {.Name = Data(1), .Score = CInt(Data(0))})
                        End With
                    Else
                        LastName = Data(0)
                    End If
                Loop
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "セーブファイル読み込みエラー")
            Finally
                If objReader IsNot Nothing Then objReader.Close()
            End Try
        End If
        ' What was just loaded counts as unchanged, so closing without a new entry does not
        ' rewrite the file.
        RankingChanged = False
    End Sub

    Private Sub DataSave()
        ' Skips writing unless RankingRegestration has added an entry since loading.
        If RankingChanged = False Then Exit Sub
        Dim FilePath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, FileName)
        Dim objWriter As IO.StreamWriter = Nothing
        Try
            ' Overwrites the whole file in Shift_JIS, the same encoding DataLoad reads.
            objWriter = New IO.StreamWriter(FilePath, False, System.Text.Encoding.GetEncoding("shift_jis"))
            For I As Integer = 0 To Ranking.Count - 1
                objWriter.WriteLine(Ranking(I).Score.ToString & vbTab & Ranking(I).Name)
            Next
            objWriter.WriteLine(LastName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "セーブファイル書き込みエラー")
        Finally
            If objWriter IsNot Nothing Then objWriter.Close()
        End Try
    End Sub

    Private Sub RankingClear()
        Ranking.Clear()
        ' Fills five placeholder entries with score 0, so any positive take-home ranks in.
        For I As Integer = 0 To 4
            Ranking.Add(New Ranker With {.Name = "欠員", .Score = 0})
        Next
        LastName = "名無しの権兵衛"
    End Sub

End Class
