' Holds shared game helpers working in degrees with screen Y pointing down. These cover placing a
' point on a circle, rotating a point about a centre, distances from a point to a line, a segment
' or a point, and the angle of a point about a centre. MathEx also has boolean implication and
' equivalence and a swap. Three small state holders follow: an integer that tracks its running
' high and low, a counter that wraps around, and a mouse-state record.
Namespace GameCommon
Public Class MathEx
    ''' <summary>Rotating X,Y with Center</summary>
    ''' <param name="Center">Round of Point.</param>
    ''' <param name="Radius">The Radius are use. (Let user full select length)</param>
    ''' <param name="Angle">[0..359] Vector parameter Angle.</param>
    ''' <remarks>Vector define coordinate of (0,  0) never change <BR/>
    ''' The Radius are  use by cosine and sine's MUL make positive value. <BR/>
    ''' Positive value plus Center, Let X and Y depend on Center.</remarks>
    Public Shared Function CircleMotion(ByVal Center As Point, ByVal Radius As Single, ByVal Angle As Single) As Point
        ' Degrees are converted to radians. This overload rounds both coordinates to integers with
        ' CInt, which rounds .5 to the nearest even number.
        Dim TemporaryAngle As Single = CSng(Angle / 180 * Math.PI)
        Return New Point(CInt(Center.X + Radius * Math.Cos(TemporaryAngle)), _
                         CInt(Center.Y + Radius * Math.Sin(TemporaryAngle)))
    End Function
    Public Shared Function CircleMotion(ByVal Center As PointF, ByVal Radius As Single, ByVal Angle As Single) As PointF
        Dim TemporaryAngle As Single = CSng(Angle / 180 * Math.PI)
        Return New PointF(CSng(Center.X + Radius * Math.Cos(TemporaryAngle)), _
                          CSng(Center.Y + Radius * Math.Sin(TemporaryAngle)))
    End Function
    ''' <summary>
    ''' Rotates RollingPoint about Center with the standard 2D rotation, so (1,0) about the origin
    ''' by 90 gives (0,1). On screen this turns clockwise.
    ''' </summary>
    Public Shared Function RollMotion(ByVal Center As Point, ByVal RollingPoint As Point, ByVal Angle As Single) As PointF
        Dim TemporaryAngle As Single = CSng(Angle / 180 * Math.PI)
        Return New PointF(CSng((RollingPoint.X - Center.X) * Math.Cos(TemporaryAngle) _
            - (RollingPoint.Y - Center.Y) * Math.Sin(TemporaryAngle) + Center.X), _
            CSng((RollingPoint.X - Center.X) * Math.Sin(TemporaryAngle) _
            + (RollingPoint.Y - Center.Y) * Math.Cos(TemporaryAngle) + Center.Y))
    End Function
    ''' <summary>
    ''' Measures distance to the infinite line through the two points using the form M·x + N·y + O =
    ''' 0. If both line points coincide, the divisor is 0 and Single division gives NaN or infinity.
    ''' </summary>
    Public Shared Function GetDistance_P2L(ByVal Px As Integer, ByVal Py As Integer, ByVal Lx1 As Integer, ByVal Ly1 As Integer, ByVal Lx2 As Integer, ByVal Ly2 As Integer) As Single
        Dim M As Single = Ly1 - Ly2
        Dim N As Single = Lx2 - Lx1
        Dim O As Single = Lx1 * Ly2 - Lx2 * Ly1
        Dim myDistance As Single = CSng(Math.Sqrt(Math.Pow(M, 2) + Math.Pow(N, 2)))
        Return (Math.Abs(M * Px + N * Py + O)) / myDistance
    End Function
    ''' <summary>
    ''' NewR is P's projection onto the line, measured so that 0 is the first end and 1 the second.
    ''' Clamping it keeps the foot on the segment. For example, segment (0,0)-(10,0) with P at
    ''' (15,3) gives 1.5, clamped to 1, so the distance is √34 ≈ 5.83.
    ''' </summary>
    Public Shared Function GetDistance_P2LL(ByVal Px As Integer, ByVal Py As Integer, ByVal Lx1 As Integer, ByVal Ly1 As Integer, ByVal Lx2 As Integer, ByVal Ly2 As Integer, Optional ByVal ErrorMode As Boolean = False) As Double
        Dim DeltaX As Single = Lx2 - Lx1
        Dim DeltaY As Single = Ly2 - Ly1
        Dim L2 As Single = CSng(Math.Pow(DeltaX, 2) + Math.Pow(DeltaY, 2))
        Dim R As Single = DeltaX * (Lx1 - Px) + DeltaY * (Ly1 - Py)
        Dim NewR As Single = -R / L2
        If ErrorMode Then
            ' Error mode does no clamping. Any parameter whose floor is non-zero returns -1,
            ' meaning below 0 or at least 1, so a foot exactly on the second end is also rejected.
            If Int(NewR) Then Return -1
        Else
            If NewR < 0 Then
                NewR = 0
            ElseIf NewR > 1 Then
                NewR = 1
            End If
        End If
        Dim TraceX As Single = Lx1 + DeltaX * NewR
        Dim TraceY As Single = Ly1 + DeltaY * NewR
        ' The foot point is rounded to whole pixels before the distance is taken.
        Return GetDistance_P2P(Px, Py, CInt(TraceX), CInt(TraceY))
    End Function
    Public Shared Function GetDistance_P2P(ByVal Px1 As Integer, ByVal Py1 As Integer, ByVal Px2 As Integer, ByVal Py2 As Integer) As Double
        Return Math.Sqrt(Math.Pow(Px2 - Px1, 2) + Math.Pow(Py2 - Py1, 2))
    End Function
    ''' <summary>Get Locate on Center can create Angle,  the output unit: Degree</summary>
    Public Shared Function GetAngle(ByVal Center As Point, ByVal Locate As Point, Optional ByVal Radian As Boolean = False) As Double
        ' The result lies in [0, 360) and matches CircleMotion's convention. For example, (1,1)
        ' gives 45, (-1,1) gives 135, (-1,-1) gives 225 and (1,-1) gives 315.
        Dim NewLocate As Point = Locate - Center
        Dim Return_Angle As Double
        ' When X is zero, a point straight below gives 90 and straight above gives 270. Identical
        ' points also give 90.
        If NewLocate.X Then
            Return_Angle = Math.Atan(NewLocate.Y / NewLocate.X)
            If Return_Angle < 0 Then Return_Angle += Math.PI
        Else
            Return_Angle = Math.PI / 2
        End If
        If NewLocate.Y < 0 Or (NewLocate.Y = 0 And NewLocate.X < 0) Then Return_Angle += Math.PI
        If Not Radian Then Return_Angle = Return_Angle / Math.PI * 180
        Return Return_Angle
    End Function
#Region "CompareFunctionOperators Add & Update."
    ''' <summary>
    ''' Imp is False only when P is True and Q is False. Eqv is True when both inputs match.
    ''' </summary>
    Public Shared Function Imp(ByVal P As Boolean, ByVal Q As Boolean) As Boolean
        Return (Not P) Or Q
    End Function
    Public Shared Function Eqv(ByVal P As Boolean, ByVal Q As Boolean) As Boolean
        Return Not (P Xor Q)
    End Function
#End Region
#Region "Swap"
    ''' <summary>
    ''' Arguments of other types, such as Color, pass through Object and are converted back after
    ''' the call. That is how Arm swaps its two colours.
    ''' </summary>
    Public Shared Sub Swap(ByRef Value1 As Object, ByRef Value2 As Object)
        Dim TempValue As Object = Value1
        Value1 = Value2 : Value2 = TempValue
    End Sub
#End Region
End Class
''' <summary>Debug's Temporary Constant Lantency Value.</summary>
Public Class ReachInteger
    Private _NowValue As Integer
    Private _High As Integer
    Private _Low As Integer
    ''' <summary>
    ''' The flags describe only the latest assignment: each set raises a bit when the value breaks a
    ''' record and clears it otherwise. For example, start at 5, set 7 gives Max, set 6 gives
    ''' Nothing, and set 2 gives Min.
    ''' </summary>
    Private _Renewal As RenewalMask
    Public Enum RenewalMask As Byte
        [Nothing] = 0
        Max = 1
        Min = 2
    End Enum
    Public Sub New(ByVal DefaultValue As Integer)
        ' High and low both start at the default, so only values beyond it count as new records.
        Me._NowValue = DefaultValue : Me._High = DefaultValue : Me._Low = DefaultValue
        Me._Renewal = RenewalMask.Nothing
    End Sub
    Public Property Value() As Integer
        Get
            Return Me._NowValue
        End Get
        Set(ByVal nValue As Integer)
            Me._NowValue = nValue
            If Me._High < nValue Then
                Me._High = nValue : Me._Renewal = Me._Renewal Or RenewalMask.Max
            Else
                Me._Renewal = Me._Renewal And Not RenewalMask.Max
            End If
            If nValue < Me._Low Then
                Me._Low = nValue : Me._Renewal = Me._Renewal Or RenewalMask.Min
            Else
                Me._Renewal = Me._Renewal And Not RenewalMask.Min
            End If
        End Set
    End Property
    Public ReadOnly Property GetHigh() As Integer
        Get
            Return Me._High
        End Get
    End Property
    Public ReadOnly Property GetLow() As Integer
        Get
            Return Me._Low
        End Get
    End Property
    Public ReadOnly Property GetRenewalFlag() As RenewalMask
        Get
            Return Me._Renewal
        End Get
    End Property
End Class
''' <summary>The Gradient Counter's Class.</summary>
Public Class Counter
    ''' <summary>Counter</summary>
    Dim _Count As Integer
    ''' <summary>Maximum of Count.</summary>
    Dim _Maximum As Integer
    ''' <summary>Count is this time value is.</summary>
    Public Property CountValue() As Integer
        Get
            Return _Count
        End Get
        Set(ByVal Value As Integer)
            _Count = Value
        End Set
    End Property
    ''' <summary>Maximum is Counter's Next Start.</summary>
    Public Property SetMaximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal Value As Integer)
            _Maximum = Value
        End Set
    End Property
    ''' <summary>Up_Down Count.</summary>
    Public Function UpDown(ByVal Value As Integer) As Integer
        ' Steps the count and wraps it into [0, Maximum), so Maximum 4 with count 3 plus 1 gives
        ' 0, and count 0 minus 1 gives 3. Adding Maximum keeps the result non-negative only for
        ' steps no larger than Maximum. A Maximum of 0 makes the integer Mod throw.
        _Count = ((_Count + Value) + _Maximum) Mod (_Maximum)
        UpDown = _Count
    End Function
End Class
''' <summary>The Mouse's Parameter.</summary>
Public Class MouseParameter
    ''' <summary>Mouse Movie</summary>
    Public Locate As Point
    ''' <summary>Left_Button is Down</summary>
    Public LeftButton As Boolean

    ''' <summary>Right_Button is Down</summary>
    Public RightButton As Boolean

    ''' <summary>Center_Button is Down</summary>
    Public CenterButton As Boolean

    ''' <summary>Wheel's Value Change</summary>
    Public Wheel As Integer
End Class
End Namespace
