''' <summary>
''' Models a chain of three arms with a net and a battery. Position places arm 0, and each later arm
''' is anchored to the previous arm's Cap. MoveAngle rotates the active arm and every arm after it,
''' charges the battery by how many arms moved, and then places the net just past the last arm's
''' tip.
''' </summary>
Public Class MHT
    Public Const LeasePrice As Byte = 1
    Public myArm(2) As Arm
    Public myNet As New Net
    Public myBattery As Battery
    Private _ActiveArm As Integer
#Region "Property"
    Public Property ActiveArm() As Integer
        Get
            Return _ActiveArm
        End Get
        Set(ByVal Value As Integer)
            _ActiveArm = Value
        End Set
    End Property
    Public Property Position() As Point
        Get
            Return Point.Round(myArm(0).Anchor)
        End Get
        Set(ByVal Locate As Point)
            myArm(0).Anchor = Locate
        End Set
    End Property
    Public ReadOnly Property ArmLength() As Byte
        Get
            Return myArm.Length
        End Get
    End Property
#End Region
    'Constructor Define
    Public Sub New()
        ' Reach and width shrink toward the tip. Arms 1 and 2 keep anchors at the origin until a
        ' MoveAngle call reaches them.
        myArm(0) = New Arm(106, 8)
        myArm(1) = New Arm(90, 6)
        myArm(2) = New Arm(74, 4)
        myBattery = New Battery
    End Sub
#Region "Method Entity"
    Public Sub MoveAngle(ByVal MoveValue As Integer, Optional ByVal Battery As Boolean = True)
        ' A negative ActiveArm turns movement off.
        If _ActiveArm < 0 Then Exit Sub
        If Battery Then
            If myBattery.Power = 0 Then Exit Sub
            ' The cost is the number of arms moved times the step size, so active arm 0 with step
            ' 3 costs 9. Only a power of exactly zero blocks the move.
            myBattery.Power -= (myArm.Length - ActiveArm) * Math.Abs(MoveValue)
        End If
        For loopIndex As Byte = CByte(_ActiveArm) To myArm.Length - 1
            With myArm(loopIndex)
                ' Re-anchoring before rotating keeps each arm attached to its parent's tip after
                ' the parent has moved.
                If loopIndex > 0 Then .Anchor = myArm(loopIndex - 1).Cap
                .Angle += MoveValue : End With
        Next
        ' The net's centre sits HalfWidth + Radius, that is 4 + 16 = 20 px, past arm 2's tip along
        ' its angle, so the net's ring meets the arm's end.
        myNet.Locate = Point.Round(GameCommon.MathEx.CircleMotion(myArm(2).Cap, myArm(2).HalfWidth + Net.Radius, myArm(2).Angle))
    End Sub
    Public Sub Draw(ByVal Grp As Graphics)
        With Grp
            ' Arms are drawn in index order so outer arms paint over inner ones, and the net goes
            ' on top.
            myArm(0).Draw(Grp, ActiveArm = 0)
            myArm(1).Draw(Grp, ActiveArm = 1)
            myArm(2).Draw(Grp, ActiveArm = 2)
            myNet.Draw(Grp)
        End With
    End Sub
#End Region

End Class
