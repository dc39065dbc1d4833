' Paces a loop to a target frame rate. The caller calls Start once and then Wait at the end of
' every frame. Wait sleeps or pumps messages until the frame's time budget is spent, then restarts
' the Stopwatch for the next frame. Each budget is the nominal frame time plus a correction
' carried over from how long the previous frame really took. Wait also counts calls to report
' frames per second.
Imports System.Threading
Public Class FrameRateController
    Private FrameProgressTime As New Stopwatch
    Private _Theory1FrameTime As Long
    Private _Practice1FrameTime As Long
    Private _AdjustTime As Long
    Private _ComputeProgressTime As Long
    Private _FPS As Integer
    Private FrameCount As Integer
    Private OneSecondTimer As Integer
    Private _SleepCount As Integer
    ''' <summary>
    ''' The rate is clamped to 1–1000 frames per second, and the nominal frame time is 1000 \ rate
    ''' milliseconds, so 60 gives 16.
    ''' </summary>
    Sub New(ByVal Value As Long)
        Select Case Value
            Case Is < 1
                Value = 1
            Case Is > 1000
                Value = 1000
        End Select
        _Theory1FrameTime = 1000 \ Value
        FrameCount = 0
    End Sub
    Public Sub Start()
        _AdjustTime = 0
        _ComputeProgressTime = 0
        _FPS = 0
        FrameCount = 0
        OneSecondTimer = Environment.TickCount
        _SleepCount = 0
        With FrameProgressTime
            .Reset()
            .Start()
        End With
    End Sub
    Public Sub [Stop]()
        FrameProgressTime.Stop()
    End Sub
    Public Sub Wait()
        FrameCount += 1
        ' FPS is the number of Wait calls counted within a window of at least one second.
        If Math.Abs(Environment.TickCount - OneSecondTimer) >= 1000 Then
            OneSecondTimer = Environment.TickCount
            _FPS = FrameCount
            FrameCount = 0
        End If
        _ComputeProgressTime = FrameProgressTime.ElapsedMilliseconds
        ' For example, with a nominal 16 ms and a previous frame of 18 ms, AdjustTime is -2 and
        ' this frame gets 14 ms. If the work already ran past the budget, the target becomes
        ' elapsed time + 1, so the frame still ends promptly.
        _Practice1FrameTime = _Theory1FrameTime + _AdjustTime
        If _Practice1FrameTime < _ComputeProgressTime Then
            _Practice1FrameTime = _ComputeProgressTime + 1
        End If
        _SleepCount = 0
        Do Until FrameProgressTime.ElapsedMilliseconds >= _Practice1FrameTime
            ' When more than 9 ms remain it sleeps 10 ms. Otherwise it only pumps messages in a
            ' busy loop, for finer timing near the deadline.
            If (_Practice1FrameTime - FrameProgressTime.ElapsedMilliseconds) > 9 Then
                Pause(10)
                _SleepCount += 1
            Else
                Pause(-1)
            End If
        Loop
        With FrameProgressTime
            Dim NowTime As Long = .ElapsedMilliseconds
            .Reset()
            .Start()
            ' The correction is taken from the whole frame, including the wait, so a frame that
            ' ran long shortens the next one by the same amount.
            _AdjustTime = _Theory1FrameTime - NowTime
        End With
    End Sub
    Public Shared Sub Pause(Optional ByVal MilliSeconds As Integer = 10)
        ' DoEvents keeps the window responsive while waiting. Passing -1 skips the sleep entirely.
        Application.DoEvents()
        If MilliSeconds > -1 Then
            Thread.Sleep(MilliSeconds)
        End If
    End Sub
#Region "Property's"
    Public ReadOnly Property GetFps() As Integer
        Get
            Return _FPS
        End Get
    End Property
    Public ReadOnly Property GetPractice1FrameTime() As Long
        Get
            Return _Practice1FrameTime
        End Get
    End Property
    Public ReadOnly Property GetAdjustTime() As Long
        Get
            Return _AdjustTime
        End Get
    End Property
    Public ReadOnly Property GetTheory1FrameTime() As Long
        Get
            Return _Theory1FrameTime
        End Get
    End Property
    Public ReadOnly Property GetProgressTime() As Long
        Get
            Return _ComputeProgressTime
        End Get
    End Property
    Public ReadOnly Property GetSleepCounter() As Long
        Get
            Return _SleepCount
        End Get
    End Property
#End Region
End Class
