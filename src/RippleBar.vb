''' <summary>
''' Shows a current value and a held peak as two bars starting at the Minimum mark, with vertical
''' marks at the Minimum and Maximum offsets from Locate. A higher NowValue raises the peak at once;
''' otherwise each assignment counts one hold step, and after Hold steps the peak drops to the
''' current value. With Hold 3, the values 10,5,5,5,5 keep the peak at 10 until the fifth
''' assignment. The constructor resets MaxValue and HoldCounter after setting NowValue, undoing that
''' setter's side effects.
''' </summary>
Public Class RippleBar
 Private _NowValue, MaxValue, HoldCounter, HoldTime, MinimumLine, MaximumLine As Long, _Locate As Point

 Public Sub New(ByVal Minimum As Long, ByVal Maximum As Long, ByVal Hold As Long)
  MinimumLine = Minimum : MaximumLine = Maximum : HoldTime = Hold
  NowValue = 0 : MaxValue = NowValue : HoldCounter = 0 : Me.Locate = New Point(0, 0)
 End Sub

 Public Property NowValue() As Long
  Get
   Return _NowValue
  End Get
  Set(ByVal Value As Long)
   _NowValue = Value
   If MaxValue < _NowValue OrElse HoldCounter = HoldTime Then
    MaxValue = _NowValue : HoldCounter = 0
   Else
    HoldCounter += 1
   End If
  End Set
 End Property
 Public Property Locate() As Point
  Get
   Return _Locate
  End Get
  Set(ByVal Value As Point)
   _Locate = Value
  End Set
 End Property

 Public Sub Draw(ByVal Grp As Graphics)
  Dim myPoint As Point
  Dim myRectangle As Rectangle
  With Grp
   myPoint = New Point(Locate.X + MaximumLine, Locate.Y)
   .DrawLine(Pens.White, myPoint, myPoint + New Size(0, 16))
   myPoint = New Point(Locate.X + MinimumLine, Locate.Y)
   .DrawLine(Pens.LightGray, myPoint, myPoint + New Size(0, 16))
   myRectangle = New Rectangle(myPoint.X, myPoint.Y + 6, MaxValue, 8)
   .FillRectangle(Brushes.DarkRed, myRectangle)
   .DrawRectangle(Pens.DarkRed, myRectangle)
   myRectangle = New Rectangle(myPoint.X, myPoint.Y + 2, NowValue, 8)
   .FillRectangle(Brushes.Red, myRectangle)
   .DrawRectangle(Pens.Red, myRectangle)
  End With
 End Sub
End Class
