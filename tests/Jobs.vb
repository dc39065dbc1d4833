''' <summary>One short test for each job of shared/JOBS.md, through FormMain as the program runs it.</summary>
Public Class Jobs
    ''' <summary>Paints the field as picScreen's Paint handler does, over the field image.</summary>
    Private Function PaintScreen() As Bitmap
        Dim Screen As PictureBox = Part("picScreen")
        ' Drawing into a copy leaves the form's own field image untouched. The form's private
        ' Paint handler then draws its overlay onto the copy through a Graphics made over it. The
        ' result is what the screen would show, with no real repaint needed.
        PaintScreen = New Bitmap(Screen.Image)
        Using G As Graphics = Graphics.FromImage(PaintScreen)
            ' The whole client rectangle is passed as the clip, so nothing the handler draws is
            ' cut off.
            CallForm("picScreen_Paint", Screen, New PaintEventArgs(G, Screen.ClientRectangle))
        End Using
    End Function

    Private Sub Key(ByVal Code As Keys)
        ' Only the key-up handler is called, with the form as sender. Modifiers ride in the same
        ' Keys value, so Keys.Q Or Keys.Control reaches the handler as Ctrl+Q.
        CallForm("FormMain_KeyUp", Main(), New KeyEventArgs(Code))
    End Sub

    Private Sub Click(ByVal Button As MouseButtons)
        ' Every click lands at the fixed point (300, 300) of picScreen, with a click count of one.
        CallForm("picScreen_MouseUp", Part("picScreen"), New MouseEventArgs(Button, 1, 300, 300, 0))
    End Sub

    <Fact>
    Public Sub Job01_Start_ShowsTheCentredTitleWithAnEmptyRanking()
        OnUi(Sub()
                 Dim F As FormMain = Main()
                 ToTitle()
                 ' With the save file gone, DataLoad has nothing to read, so the rows checked
                 ' below are the ones it fills in by itself: five rows of score 0, all with the
                 ' same fixed name.
                 IO.File.Delete(SavePath())
                 ' The form is one shared default instance across tests, so rows left by an
                 ' earlier test are cleared before loading.
                 DirectCast(Field("Ranking"), IList).Clear()
                 CallForm("DataLoad")
                 Assert.Equal(Enumerable.Repeat((0, "欠員"), 5), Rows())
                 Assert.Equal(New Size(639, 639), DirectCast(Part("picScreen"), PictureBox).ClientSize)
                 ' Horizontal centring within the working area uses integer division. For example,
                 ' a 1280-wide area and a 655-wide form give a left edge of 312.
                 Assert.Equal((Screen.PrimaryScreen.WorkingArea.Width - F.Width) \ 2, F.Left)
                 Dim Shot As Bitmap = PaintScreen()
                 ' Gold must appear in the band x 155–482, y 157–167; Lime must appear somewhere
                 ' in the wide band y 180–319.
                 Assert.True(Shows(Shot, New Rectangle(155, 157, 328, 11), Color.Gold))
                 Assert.True(Shows(Shot, New Rectangle(0, 180, 639, 140), Color.Lime))
             End Sub)
    End Sub

    <Fact>
    Public Sub Job02_StartAGame_ShowsTheCallThenTheIntroSneezesIntoPlay()
        OnUi(Sub()
                 Main() : ToTitle()
                 ' A left click on the title moves straight to Start1 and arms tmrStarter, which
                 ' the next lines check before any tick runs.
                 Click(MouseButtons.Left)
                 Dim Starter As Timer = Part("tmrStarter")
                 Assert.Equal("Start1", Status())
                 Assert.True(Starter.Enabled)
                 Assert.Equal(1500, Starter.Interval)
                 Assert.True(Shows(PaintScreen(), New Rectangle(200, 280, 240, 80), Color.Yellow))
                 Dim Seen As New List(Of String), Shot As Boolean, Wave As Boolean
                 ' Each painted frame records a status the first time it is seen. Title is left
                 ' out so that the final reset does not show up in the list. Setting Title is how
                 ' these tests end a run driven by tmrStarter_Tick or GameMain. The 900-frame cap
                 ' ends it even if Play is never reached.
                 WithFrames(Sub(Frame)
                                Dim Nose As Nose = Field("myNose")
                                If Status() <> "Title" AndAlso Not Seen.Contains(Status()) Then Seen.Add(Status())
                                Shot = Shot OrElse Nose.myCannon.Enabled
                                Wave = Wave OrElse Nose.myShockWave.Enabled
                                If Status() = "Play" OrElse Frame > 900 Then SetStatus("Title")
                            End Sub,
                            Sub() CallForm("tmrStarter_Tick", Starter, EventArgs.Empty))
                 ' Start1 is missing from the list because the click had already set it before the
                 ' frames were counted.
                 Assert.Equal({"Start2", "Start3", "Play"}, Seen)
                 Assert.True(Shot AndAlso Wave)
             End Sub)
    End Sub

    <Fact>
    Public Sub Job03_Play_TheLeftButtonTurnsTheJointOnBatteryWhileTheMoneyCountsDown()
        OnUi(Sub()
                 Dim Arm As MHT = NewGame()
                 ' The first joint's angle and the money are noted before the run, to compare
                 ' after it.
                 Dim Angle As Integer = Arm.myArm(0).Angle, Price As Integer = Field("Price")
                 Dim Inside As Point = DirectCast(Part("picScreen"), PictureBox).PointToScreen(New Point(500, 120))
                 ' A real button press through xdotool stays held across the frames GameMain runs,
                 ' which a single handler call could not do.
                 Dim Mouse = Sub(Args As String) Process.Start("xdotool", Args).WaitForExit()
                 Mouse(String.Format("mousemove {0} {1} mousedown 1", Inside.X, Inside.Y))
                 WithFrames(Sub(Frame)
                                ' The button is held for 20 frames and the run ends at frame 25.
                                If Frame = 20 Then Mouse("mouseup 1")
                                If Frame = 25 Then SetStatus("Title")
                            End Sub,
                            Sub() CallForm("GameMain"))
                 Assert.True(Arm.myArm(0).Angle < Angle)
                 Assert.True(Arm.myBattery.Power < Battery.FullChargeMeter)
                 ' The money falls by exactly 25 over the 25 frames run.
                 Assert.Equal(Price - 25, CInt(Field("Price")))
                 ' The Pollen3 page shows the floating count in full-width digits, so 12 would
                 ' appear as "１２".
                 Assert.Equal(StrConv(Floating.Count.ToString, VbStrConv.Wide), Page("Pollen3").Text)
             End Sub)
    End Sub

    <Fact>
    Public Sub Job04_GameEnd_EachEndingReachesItsResult()
        OnUi(Sub()
                 ' Five zero rows let any ending reach Result without depending on what an earlier
                 ' test left in the ranking.
                 SetRows(0, 0, 0, 0, 0)
                 For Each Ending As String In {"GameClear", "GameOver1", "GameOver2", "GameOver3"}
                     Dim Arm As MHT = NewGame()
                     Select Case Ending
                         ' An empty list of floating pollen is what this test takes to mean the
                         ' game is cleared.
                         Case "GameClear" : Floating.Clear()
                         ' A battery set with 50 yen left takes the money past zero.
                         Case "GameOver1" : SetField("Price", 50) : Arm.ActiveArm = -1
                         ' 501 grains are added on top of those PlayInit made.
                         Case "GameOver2" : Floating.AddRange(Enumerable.Range(0, 501).Select(Function(I) New PollenFloat(Point.Empty)))
                         ' The nose's Stress is set straight to 4 to reach the third game-over.
                         Case "GameOver3" : DirectCast(Field("myNose"), Nose).Stress = 4
                     End Select
                     ' If the ending is not reached within 30 frames, the status is forced to
                     ' Title and the check below fails.
                     WithFrames(Sub(Frame) If Frame > 30 Then SetStatus("Title"),
                                Sub() CallForm("GameMain"))
                     Assert.Equal(Ending, Status())
                     ' The takings are read before Result runs, because the clear headline formats
                     ' them with thousands separators: 12345 would be shown as "12,345円".
                     Dim Takings As Integer = Field("Price")
                     CallForm("Result")
                     Assert.Equal("Result", Status())
                     If Ending = "GameClear" Then
                         Assert.StartsWith("★ 特報 ★", Page("Total").Text)
                         Assert.Contains(String.Format("{0:#,##0}円", Takings), Page("Total").Text)
                     Else
                         Assert.Equal("-= GAME OVER =-", Page("Total").Text)
                     End If
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub Job05_RankingEntry_TheNameGoesInAtItsPlace()
        OnUi(Sub()
                 Main()
                 SetRows(5000, 4000, 3000, 2000, 1000)
                 ' RankIn counts from zero, so 2 is third place. This matches the rows checked
                 ' below, where 3500 lands third.
                 SetStatus("Result") : SetField("Price", 3500) : SetField("RankIn", CByte(2))
                 ' A MouseDown comes before the MouseUp that Click sends, as it would in a real
                 ' click.
                 CallForm("picScreen_MouseDown", Part("picScreen"), New MouseEventArgs(MouseButtons.Left, 1, 300, 300, 0))
                 ' The only input box that opens gets the typed name and then OK.
                 Dim Titles = Answering(Sub() Click(MouseButtons.Left), "花子")
                 Assert.Equal({"エース組合員入り"}, Titles)
                 ' The new row is inserted at index 2. The last row, 1000, drops out, so five rows
                 ' remain.
                 Assert.Equal({(5000, "A"), (4000, "B"), (3500, "花子"), (3000, "C"), (2000, "D")}, Rows())
                 Assert.Equal("Title", Status())
                 Assert.True(Field("RankingChanged"))
             End Sub)
    End Sub

    <Fact>
    Public Sub Job06_RankingFile_IsWrittenOnCloseAndReadBack()
        OnUi(Sub()
                 Main() : ToTitle()
                 IO.File.Delete(SavePath())
                 SetRows(900, 800, 700, 600, 500)
                 SetField("LastName", "花子") : SetField("RankingChanged", True)
                 ' While the close handler waits (Job10 shows the status is Quit then), this timer
                 ' puts the form back on the title 200 ms in, so the call returns.
                 Later(200, Sub() ToTitle())
                 CallForm("FormMain_FormClosing", Main(), New FormClosingEventArgs(CloseReason.UserClosing, False))
                 Dim Lines = IO.File.ReadAllLines(SavePath(), Text.Encoding.GetEncoding("shift_jis"))
                 ' Each row is written as score, tab, name in Shift-JIS, and LastName follows on
                 ' its own last line.
                 Assert.Equal({"900" & vbTab & "A", "800" & vbTab & "B", "700" & vbTab & "C", "600" & vbTab & "D", "500" & vbTab & "E", "花子"}, Lines)
                 DirectCast(Field("Ranking"), IList).Clear()
                 CallForm("DataLoad")
                 ' Reading the file back yields only the five rows; the trailing name line is not
                 ' taken as a row.
                 Assert.Equal({(900, "A"), (800, "B"), (700, "C"), (600, "D"), (500, "E")}, Rows())
                 Assert.False(Field("RankingChanged"))
                 ' The file is deleted so later tests start without it.
                 IO.File.Delete(SavePath())
             End Sub)
    End Sub

    <Fact>
    Public Sub Job07_F3_ResetsTheRankingWithoutMarkingItChanged()
        OnUi(Sub()
                 Main() : ToTitle()
                 ' Only three rows are set, which shows that F3 fills all five places whatever the
                 ' count was before.
                 SetRows(3, 2, 1) : SetField("RankingChanged", False)
                 Key(Keys.F3)
                 Assert.Equal(Enumerable.Repeat((0, "欠員"), 5), Rows())
                 Assert.False(Field("RankingChanged"))
             End Sub)
    End Sub

    <Fact>
    Public Sub Job08_F2_ShowsThePreviewAndReturns()
        OnUi(Sub()
                 Main() : ToTitle()
                 ' This is a reference to the form's field bitmap itself, so the pixels read below
                 ' show what F2 draws into the image rather than the paint overlay.
                 Dim Field As Bitmap = DirectCast(Part("picScreen"), PictureBox).Image
                 Key(Keys.F2)
                 Assert.Equal("Preview", Status())
                 ' Pixel (319, 319) is the centre of the 639×639 field.
                 Assert.Equal(Color.Red.ToArgb, Field.GetPixel(319, 319).ToArgb)
                 Assert.True(Shows(PaintScreen(), New Rectangle(0, 0, 150, 150), Color.Yellow))
                 Key(Keys.F2)
                 Assert.Equal("Title", Status())
                 ' After the second F2 the centre pixel's alpha is 0 again.
                 Assert.Equal(0, Field.GetPixel(319, 319).A)
             End Sub)
    End Sub

    <Fact>
    Public Sub Job09_Pause_DimsTheFieldAndStopsTheGame()
        OnUi(Sub()
                 NewGame()
                 Dim Price As Integer, Paused As Boolean, Shot As Bitmap = Nothing
                 ' These timers fire from the message loop while GameMain is running, so F1
                 ' arrives mid-game.
                 Later(300, Sub()
                                Key(Keys.F1)
                                ' Pause and the money are read right after F1. The equality check
                                ' below shows the money did not move after that.
                                Paused = Field("Pause") : Price = Field("Price")
                            End Sub)
                 Later(800, Sub()
                                Shot = PaintScreen()
                                SetStatus("Title")
                            End Sub)
                 CallForm("GameMain")
                 Assert.True(Paused)
                 Assert.Equal(Price, CInt(Field("Price")))
                 ' The field is dimmed: pixel (319, 100) has a brightness below 0.1.
                 Assert.True(Shot.GetPixel(319, 100).GetBrightness < 0.1)
                 Assert.True(Shows(Shot, New Rectangle(150, 250, 340, 120), Color.White))
                 ' Deactivate sets UnActive and Activated clears it; both handlers are called
                 ' directly.
                 CallForm("FormMain_Deactivate", Main(), EventArgs.Empty)
                 Assert.True(Field("UnActive"))
                 CallForm("FormMain_Activated", Main(), EventArgs.Empty)
                 Assert.False(Field("UnActive"))
             End Sub)
    End Sub

    <Fact>
    Public Sub Job10_Leaving_EscReturnsToTheTitleAndCancelsTheClose()
        OnUi(Sub()
                 Dim F As FormMain = Main()
                 NewGame()
                 ' During play, Escape goes back to the title without any close wait.
                 Key(Keys.Escape)
                 Assert.Equal("Title", Status())
                 Dim Closing As String = ""
                 ' Escape on the title starts a close wait with the status at Quit. The timer
                 ' records that status 300 ms later and presses Escape again, which cancels the
                 ' close so the call below returns.
                 Later(300, Sub()
                                Closing = Status()
                                Key(Keys.Escape)
                            End Sub)
                 Key(Keys.Escape)
                 Assert.Equal("Quit", Closing)
                 Assert.True(F.Visible)
                 Assert.Equal("Title", Status())
                 ' Ctrl let go during the close wait must not close the window a second time.
                 Later(200, Sub() Key(Keys.ControlKey))
                 ' This Escape cancels the Ctrl+Q close wait, so Key returns.
                 Later(400, Sub() Key(Keys.Escape))
                 Key(Keys.Q Or Keys.Control)
                 Assert.True(F.Visible)
                 ' Even after the close is cancelled, Ctrl+Q leaves SavePermission False. It is
                 ' set back to True for the tests that follow on the same form.
                 Assert.False(Field("SavePermission"))
                 SetField("SavePermission", True)
                 ' Ctrl+Q during a game ends the program itself, started on its own (its window opens over this one).
                 Dim Inside As Point = DirectCast(Part("picScreen"), PictureBox).PointToScreen(New Point(320, 320))
                 ' A second copy of the program runs under mono from the test's own output folder.
                 Dim Program As Process = Process.Start("mono", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Pollen.exe"))
                 Try
                     ' Five seconds are allowed for the new window to open over this one.
                     Threading.Thread.Sleep(5000)
                     ' The script clicks the point where this form's field centre is, waits three
                     ' seconds, then holds Ctrl and taps Q, with 0.2 s between steps.
                     Process.Start("xdotool", String.Format("mousemove {0} {1} click 1 sleep 3 keydown ctrl sleep 0.2 keydown q sleep 0.2 keyup q sleep 0.2 keyup ctrl", Inside.X, Inside.Y)).WaitForExit()
                     ' The new copy must exit by itself within eight seconds; otherwise it is
                     ' killed so it does not outlive the test.
                     Assert.True(Program.WaitForExit(8000))
                 Finally
                     If Not Program.HasExited Then Program.Kill()
                 End Try
             End Sub)
    End Sub

    <Fact>
    Public Sub Job11_DebugMode_ShowsTheDebugHudCopiesTheFormAndScrollLockStopsTheArmShakingTrees()
        OnUi(Sub()
                 ' Debug mode is shared program state, so the Finally below turns it off again
                 ' even when an assertion fails.
                 SystemParameter.DebagMode = True
                 Try
                     Dim Arm As MHT = NewGame()
                     ' Three frames are enough for the debug pages checked below to be filled.
                     WithFrames(Sub(Frame) If Frame = 3 Then SetStatus("Title"),
                                Sub() CallForm("GameMain"))
                     Assert.Equal("Play", Page("Status").Text)
                     ' The Mouse page reads as a parenthesised part followed by a bracketed part.
                     Assert.Matches("^\(.*\)\[.*\]$", Page("Mouse").Text)
                     Assert.EndsWith("ms)", Page("Fps").Text)
                     CallForm("tsmSShotForm_Click", Part("tsmSShotForm"), EventArgs.Empty)
                     ' Pasted by another program as the form's picture (DoEvents first sends the clipboard claim).
                     Application.DoEvents()
                     Dim Paste As Process = Process.Start(New ProcessStartInfo("xclip", "-selection clipboard -t BITMAP -o") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                     ' The clipboard owner is this UI thread, and under X11 it must answer xclip's
                     ' request. The output is therefore read asynchronously while the loop keeps
                     ' pumping messages.
                     Dim Pasted As New IO.MemoryStream, Reading As Threading.Tasks.Task = Paste.StandardOutput.BaseStream.CopyToAsync(Pasted)
                     Do Until Reading.Wait(10)
                         Application.DoEvents()
                     Loop
                     Pasted.Position = 0
                     ' The bytes xclip returns deserialize as a Bitmap, which must have the form's
                     ' size.
                     Assert.Equal(Main().Size, DirectCast(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(Pasted), Bitmap).Size)
                     ' The pollen that the arm, moved with the net on a tree, shakes out of the trees.
                     Dim Trees As Tree() = Field("myTree")
                     ' Each call clears Tremor on all trees so every call starts from the same
                     ' tree state. It then moves the first tree onto the net and counts the grains
                     ' Hit_Tree adds.
                     Dim Shaken = Function() As Integer
                                      For Each Tree As Tree In Trees
                                          Tree.Tremor = False
                                      Next
                                      Trees(0).Locate = Arm.myNet.Locate
                                      Dim Before As Integer = Floating.Count
                                      CallForm("Hit_Tree", True, False)
                                      Return Floating.Count - Before
                                  End Function
                     Dim Inside As Point = DirectCast(Part("picScreen"), PictureBox).PointToScreen(New Point(500, 120))
                     ' A real Scroll Lock press is sent with the pointer over the field. Messages
                     ' are then pumped for 500 ms so the key-down and key-up reach the message
                     ' filter that counts presses.
                     Dim ScrollLock = Sub()
                                          Process.Start("xdotool", String.Format("mousemove {0} {1} key Scroll_Lock", Inside.X, Inside.Y)).WaitForExit()
                                          Dim Wait As Stopwatch = Stopwatch.StartNew
                                          Do While Wait.ElapsedMilliseconds < 500
                                              Application.DoEvents()
                                          Loop
                                      End Sub
                     Assert.True(Shaken() > 0)
                     ' Each press flips the counted state: on here stops the shaking, and off
                     ' again at the next press brings it back.
                     ScrollLock()
                     Assert.Equal(0, Shaken())
                     ScrollLock()
                     Assert.True(Shaken() > 0)
                 Finally
                     SystemParameter.DebagMode = False
                 End Try
             End Sub)
    End Sub
End Class
