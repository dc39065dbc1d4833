' Holds the page records that Notebook stores and draws, with shared defaults in DefaultParameter.
' Each constructor copies the current defaults, so a new page's Font and StringFormat are the
' default objects themselves until replaced. The defaults must be assigned before pages are built,
' cloned or drawn. Clone first builds a page from the defaults, then overwrites every field,
' giving the copy its own Font and StringFormat so it can be changed or disposed without touching
' the source.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Namespace PML.Page
 ''' <summary>
 ''' Shared by every page and by Notebook's drawing of SimplePage; each field is empty or zero until
 ''' assigned.
 ''' </summary>
 Public Class DefaultParameter
  Public Shared defText As String, defFont As Font, defForeColor As Color, defSubColor As Color
  Public Shared defStartPoint As Point, defEndPoint As Point, defWidth As Integer
  Public Shared defLocate As Point, defExtent As Rectangle, defFormat As StringFormat
 End Class
 Public Class SolidPage
  Public Text As String, Font As Font, ForeColor As Color, Locate As Point, Format As StringFormat
  Public Sub New()   ' Default value is setting.
   Text = DefaultParameter.defText : Font = DefaultParameter.defFont : ForeColor = DefaultParameter.defForeColor : Locate = DefaultParameter.defLocate : Format = DefaultParameter.defFormat
  End Sub
  Public Function Clone() As SolidPage
   Dim Resuit As New SolidPage
   With Resuit
    ' Text, Font and Format must not be Nothing here, since each is cloned; String.Clone returns
    ' the same string instance.
    .Text = Text.Clone : .Font = Font.Clone : .ForeColor = ForeColor : .Locate = Locate : .Format = Format.Clone
   End With
   Return Resuit
  End Function
 End Class
 Public Class SimplePage
  ''' <summary>
  ''' Carries no font or format; Notebook draws it with clones of defFont and defFormat.
  ''' </summary>
  Public Text As String, ForeColor As Color, Locate As Point
  Public Sub New()
   Text = DefaultParameter.defText : ForeColor = DefaultParameter.defForeColor : Locate = DefaultParameter.defLocate
  End Sub
  Public Function Clone() As SimplePage
   Dim Resuit As New SimplePage
   With Resuit
    .Text = Text.Clone : .ForeColor = ForeColor : .Locate = Locate
   End With
   Return Resuit
  End Function
 End Class
 Public Class GradationPage
  ''' <summary>
  ''' StartPoint and EndPoint set the gradient line from ForeColor to SubColor, separate from
  ''' Locate, where the text starts.
  ''' </summary>
  Public Text As String, Font As Font, ForeColor As Color, SubColor As Color, StartPoint As Point, EndPoint As Point, Locate As Point, Format As StringFormat
  Public Sub New()
   Text = DefaultParameter.defText : Font = DefaultParameter.defFont : ForeColor = DefaultParameter.defForeColor : SubColor = DefaultParameter.defSubColor
   StartPoint = DefaultParameter.defStartPoint : EndPoint = DefaultParameter.defEndPoint : Locate = DefaultParameter.defLocate
   Format = DefaultParameter.defFormat
  End Sub
  Public Function Clone() As GradationPage
   Dim Resuit As New GradationPage
   With Resuit
    .Text = Text.Clone : .Font = Font.Clone : .ForeColor = ForeColor : .SubColor = SubColor : .StartPoint = StartPoint : .EndPoint = EndPoint : .Locate = Locate : .Format = Format.Clone
   End With
   Return Resuit
  End Function
 End Class
 Public Class OutlinePage
  ''' <summary>
  ''' SubColor and Width make the outline pen, and ForeColor fills the glyphs.
  ''' </summary>
  Public Text As String, Font As Font, ForeColor As Color, SubColor As Color, Width As Integer, Locate As Point, Format As StringFormat
  Public Sub New()
   Text = DefaultParameter.defText : Font = DefaultParameter.defFont : ForeColor = DefaultParameter.defForeColor : SubColor = DefaultParameter.defSubColor : Width = DefaultParameter.defWidth
   Locate = DefaultParameter.defLocate : Format = DefaultParameter.defFormat
  End Sub
  Public Function Clone() As OutlinePage
   Dim Resuit As New OutlinePage
   With Resuit
    .Text = Text.Clone : .Font = Font.Clone : .ForeColor = ForeColor : .SubColor = SubColor : .Width = Width : .Locate = Locate : .Format = Format.Clone
   End With
   Return Resuit
  End Function
 End Class
 Public Class ExtentPage
  ''' <summary>
  ''' Extent is the layout rectangle the text is drawn into, in place of a single Locate point.
  ''' </summary>
  Public Text As String, Font As Font, ForeColor As Color, Extent As Rectangle, Format As StringFormat
  Public Sub New()
   Text = DefaultParameter.defText : Font = DefaultParameter.defFont : ForeColor = DefaultParameter.defForeColor : Extent = DefaultParameter.defExtent : Format = DefaultParameter.defFormat
  End Sub
  Public Function Clone() As ExtentPage
   Dim Resuit As New ExtentPage
   With Resuit
    .Text = Text.Clone : .Font = Font.Clone : .ForeColor = ForeColor : .Extent = Extent : .Format = Format.Clone
   End With
   Return Resuit
  End Function
 End Class
End Namespace
