' Stores text pages of several kinds under string keys and draws them onto a Graphics surface by
' running a small macro language. Run splits the macro into colon-separated commands of the form
' NAME=args. Each command either changes Target's rendering state or hands stored pages to
' DrawEngin, whose methods each pick the brush, path or layout for one page kind. Transforms stay
' on Target for every later command, so in "T=10,20:R=45:PRINT=title" the page is drawn translated
' and rotated.
Imports Pollen.PML

Namespace PML
 Public Class Notebook
  Private myEngin As New DrawEngin, _Pages As New Hashtable

  ''' <summary>
  ''' The setter stores the object as given, without cloning, and adds the key if it is new or
  ''' replaces the existing value.
  ''' </summary>
  Default Public Property Item(ByVal Key As String) As Object
   Get
    Return _Pages.Item(Key)
   End Get
   Set(ByVal Value As Object)
    _Pages.Item(Key) = Value
   End Set
  End Property

  ''' <summary>
  ''' Each overload stores a clone, so later changes to the caller's page do not reach the stored
  ''' copy; a key already present makes Hashtable.Add throw.
  ''' </summary>
  Public Sub Add(ByVal Key As String, ByVal PageItem As Page.SolidPage)
   _Pages.Add(Key, PageItem.Clone)
  End Sub
  Public Sub Add(ByVal Key As String, ByVal PageItem As Page.SimplePage)
   _Pages.Add(Key, PageItem.Clone)
  End Sub
  Public Sub Add(ByVal Key As String, ByVal PageItem As Page.GradationPage)
   _Pages.Add(Key, PageItem.Clone)
  End Sub
  Public Sub Add(ByVal Key As String, ByVal PageItem As Page.OutlinePage)
   _Pages.Add(Key, PageItem.Clone)
  End Sub
  Public Sub Add(ByVal Key As String, ByVal PageItem As Page.ExtentPage)
   _Pages.Add(Key, PageItem.Clone)
  End Sub

  ''' <summary>
  ''' Removing a key that is not present does nothing.
  ''' </summary>
  Public Sub Delete(ByVal Key As String)
   _Pages.Remove(Key)
  End Sub

  Public Sub Run(ByVal Target As Graphics, ByVal Macro As String)
   With Target
    Dim myMacros As String() = Split(Macro, ":"), myParameters As String(), myValues As String(), myPageKey As String
    Dim mySolidPage As Page.SolidPage, mySimplePage As Page.SimplePage
    For Each Section As String In myMacros
     ' Appending "=" makes Split always yield a second element, so bare commands such as "RESET"
     ' or "PRINT" read an empty argument instead of failing. Text after a second "=" is dropped,
     ' and names matching no Case below are ignored.
     If InStr(Section, "=") = 0 Then Section &= "="
     myParameters = Split(Section, "=")
     Select Case myParameters(0).Trim.ToUpper
      Case "PRINT", "?"
       ' With no keys given, every stored key is joined into a comma list, so "PRINT" alone draws
       ' all pages in the Hashtable's enumeration order.
       If myParameters(1) = "" Then
        For Each myKey As String In _Pages.Keys
         myParameters(1) &= IIf(myParameters(1) = "", "", ",") & myKey
        Next
       End If
       myValues = Split(myParameters(1), ",")
       For Each myPageKey In myValues
        myPageKey = myPageKey.Trim
        ' A key with no stored page yields Nothing, which matches none of these TypeOf tests, so
        ' it is skipped.
        If TypeOf _Pages(myPageKey) Is Page.SolidPage Then
         myEngin.DrawSolid(Target, _Pages(myPageKey))
        ElseIf TypeOf _Pages(myPageKey) Is Page.GradationPage Then
         myEngin.DrawGradation(Target, _Pages(myPageKey))
        ElseIf TypeOf _Pages(myPageKey) Is Page.OutlinePage Then
         myEngin.DrawOutline(Target, _Pages(myPageKey))
        ElseIf TypeOf _Pages(myPageKey) Is Page.ExtentPage Then
         myEngin.DrawExtent(Target, _Pages(myPageKey))
        ElseIf TypeOf _Pages(myPageKey) Is Page.SimplePage Then
         ' A SimplePage has no font or format, so it is drawn as a temporary SolidPage built from
         ' clones of the shared defaults. The clones are disposed after drawing, and the defaults
         ' themselves stay intact.
         mySolidPage = New Page.SolidPage : mySimplePage = _Pages(myPageKey)
         With mySolidPage
          .Text = mySimplePage.Text.Clone
          .Font = Page.DefaultParameter.defFont.Clone
          .ForeColor = mySimplePage.ForeColor
          .Locate = mySimplePage.Locate
          .Format = Page.DefaultParameter.defFormat.Clone
         End With
         myEngin.DrawSolid(Target, mySolidPage)
         mySolidPage.Font.Dispose() : mySolidPage.Format.Dispose()
        End If
       Next

      Case "ANTIALIAS", "A"
       myValues = New String(0) {} : Parameter_Decoder(myParameters(1), myValues)
       ' Decoded values are upper-cased, so "on" also enables antialiasing; any other value,
       ' including empty, restores the system default.
       Select Case myValues(0)
        Case "ON"
         .TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        Case Else
         .TextRenderingHint = System.Drawing.Text.TextRenderingHint.SystemDefault
       End Select

      Case "TRANSLATE", "T"
       Dim myPoint As New Point(0, 0)
       myValues = New String(1) {} : Parameter_Decoder(myParameters(1), myValues)
       ' Empty arguments keep the defaults, e.g. "T=,5" translates by (0, 5); non-numeric text
       ' throws on the implicit conversion.
       If myValues(0) <> "" Then myPoint.X = myValues(0)
       If myValues(1) <> "" Then myPoint.Y = myValues(1)
       .TranslateTransform(myPoint.X, myPoint.Y)

      Case "SCALE", "S"
       Dim myScaleX As Single = 1.0F, myScaleY As Single = 1.0F
       myValues = New String(1) {} : Parameter_Decoder(myParameters(1), myValues)
       If myValues(0) <> "" Then myScaleX = myValues(0)
       If myValues(1) <> "" Then myScaleY = myValues(1)
       .ScaleTransform(myScaleX, myScaleY)

      Case "ROTATE", "R"
       Dim myAngle As Single = 0.0F
       myValues = New String(0) {} : Parameter_Decoder(myParameters(1), myValues)
       If myValues(0) <> "" Then myAngle = myValues(0)
       .RotateTransform(myAngle)

      Case "RESET", "RS"
       .ResetTransform()

      Case "REM" : ' statment of comment
      Case "'" : ' shorthand of statement of comment
     End Select
    Next
   End With
  End Sub

  ''' <summary>
  ''' Pads Source with Length - 1 extra commas so Split returns at least as many items as Resuit
  ''' holds, then stores each item trimmed and upper-cased. For Length 2, "10" becomes "10," and
  ''' gives {"10", ""}; extra items are dropped.
  ''' </summary>
  Private Sub Parameter_Decoder(ByVal Source As String, ByRef Resuit() As String)
   Const Separator As String = ","
   Dim Length As Byte = Resuit.Length
   Dim myItems As String() = Split(Source & StrDup(Length - 1, Separator), Separator)
   For I As Byte = 0 To Length - 1
    Resuit(I) = UCase(myItems(I)).Trim
   Next
  End Sub
 End Class

 Public Class DrawEngin
  Public Sub DrawSolid(ByVal Grp As Graphics, ByVal PageItem As Page.SolidPage)
   With PageItem
    Using myBrush As New SolidBrush(.ForeColor)
     Grp.DrawString(.Text, .Font, myBrush, .Locate.X, .Locate.Y, .Format)
    End Using
   End With
  End Sub

  Public Sub DrawGradation(ByVal Grp As Graphics, ByVal PageItem As Page.GradationPage)
   With PageItem
    Dim myBrush As New System.Drawing.Drawing2D.LinearGradientBrush(.StartPoint, .EndPoint, .ForeColor, .SubColor)
    Grp.DrawString(.Text, .Font, myBrush, .Locate.X, .Locate.Y, .Format)
    myBrush.Dispose()
   End With
  End Sub

  Public Sub DrawOutline(ByVal Grp As Graphics, ByVal PageItem As Page.OutlinePage)
   With PageItem
    Using myPath As New System.Drawing.Drawing2D.GraphicsPath, myBrush As New SolidBrush(.ForeColor), myPen As New Pen(.SubColor, .Width)
     ' AddString takes the em size in world units, so the point size is converted to pixels: 12
     ' points at 96 DPI gives 16. Filling before drawing keeps the outline on top.
     myPath.AddString(.Text, .Font.FontFamily, .Font.Style, Grp.DpiY * .Font.SizeInPoints / 72, .Locate, .Format)
     Grp.FillPath(myBrush, myPath)
     Grp.DrawPath(myPen, myPath)
    End Using
   End With
  End Sub

  Public Sub DrawExtent(ByVal Grp As Graphics, ByVal PageItem As Page.ExtentPage)
   With PageItem
    Using myBrush As New SolidBrush(.ForeColor)
     Grp.DrawString(.Text, .Font, myBrush, .Extent, .Format)
    End Using
   End With
  End Sub
 End Class
End Namespace
