''' <summary>
''' Plays short sound patterns one step at a time from a queue, either as PC-speaker beeps (Buzzer)
''' or as MIDI note-on messages sent through winmm (SoundMIDI). In each class, SetSheet fills the
''' queue and Play is then called repeatedly, each call removing and sounding one entry, so the
''' spacing between Play calls sets the rhythm. Buzzer entries carry a hertz value and a millisecond
''' duration, and entries with zero duration are silent steps. SoundMIDI opens the MIDI mapper in
''' its constructor, encodes each note as a short message, and releases the device in Midi_End.
''' </summary>
Public Class Buzzer

    ''' <summary>
    ''' Holds the pending steps: SetSheet refills it, Play takes one per call, and Status reports
    ''' whether any remain.
    ''' </summary>
    Private Sheet As New Queue(Of Note)
    Private _Volume As Integer = 1

    Public Sub New()
    End Sub

    ''' <summary>
    ''' These are hertz values for Console.Beep; Note.Frequency is typed by this enum, but SetSheet
    ''' also stores 800, which is not a member.
    ''' </summary>
    Public Enum DoReMi_O3 As Integer
        C = 262
        Cs = 277
        D = 294
        Ds = 311
        E = 330
        F = 349
        Fs = 370
        G = 392
        Gs = 415
        A = 440
        [As] = 466
        B = 494
    End Enum

    Public Structure Note
        Public Frequency As DoReMi_O3
        Public Duration As Integer
    End Structure

    Public Enum PatternIndex As Byte
        AlarmLow = 0
        AlarmHi = 1
        BatterySet = 2
        BatteryEmpty = 3
    End Enum

#Region " [Property] Volume, Status "

    Public Property Volume() As Integer
        Get
            Return _Volume
        End Get
        Set(ByVal value As Integer)
            _Volume = value
        End Set
    End Property

    ''' <summary>
    ''' True while at least one step is queued, so a caller can keep calling Play until this turns
    ''' False.
    ''' </summary>
    Public ReadOnly Property Status() As Boolean
        Get
            Return Sheet.Count > 0
        End Get
    End Property

#End Region

#Region " [Method] SetSheet, Play, CountReset "

    Public Sub SetSheet(ByVal Index As PatternIndex)

        ' Drops any unfinished pattern first, so a new pattern never mixes with an old one.
        Sheet.Clear()

        Dim enq As Note = Nothing

        Select Case Index

            Case PatternIndex.AlarmLow
                ' Builds 30 steps: one 800 Hz, 20 ms beep, then 29 zero-duration steps that Play
                ' skips, so the beep sounds once per 30 Play calls.
                For R As Byte = 0 To 29
                    Select Case R
                        Case 0
                            enq = Nothing
                            enq.Frequency = 800
                            enq.Duration = 20
                            Sheet.Enqueue(enq)
                        Case Else
                            enq = Nothing
                            enq.Duration = 0
                            Sheet.Enqueue(enq)
                    End Select
                Next

            Case PatternIndex.AlarmHi
                For R As Byte = 0 To 29
                    Select Case R
                        ' Steps 0 and 7 beep, giving two beeps in each 30-step cycle.
                        Case 0, 7
                            enq = Nothing
                            enq.Frequency = 800
                            enq.Duration = 20
                            Sheet.Enqueue(enq)
                        Case Else
                            enq = Nothing
                            enq.Duration = 0
                            Sheet.Enqueue(enq)
                    End Select
                Next

            ' Resetting enq to Nothing before each rest zeroes Frequency; the pattern queues C,
            ' rest, D, rest, F, five steps in all.
            Case PatternIndex.BatterySet
                enq.Frequency = DoReMi_O3.C
                enq.Duration = 20
                Sheet.Enqueue(enq)
                enq = Nothing
                enq.Duration = 0
                Sheet.Enqueue(enq)
                enq.Frequency = DoReMi_O3.D
                enq.Duration = 20
                Sheet.Enqueue(enq)
                enq = Nothing
                enq.Duration = 0
                Sheet.Enqueue(enq)
                enq.Frequency = DoReMi_O3.F
                enq.Duration = 20
                Sheet.Enqueue(enq)

            Case PatternIndex.BatteryEmpty
                enq.Frequency = DoReMi_O3.D
                enq.Duration = 20
                Sheet.Enqueue(enq)
                enq = Nothing
                enq.Duration = 0
                Sheet.Enqueue(enq)
                enq.Frequency = DoReMi_O3.C
                enq.Duration = 20
                Sheet.Enqueue(enq)

        End Select

    End Sub

    Public Sub Play()

        ' An empty queue makes Play a no-op.
        If Sheet.Count < 1 Then Exit Sub

        Dim deq As Note = Sheet.Dequeue

        ' A Volume of zero or less still dequeues the step but stays silent, so muting does not
        ' stall the pattern.
        If Me.Volume > 0 Then
            If deq.Duration > 0 Then
                ' Console.Beep rejects frequencies below 37 Hz, so such steps with a positive
                ' duration, including Frequency 0, wait for the duration instead of beeping.
                If deq.Frequency < 37 Then
                    System.Threading.Thread.Sleep(deq.Duration)
                Else
                    Console.Beep(deq.Frequency, deq.Duration)
                End If
            ElseIf deq.Duration = -1 Then
                Console.Beep()
            End If
        End If

    End Sub

    Public Sub Clear()
        Sheet.Clear()
    End Sub

#End Region

End Class

Public Class SoundMIDI

    Private Const MMSYSERR_NOERROR As Integer = 0 'MMSYSTEM関数の戻り値
    Private hMidiOut As IntPtr                  'MIDI出力用ハンドル

    Private Sheet As New Queue(Of NoteParameter)

#Region " [DllImport] "

    Public Structure NoteParameter
        Public Volume As Integer
        Public Note As DoReMi_O3
    End Structure

    ''' <summary>
    ''' winmm MIDI output functions; a zero return means success.
    ''' </summary>
    Public Declare Auto Function midiOutShortMsg Lib "winmm.dll" _
        (ByVal hMidiOut As IntPtr, ByVal dwMsg As UInteger) As UInteger

    Public Declare Auto Function midiOutGetNumDevs Lib "winmm.dll" () As Integer
    Public Declare Auto Function midiOutOpen Lib "winmm.dll" _
            (ByRef hmo As IntPtr, ByVal iDeviceIO As Integer, _
             ByVal dwCallback As Integer, ByVal dwCallbackInstance As Integer, _
             ByVal dwFlags As Integer) As UInteger
    Public Declare Auto Function midiOutReset Lib "winmm.dll" _
        (ByVal hMidiOut As IntPtr) As Integer

    Public Declare Auto Function midiOutClose Lib "winmm.dll" _
            (ByVal hMidiOut As IntPtr) As Integer

#End Region

#Region " "

    Public Enum DoReMi_O3
        C = 60
        Cs = 61
        D = 62
        Ds = 63
        E = 64
        F = 65
        Fs = 66
        G = 67
        Gs = 68
        A = 69
        [As] = 70
        B = 71
        Octave = 11
    End Enum

    Public Sub New()
        ' midi_set shows its own message before returning 0, so a failed open shows two messages
        ' and leaves hMidiOut unopened.
        If Me.midi_set = 0 Then
            MessageBox.Show("MIDIデバイスを開けません。")
        End If
    End Sub

    Private Function midi_set() As Integer

        Dim numDevs As Integer
        numDevs = midiOutGetNumDevs()
        If numDevs = 0 Then
            MessageBox.Show("MIDI音源を利用できません。")
            Return 0
        End If

        ' Device id -1 selects the MIDI mapper, and no callback is requested.
        If midiOutOpen(hMidiOut, -1, 0, 0, 0) <> 0 Then
            MessageBox.Show("MIDI音源がすでに使用されているか、その他の理由で使用できません。")
            Return 0
        End If

        Return 1

    End Function

#End Region

    Public Sub SetSheet()

        Sheet.Clear()

        ' Queues 30 ascending semitones from note 60 to 89, most of them beyond the named members,
        ' each at velocity 127.
        For Semitone As Byte = 0 To 29
            Dim enq As NoteParameter = Nothing
            enq.Volume = 127
            enq.Note = DoReMi_O3.C + Semitone
            Sheet.Enqueue(enq)
        Next

    End Sub

    Public Sub Play()

        If Sheet.Count < 1 Then Exit Sub

        Dim deq As NoteParameter = Sheet.Dequeue

        ' Only velocities below 128 are sent, because a MIDI data byte holds 0 to 127.
        If deq.Volume < 128 Then Me.Midi_On(deq.Volume, deq.Note)

    End Sub

    Public Sub Midi_On(ByVal Volume As Integer, ByVal Note As DoReMi_O3)

        Dim msg As UInteger

        ' Packs a note-on message for channel 0 with status 0x90 in the low byte, the note in the
        ' next byte and the velocity in the third; for example, velocity 127 and note 60 give
        ' 0x7F3C90.
        msg = CUInt(Volume * 65536 + Note * 256 + &H90)
        midiOutShortMsg(hMidiOut, msg)

        'チャンネル番号 メッセージの中の単位には16進数が必要
        'A 10 B 11 C 12 D 13 E 14 F 15

    End Sub

    Public Sub Midi_Off(ByVal Volume As Integer, ByVal Note As DoReMi_O3)

        Dim msg As UInteger

        ' Uses the same packing with status 0x80, which makes a note-off on channel 0.
        msg = CUInt(Volume * 65536 + Note * 256 + &H80)
        midiOutShortMsg(hMidiOut, msg)

    End Sub

    Public Sub Midi_End()
        ' The reset silences any sounding notes before the handle is closed.
        midiOutReset(hMidiOut)
        midiOutClose(hMidiOut)

    End Sub

End Class
