' Animates an expanding ring: Occur enables it at a chosen speed, each Behavior call grows its
' radius, and Draw strokes it around Locate. Strokes of width 5, 3 and 1 on the same ellipse give
' it a layered edge.
Imports System.Math
Imports Pollen.GameCommon

Public Class ShockWave
 Private _Enabled As Boolean
 Private _Locate As Point
 Private _Range As Integer
 Private _Speed As SpeedLevel

 Public Sub Initialize()
  _Enabled = False
  _Range = 0
  _Speed = SpeedLevel.Middle
 End Sub

 Public ReadOnly Property Enabled() As Boolean
  Get
   Return _Enabled
  End Get
 End Property
 Public Property Locate() As Point
  Get
   Return _Locate
  End Get
  Set(ByVal Value As Point)
   _Locate = Value
  End Set
 End Property
 Public Property Range() As Integer
  Get
   Return _Range
  End Get
  Set(ByVal Value As Integer)
   _Range = Value
  End Set
 End Property
 Public Sub Occur(ByVal Level As SpeedLevel)
  _Speed = Level
  _Enabled = True
 End Sub

 Public Sub Behavior()
  If _Enabled = True Then
   ' The first step after Occur jumps from 0 to Nose.Radius, and later steps add 16, 32 or 64.
   ' Once the range is 351 or more, the next call disables and resets the wave. Occur does not
   ' reset Range, so calling it mid-wave continues from the current radius.
   If _Range >= 351 Then
    _Enabled = False
    _Range = 0
   ElseIf _Range = 0 Then
    _Range = Nose.Radius
   Else
    _Range += _Speed
   End If
  End If
 End Sub

 Public Sub Draw(ByVal Grp As Graphics)
  If Not _Enabled Then Exit Sub
  Dim myRectangle As Rectangle
  With Grp
   myRectangle = GraphicMethodEx.convCircle(Locate, _Range, 1)
   Using OuterPen As New Pen(Color.LightSkyBlue, 5), InnerPen As New Pen(Color.SkyBlue, 3)
    .DrawEllipse(OuterPen, myRectangle)
    .DrawEllipse(InnerPen, myRectangle)
   End Using
   .DrawEllipse(Pens.DeepSkyBlue, myRectangle)
  End With
 End Sub

 Public Enum SpeedLevel As Byte
  Low = 16
  Middle = 32
  Hi = 64
 End Enum
End Class
