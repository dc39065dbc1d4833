''' <summary>
''' Builds a small star-shaped pollen sprite and draws it centred on Locate. PollenFloat flies
''' outward after a launch, then orbits a field centre by an angle and distance nudged on each
''' Behavior call. PollenCatch keeps its angle and distance to a net, so moving the net carries the
''' pollen along. Both convert between the cartesian Locate and polar values around their centre.
''' </summary>
Public Class Pollen
 Public Const Radius As Byte = 5, Projection As Byte = 2

 Private GrpPage As GameCommon.GraphicUnit
 Private _Locate As Point

 Public Sub New()
  MakeGraphic()
 End Sub

 Private Sub MakeGraphic()
  GrpPage = New GameCommon.GraphicUnit(17, 17)
  With GrpPage.Grp
   Dim myPoints(15) As PointF, myCenter As Point = GrpPage.Center
   Dim myRadian As Single = 360 / 16
   Dim myRadius As Byte
   For I As Byte = 0 To 16 - 1
    ' True converts to -1, so even indices get radius 5 + 2 = 7 and odd ones 5, alternating spikes
    ' and notches over 16 points 22.5 degrees apart.
    myRadius = Radius - (Projection * (I Mod 2 = 0))
    myPoints(I) = GameCommon.MathEx.CircleMotion(myCenter, myRadius, myRadian * I)
   Next
   Dim hBrush As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.Divot, Color.Goldenrod, Color.Gold)
   .FillPolygon(hBrush, myPoints)
   hBrush.Dispose()
   .DrawPolygon(Pens.DarkOrange, myPoints)
  End With
 End Sub

 Public Overridable Property Locate() As Point
  Get
   Return _Locate
  End Get
  Set(ByVal Value As Point)
   _Locate = Value
  End Set
 End Property

 Public Sub Draw(ByVal Grp As Graphics)
  With Grp
   ' Subtracting the bitmap's centre makes Locate the sprite's middle rather than its corner.
   .DrawImage(GrpPage.Bmp, Locate - GrpPage.Center)
  End With
 End Sub

 Public Sub CopyClipboard()
  If GrpPage.Bmp Is Nothing = False Then
   Clipboard.SetImage(GrpPage.Bmp)
  End If
 End Sub
End Class

Public Class PollenFloat
 Inherits Pollen

 Private _Status As StatusNo, FieldCenter As Point, _Angle As Single, _Distance As Single
 Private LaunchCourse As Integer, LaunchSpeed As Byte

 Public Sub New(ByVal FieldCenterLocate As Point)
  _Status = StatusNo.[Nothing]
  FieldCenter = FieldCenterLocate
 End Sub

 Public Property Status() As StatusNo
  Get
   Return _Status
  End Get
  Set(ByVal Value As StatusNo)
   _Status = Value
   ' Each assignment of Launch picks a new course from 0 to 359 and a speed from 8 to 14.
   If Value = StatusNo.Launch Then
    LaunchCourse = RandomGenerator.Random.Next(360)
    LaunchSpeed = RandomGenerator.Random.Next(8, 15)
   End If
  End Set
 End Property
 Public ReadOnly Property Angle() As Single
  Get
   Return _Angle
  End Get
 End Property
 Public ReadOnly Property Distance() As Single
  Get
   Return _Distance
  End Get
 End Property

 Public Sub Behavior(ByVal Wind As Single, ByVal Breath As Single)
  Select Case Status
   Case StatusNo.Launch
    ' The pollen steps LaunchSpeed units along the course and slows by one per call, so speed 8
    ' covers 8+7+...+1 = 36 units over 8 calls before switching to Float.
    Locate = Point.Truncate(GameCommon.MathEx.CircleMotion(Locate, LaunchSpeed, LaunchCourse))
    LaunchSpeed -= 1
    If LaunchSpeed <= 0 Then
     Status = StatusNo.Float : ConvLocate2Parameter()
    End If

   Case StatusNo.Float
    SetLocateParameter(_Angle + Wind, _Distance + Breath)

   Case StatusNo.Put
    ' Switches to Float and derives angle and distance from the current Locate, so floating
    ' resumes from wherever the pollen now is.
    Status = StatusNo.Float : ConvLocate2Parameter()
  End Select
 End Sub

 Private Sub ConvLocate2Parameter()
  _Angle = GameCommon.MathEx.GetAngle(FieldCenter, Locate, False)
  _Distance = GameCommon.MathEx.GetDistance_P2P(FieldCenter.X, FieldCenter.Y, Locate.X, Locate.Y)
 End Sub

 Private Sub SetLocateParameter(ByVal NewAngle As Single, ByVal NewDistance As Single)
  ' Wraps the angle into 0 to 360, e.g. -10 becomes 350 and 370 becomes 10; angles at or below
  ' -360 stay negative.
  _Angle = (NewAngle + 360) Mod 360
  _Distance = NewDistance
  Locate = GameCommon.MathEx.CircleMotion(FieldCenter, _Distance, _Angle)
 End Sub

 Public Enum StatusNo As Byte
  [Nothing]
  Launch
  Float
  Put
 End Enum
End Class

Public Class PollenCatch
 Inherits Pollen

 Private _Status As StatusNo, _NetCenter As Point, _Angle As Single, _Distance As Single

 Public Sub New(ByVal NetLocate As Point)
  _Status = StatusNo.[Nothing]
  _NetCenter = NetLocate
 End Sub

 Public Property Status() As StatusNo
  Get
   Return _Status
  End Get
  Set(ByVal Value As StatusNo)
   _Status = Value
  End Set
 End Property
 Public WriteOnly Property NetCenter As Point
  Set(value As Point)
   _NetCenter = value
   ' Moving the net re-places the pollen at the same angle and distance from the new centre.
   SetLocateParameter()
  End Set
 End Property
 Public Overrides Property Locate As Point
  Get
   Return MyBase.Locate
  End Get
  Set(value As Point)
   MyBase.Locate = value
   ' While catching, each move re-derives angle and distance from the net.
   If Status = StatusNo.Catching Then ConvLocate2Parameter()
  End Set
 End Property
 Public ReadOnly Property Angle() As Single
  Get
   Return _Angle
  End Get
 End Property
 Public ReadOnly Property Distance() As Single
  Get
   Return _Distance
  End Get
 End Property

 Private Sub ConvLocate2Parameter()
  _Angle = GameCommon.MathEx.GetAngle(_NetCenter, Locate, False)
  _Distance = GameCommon.MathEx.GetDistance_P2P(_NetCenter.X, _NetCenter.Y, Locate.X, Locate.Y)
 End Sub

 Private Sub SetLocateParameter()
  Locate = GameCommon.MathEx.CircleMotion(_NetCenter, _Distance, _Angle)
 End Sub

 Public Enum StatusNo As Byte
  [Nothing]
  Catching
  Catched
 End Enum
End Class
