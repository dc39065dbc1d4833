

''' <summary>The rules that the jobs rest on.</summary>
Public Class Rules
    <Fact>
    Public Sub Notebook_PrintsKnownPagesAndAddsUpItsTransforms()
        ' The shared PML page defaults are set before any page is made here.
        PML.Page.DefaultParameter.defText = "" : PML.Page.DefaultParameter.defFont = SystemFonts.DefaultFont : PML.Page.DefaultParameter.defFormat = New StringFormat
        Dim Book As New PML.Notebook
        Book.Add("Mark", New PML.Page.SolidPage With {.Text = "■■", .Font = New Font(FontFamily.GenericSansSerif, 20), .ForeColor = Color.Red, .Locate = New Point(10, 10)})
        ' Indexing a key that was never added gives Nothing.
        Assert.Null(Book("Missing"))
        Using Bmp As New Bitmap(100, 100), G As Graphics = Graphics.FromImage(Bmp)
            ' The missing key in the PRINT list is passed over and Mark is still printed.
            Book.Run(G, "PRINT=Missing, Mark:")
            Assert.True(Shows(Bmp, New Rectangle(0, 0, 100, 100), Color.Red))
            ' T=10 moves x by 10. The blank first argument of SCALE leaves x at scale 1 while y
            ' scales by 2, giving elements {1, 0, 0, 2, 10, 0}.
            Book.Run(G, "T=10: SCALE=,2:")
            Assert.Equal({1.0!, 0, 0, 2.0!, 10.0!, 0}, G.Transform.Elements)
            ' After RESET, a translate of (0, 5) and a 90-degree rotation round to {0, 1, -1, 0,
            ' 0, 5}, and A=ON switches on anti-aliased text.
            Book.Run(G, "RESET: TRANSLATE=,5: ROTATE=90: A=ON")
            Assert.Equal({0, 1, -1, 0, 0, 5}, G.Transform.Elements.Select(Function(E) CInt(Math.Round(E))))
            Assert.Equal(Text.TextRenderingHint.AntiAlias, G.TextRenderingHint)
            ' RS resets the transform just as RESET does, and A=OFF returns text rendering to
            ' SystemDefault.
            Book.Run(G, "RS: A=OFF")
            Assert.True(G.Transform.IsIdentity)
            Assert.Equal(Text.TextRenderingHint.SystemDefault, G.TextRenderingHint)
        End Using
        ' An outline page's text is as tall as the same font printed solid.
        Book.Add("Outline", New PML.Page.OutlinePage With {.Text = "■", .Font = New Font(FontFamily.GenericSansSerif, 20), .ForeColor = Color.Blue, .SubColor = Color.Blue, .Locate = New Point(10, 10)})
        ' A page is printed on a fresh 100×100 bitmap. The height is the last row holding the
        ' colour minus the first, so a glyph spanning rows 12 to 31 gives 19.
        Dim Height = Function(Key As String, Colour As Color) As Integer
                         Using Bmp As New Bitmap(100, 100), G As Graphics = Graphics.FromImage(Bmp)
                             Book.Run(G, "PRINT=" & Key)
                             Dim Rows = Enumerable.Range(0, 100).Where(Function(Y) Shows(Bmp, New Rectangle(0, Y, 100, 1), Colour))
                             Return Rows.Max - Rows.Min
                         End Using
                     End Function
        Dim Solid As Integer = Height("Mark", Color.Red)
        ' Two pixels of slack are allowed either way.
        Assert.InRange(Height("Outline", Color.Blue), Solid - 2, Solid + 2)
    End Sub

    <Fact>
    Public Sub Battery_ClampsAndAnEmptyOneFallsAwayAndComesBackFull()
        OnUi(Sub()
                 Main()
                 Dim Cell As New Battery
                 Cell.Initialize(New Point(4, 4))
                 ' Initialize gives full power at the given point, with status Ok.
                 Assert.Equal((Battery.FullChargeMeter, New Point(4, 4), Battery.StatusNo.Ok), (Cell.Power, Cell.Locate, Cell.Status))
                 ' Power is clamped: one above full reads back as full, and below zero reads 0 and
                 ' turns the status to Out.
                 Cell.Power = Battery.FullChargeMeter + 1
                 Assert.Equal(Battery.FullChargeMeter, Cell.Power)
                 Cell.Power = -1
                 Assert.Equal((0, Battery.StatusNo.Out), (Cell.Power, Cell.Status))
                 Dim Ticks As Integer = 0
                 ' The loop is capped at 200 ticks so it cannot hang; more than 30 ticks must pass
                 ' in Out.
                 Do While Cell.Status = Battery.StatusNo.Out AndAlso Ticks < 200
                     Cell.Behavior() : Ticks += 1
                 Loop
                 Assert.True(Ticks > 30, "it falls off the bottom of the field first")
                 ' Ready then lasts until the battery is back to Ok, with 400 ticks in all as the
                 ' cap.
                 Do While Cell.Status = Battery.StatusNo.Ready AndAlso Ticks < 400
                     Cell.Behavior() : Ticks += 1
                 Loop
                 ' The battery returns full to its starting point (4, 4).
                 Assert.Equal((Battery.FullChargeMeter, New Point(4, 4), Battery.StatusNo.Ok), (Cell.Power, Cell.Locate, Cell.Status))
             End Sub)
    End Sub

    <Fact>
    Public Sub MoveAngle_CostsByJointAndMovesTheNetWithTheArm()
        Dim Arm As New MHT With {.Position = New Point(300, 300)}
        Arm.myBattery.Initialize(Point.Empty)
        Arm.ActiveArm = 1
        ' Moving joint 1 by -3 costs 2 per degree, so 6 in total. Joint 2 turns with it, and joint
        ' 0 stays at 0.
        Arm.MoveAngle(-3)
        Assert.Equal(Battery.FullChargeMeter - 2 * 3, Arm.myBattery.Power)
        Assert.Equal({0, -3, -3}, Arm.myArm.Select(Function(A) A.Angle))
        ' Each joint starts where the one before it ends.
        Assert.Equal(Arm.myArm(0).Cap, Arm.myArm(1).Anchor)
        ' The net sits 4 plus its radius beyond the last joint's end, in that joint's direction.
        Assert.Equal(Point.Round(MathEx.CircleMotion(Arm.myArm(2).Cap, 4 + Net.Radius, -3)), Arm.myNet.Locate)
        Arm.ActiveArm = 0
        ' Passing False moves the arm without spending power, so the total stays at full minus 6.
        ' The +5 on joint 0 carries down the chain, giving {5, 2, 2}.
        Arm.MoveAngle(5, False)
        Assert.Equal({5, 2, 2}, Arm.myArm.Select(Function(A) A.Angle))
        Assert.Equal(Battery.FullChargeMeter - 6, Arm.myBattery.Power)
        ' With no joint selected, or with an empty battery, the angles do not change.
        Arm.ActiveArm = -1
        Arm.MoveAngle(5)
        Arm.ActiveArm = 2 : Arm.myBattery.Power = 0
        Arm.MoveAngle(5)
        Assert.Equal({5, 2, 2}, Arm.myArm.Select(Function(A) A.Angle))
    End Sub

    <Fact>
    Public Sub Generator_FourPollenMakeOneChargeThenGo()
        Dim Power As New Generator
        For I As Integer = 1 To 6
            Power.myPollen.Add(New PollenCatch(Point.Empty))
            ' Three grains are not enough to start generating.
            If I = 3 Then Power.Generate() : Assert.False(Power.Generating)
        Next
        Power.Generate()
        Dim Charges As New List(Of Integer)
        For Tick As Integer = 1 To 30
            Power.Behavior()
            If Power.GeneratedPower Then Charges.Add(Tick)
        Next
        ' Of 30 ticks, only tick 25 reports a charge.
        Assert.Equal({25}, Charges)
        ' The charge uses 4 of the 6 grains, leaving 2, and generating stops.
        Assert.Equal((2, False), (Power.myPollen.Count, Power.Generating))
        Power.myPollen.AddRange({New PollenCatch(Point.Empty), New PollenCatch(Point.Empty)})
        Power.Generate() : Power.Behavior()
        ' Dropping to three grains mid-run stops generating on the next tick.
        Power.myPollen.RemoveAt(0) : Power.Behavior()
        Assert.Equal((3, False), (Power.myPollen.Count, Power.Generating))
    End Sub

    <Fact>
    Public Sub Nose_TwoBreathedInSneezeAndAStreakRaisesStressUntilItEnds()
        Dim Sneezer As New Nose
        Sneezer.Initialize()
        ' A single breathed-in grain does not start a sneeze.
        Sneezer.Absorbed = 1 : Sneezer.Behavior()
        Assert.False(Sneezer.Sneezing)
        Sneezer.Absorbed = 4
        Dim Stress As New List(Of Integer), Shot As Boolean, Wave As Boolean
        For Tick As Integer = 1 To 200
            Sneezer.Behavior()
            Shot = Shot OrElse Sneezer.myCannon.Enabled : Wave = Wave OrElse Sneezer.myShockWave.Enabled
            If Stress.Count = 0 OrElse Stress.Last <> Sneezer.Stress Then Stress.Add(Sneezer.Stress)
        Next
        Assert.True(Shot AndAlso Wave)
        ' Over 200 ticks, stress goes from 0 to 1 and back to 0. Only changes are recorded, so the
        ' list holds each level once in order.
        Assert.Equal({0, 1, 0}, Stress)
        Assert.Equal((0, False), (CInt(Sneezer.Absorbed), CBool(Sneezer.Sneezing)))
    End Sub

    <Fact>
    Public Sub PollenFloat_LaunchSlowsIntoFloatThenWindAndBreathMoveIt()
        ' A fixed seed makes the launch length the same on every run.
        RandomGenerator.Random = New Random(7)
        Dim Grain As New PollenFloat(New Point(300, 300)) With {.Locate = New Point(300, 200), .Status = PollenFloat.StatusNo.Launch}
        Dim Ticks As Integer = 0
        Do While Grain.Status = PollenFloat.StatusNo.Launch
            Grain.Behavior(0, 0) : Ticks += 1
        Loop
        ' The launch slows into floating after 8 to 14 ticks.
        Assert.InRange(Ticks, 8, 14)
        Dim Angle As Single = Grain.Angle, Distance As Single = Grain.Distance
        ' The angle moves by 10, wrapping at 360, and the distance moves by -5. The position is
        ' then recomputed around the centre (300, 300) that the grain was made with.
        Grain.Behavior(10, -5)
        Assert.Equal((Angle + 10) Mod 360, Grain.Angle, 3)
        Assert.Equal(Distance - 5, Grain.Distance, 3)
        Assert.Equal(MathEx.CircleMotion(New Point(300, 300), Grain.Distance, Grain.Angle), Grain.Locate)
    End Sub

    <Fact>
    Public Sub Buzzer_SheetsHaveTheirLengthsAndANewOneDropsTheOld()
        ' Volume 0 keeps the sheets silent while they are stepped.
        Dim Sound As New Buzzer With {.Volume = 0}
        Dim Steps = Function() As Integer
                        Dim Count As Integer = 0
                        Do While Sound.Status
                            Sound.Play() : Count += 1
                        Loop
                        Return Count
                    End Function
        Dim Lengths As New List(Of Integer)
        For Each Sheet As Buzzer.PatternIndex In {Buzzer.PatternIndex.AlarmLow, Buzzer.PatternIndex.AlarmHi, Buzzer.PatternIndex.BatterySet, Buzzer.PatternIndex.BatteryEmpty}
            ' AlarmLow is set first and then replaced, so each length counts only the sheet set
            ' last, including AlarmLow set over itself.
            Sound.SetSheet(Buzzer.PatternIndex.AlarmLow)
            Sound.SetSheet(Sheet)
            Lengths.Add(Steps())
        Next
        ' The lengths in steps are 30, 30, 5 and 3.
        Assert.Equal({30, 30, 5, 3}, Lengths)
    End Sub

    <Fact>
    Public Sub Result_TiesRankBelowAndTooLittleDoesNotRank()
        OnUi(Sub()
                 ' The first ranking leaves room below 7000; the second is full of 9000s.
                 For Each Scores As Integer() In {New Integer() {9000, 7000, 0, 0, 0}, New Integer() {9000, 9000, 9000, 9000, 9000}}
                     SetRows(Scores)
                     NewGame()
                     Floating.Clear()
                     SetField("Price", 7001)
                     CallForm("GameMain")
                     CallForm("Result")
                     Assert.Equal(7000, CInt(Field("Price")))
                     ' 7000 ties second place and ranks below it, at index 2. Against five 9000s
                     ' the result is 5, one past the last index, meaning no place, and the
                     ' headline changes.
                     Assert.Equal(If(Scores(4) = 0, 2, 5), CInt(Field("RankIn")))
                     Assert.StartsWith(If(Scores(4) = 0, "★ 特報 ★", "▼ 日報 ▼"), Page("Total").Text)
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub RankingEntry_AnEmptyNameAsksAgainOnNoAndIsAnonymousOnYes()
        OnUi(Sub()
                 Main()
                 SetRows(5, 4, 3, 2, 1)
                 ' RankIn 0 is the top place.
                 SetField("Price", 9) : SetField("RankIn", CByte(0))
                 ' An empty name followed by No asks for the name again. An empty name followed by
                 ' Yes takes the anonymous name.
                 Dim Titles = Answering(Sub() CallForm("RankingRegestration"), "", "No", "", "Yes")
                 Assert.Equal({"エース組合員入り", "匿名希望さんへ", "エース組合員入り", "匿名希望さんへ"}, Titles)
                 ' The anonymous name goes into the top row and is also kept as LastName.
                 Assert.Equal((9, "匿名希望"), Rows()(0))
                 Assert.Equal("匿名希望", Field("LastName"))
             End Sub)
    End Sub

    <Fact>
    Public Sub DataLoad_ABadScoreShowsTheErrorAndKeepsTheRowsReadSoFar()
        OnUi(Sub()
                 Main()
                 ' The second line's score is not a number.
                 IO.File.WriteAllLines(SavePath(), {"300" & vbTab & "甲", "x" & vbTab & "乙", "100" & vbTab & "丙"}, Text.Encoding.GetEncoding("shift_jis"))
                 DirectCast(Field("Ranking"), IList).Clear()
                 Dim Titles = Answering(Sub() CallForm("DataLoad"), "OK")
                 IO.File.Delete(SavePath())
                 Assert.Equal({"セーブファイル読み込みエラー"}, Titles)
                 ' Reading stops at the bad line: the first row is kept and the third is never
                 ' read.
                 Assert.Equal({(300, "甲")}, Rows())
             End Sub)
    End Sub

    <Fact>
    Public Sub Play_CaughtPollenChargeTheBatteryAndAnEmptyOneIsReplacedForAHundred()
        OnUi(Sub()
                 Dim Arm As MHT = NewGame()
                 ' One grain is left floating, since an empty list ends the game as cleared, as
                 ' Job04 shows.
                 Floating.Clear() : Floating.Add(New PollenFloat(Point.Empty))
                 Arm.myBattery.Power = 500
                 For I As Integer = 1 To 4
                     Arm.myNet.CatchedPollen(Arm.myNet.Locate)
                 Next
                 WithFrames(Sub(Frame) If Frame = 30 Then SetStatus("Title"),
                            Sub() CallForm("GameMain"))
                 ' 500 becomes 680 over the 30 frames, as the four caught grains make one charge,
                 ' and EcoBonus counts it.
                 Assert.Equal(680, Arm.myBattery.Power)
                 Assert.Equal(1, DirectCast(Field("EcoBonus"), ReachInteger).Value)
                 SetStatus("Play")
                 Arm.myBattery.Power = 0
                 Dim Parked As Boolean, Price As Integer = Field("Price"), Frames As Integer
                 WithFrames(Sub(Frame)
                                ' Parked records that the arm was ever released with no joint
                                ' selected. The run ends once a joint is selected again, or after
                                ' 300 frames.
                                Parked = Parked OrElse Arm.ActiveArm < 0
                                If Parked AndAlso Arm.ActiveArm >= 0 OrElse Frame > 300 Then SetStatus("Title") : Frames = Frame
                            End Sub,
                            Sub() CallForm("GameMain"))
                 Assert.True(Parked)
                 ' The replacement battery is full at (4, 4), and joint 0 is selected again.
                 Assert.Equal((0, Battery.FullChargeMeter, New Point(4, 4)), (Arm.ActiveArm, Arm.myBattery.Power, Arm.myBattery.Locate))
                 ' The money falls by one per frame of the run, as in Job03, plus 100 for the
                 ' battery.
                 Assert.Equal(Price - Frames - 100, CInt(Field("Price")))
                 Assert.Equal(0, DirectCast(Field("EcoBonus"), ReachInteger).Value)
             End Sub)
    End Sub

    <Fact>
    Public Sub ReachInteger_KeepsItsHighMark()
        Dim Bonus As New ReachInteger(0)
        Bonus.Value = 3
        ' Raising the value above the previous high flags Max.
        Assert.Equal(ReachInteger.RenewalMask.Max, Bonus.GetRenewalFlag)
        Bonus.Value = 0
        ' Dropping back to 0 keeps the high mark at 3 and clears the flag.
        Assert.Equal((0, 3, ReachInteger.RenewalMask.Nothing), (Bonus.Value, Bonus.GetHigh, Bonus.GetRenewalFlag))
    End Sub

    <Fact>
    Public Sub MathEx_DistancesAndAnglesThatTheHitsUse()
        Assert.Equal(5.0, MathEx.GetDistance_P2P(0, 0, 3, 4))
        ' (5, 4) lies over the segment from (0, 0) to (10, 0), 4 away.
        Assert.Equal(4.0, MathEx.GetDistance_P2LL(5, 4, 0, 0, 10, 0))
        ' Past the segment's end, the distance is to the nearest endpoint (10, 0): √(25 + 9) =
        ' √34.
        Assert.Equal(Math.Sqrt(34), MathEx.GetDistance_P2LL(15, 3, 0, 0, 10, 0), 6)
        ' With True, a point whose foot falls outside the segment gives -1.
        Assert.Equal(-1.0, MathEx.GetDistance_P2LL(15, 3, 0, 0, 10, 0, True))
        ' The infinite line through the same two points is 4 from (15, 4).
        Assert.Equal(4.0!, MathEx.GetDistance_P2L(15, 4, 0, 0, 10, 0))
        Assert.Equal(New Point(0, 10), MathEx.CircleMotion(New Point(0, 0), 10, 90))
        ' Angles are in degrees from 0 to 360, growing toward +y, so (0, -1) gives 270.
        Assert.Equal({45.0, 135.0, 225.0, 315.0, 270.0}, {New Point(1, 1), New Point(-1, 1), New Point(-1, -1), New Point(1, -1), New Point(0, -1)}.Select(Function(P) Math.Round(MathEx.GetAngle(Point.Empty, P), 6)))
    End Sub
End Class
