Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's own FormMain: the default instance that the program starts, run on one
''' long-lived STA thread as the program runs on its UI thread, with its private members reached
''' by reflection.
''' </summary>
Public Module Game
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private Worker As Thread
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Runs Body on the UI thread and rethrows what it throws.</summary>
    Public Sub OnUi(ByVal Body As Action)
        If Worker Is Nothing Then
            Worker = New Thread(Sub()
                                    For Each Item As Action In Work.GetConsumingEnumerable
                                        Item()
                                    Next
                                End Sub) With {.IsBackground = True}
            Worker.SetApartmentState(ApartmentState.STA)
            Worker.Start()
        End If
        Dim Failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing, Done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         Body()
                     Catch ex As Exception
                         Failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                     End Try
                     Done.Set()
                 End Sub)
        Done.Wait()
        If Failure IsNot Nothing Then Failure.Throw()
    End Sub

    ''' <summary>The main form as the program makes it (My.Forms), shown once.</summary>
    Public Function Main() As FormMain
        Dim MyProject As Type = GetType(FormMain).Assembly.GetType("Pollen.My.MyProject")
        Dim Forms As Object = MyProject.GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        Main = DirectCast(Forms.GetType.GetProperty("FormMain").GetValue(Forms), FormMain)
        If Not Main.Visible Then
            Dim Shown As Boolean = False
            AddHandler Main.Shown, Sub() Shown = True
            Main.Show()
            Do Until Shown
                Application.DoEvents()
            Loop
        End If
    End Function

    ''' <summary>Back on the title screen, active and not paused.</summary>
    Public Sub ToTitle()
        SetStatus("Title") : SetField("Pause", False) : SetField("UnActive", False)
    End Sub

    Public Function Field(ByVal Name As String) As Object
        Return GetType(FormMain).GetField(Name, Flags).GetValue(Main())
    End Function

    Public Sub SetField(ByVal Name As String, ByVal Value As Object)
        GetType(FormMain).GetField(Name, Flags).SetValue(Main(), Value)
    End Sub

    ''' <summary>A control of the form (its WithEvents fields are properties).</summary>
    Public Function Part(ByVal Name As String) As Object
        Return GetType(FormMain).GetProperty(Name, Flags).GetValue(Main())
    End Function

    Public Function CallForm(ByVal Name As String, ParamArray Args() As Object) As Object
        Return GetType(FormMain).GetMethod(Name, Flags).Invoke(Main(), Args)
    End Function

    Public Function Status() As String
        Return Field("Status").ToString
    End Function

    Public Sub SetStatus(ByVal Name As String)
        SetField("Status", [Enum].Parse(GetType(FormMain).GetField("Status", Flags).FieldType, Name))
    End Sub

    ''' <summary>A page of the form's Notebook.</summary>
    Public Function Page(ByVal Key As String) As Object
        Return DirectCast(Field("myPML"), PML.Notebook)(Key)
    End Function

    ''' <summary>Runs Body with Frame called each time the field is painted (once a game frame).</summary>
    Public Sub WithFrames(ByVal Frame As Action(Of Integer), ByVal Body As Action)
        Dim Screen As PictureBox = Part("picScreen"), Count As Integer = 0
        Dim Hook As PaintEventHandler = Sub(Sender As Object, E As PaintEventArgs)
                                            Count += 1
                                            Frame(Count)
                                        End Sub
        AddHandler Screen.Paint, Hook
        Try
            Body()
        Finally
            RemoveHandler Screen.Paint, Hook
        End Try
    End Sub

    ''' <summary>Runs Action once, After milliseconds later, from the message loop.</summary>
    Public Sub Later(ByVal After As Integer, ByVal Action As Action)
        Dim Once As New System.Windows.Forms.Timer With {.Interval = After}
        AddHandler Once.Tick, Sub()
                                  Once.Stop()
                                  Action()
                              End Sub
        Once.Start()
    End Sub

    ''' <summary>
    ''' Runs Body and answers the modal boxes it opens, in turn: an input box gets the answer typed
    ''' and OK, a message box has the button of that caption pressed. Returns the boxes' titles.
    ''' </summary>
    Public Function Answering(ByVal Body As Action, ParamArray Answers() As String) As List(Of String)
        Dim Pending As New Queue(Of String)(Answers), Titles As New List(Of String), Done As New HashSet(Of Form)
        Dim Watch As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Watch.Tick, Sub()
                                   For Each Box As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If Box Is Main() OrElse Done.Contains(Box) OrElse Pending.Count = 0 Then Continue For
                                       Done.Add(Box) : Titles.Add(Box.Text)
                                       Dim Answer As String = Pending.Dequeue
                                       For Each Input As TextBox In Box.Controls.OfType(Of TextBox)
                                           Input.Text = Answer : Answer = "OK"
                                       Next
                                       Box.Controls.OfType(Of Button).First(Function(B) B.Text = Answer).PerformClick()
                                   Next
                               End Sub
        Watch.Start()
        Try
            Body()
        Finally
            Watch.Dispose()
        End Try
        Return Titles
    End Function

    ''' <summary>The ranking rows as (score, name).</summary>
    Public Function Rows() As List(Of (Score As Integer, Name As String))
        Rows = New List(Of (Score As Integer, Name As String))
        For Each Row As Object In DirectCast(Field("Ranking"), IList)
            Rows.Add((CInt(Row.GetType.GetField("Score").GetValue(Row)), CStr(Row.GetType.GetField("Name").GetValue(Row))))
        Next
    End Function

    ''' <summary>Sets the ranking to these scores, named A, B, C and on.</summary>
    Public Sub SetRows(ParamArray Scores() As Integer)
        Dim Ranking As IList = Field("Ranking"), RowType As Type = Ranking.GetType.GetGenericArguments(0)
        Ranking.Clear()
        For I As Integer = 0 To Scores.Length - 1
            Dim Row As ValueType = Activator.CreateInstance(RowType)
            RowType.GetField("Score").SetValue(Row, Scores(I))
            RowType.GetField("Name").SetValue(Row, ChrW(AscW("A") + I).ToString)
            Ranking.Add(Row)
        Next
    End Sub

    ''' <summary>The save file beside the program, under the name the build uses.</summary>
    Public Function SavePath() As String
        Dim Name As String = GetType(FormMain).GetField("FileName", BindingFlags.Static Or BindingFlags.NonPublic).GetRawConstantValue
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(FormMain).Assembly.Location), Name)
    End Function

    ''' <summary>A fresh game as PlayInit sets it up, in play with the first joint selected.</summary>
    Public Function NewGame() As MHT
        Main() : ToTitle()
        CallForm("PlayInit")
        SetStatus("Play")
        NewGame = Field("myMHT")
        NewGame.ActiveArm = 0
    End Function

    Public Function Floating() As List(Of PollenFloat)
        Return Field("myPollen")
    End Function

    ''' <summary>Whether any pixel in Area has the colour.</summary>
    Public Function Shows(ByVal Shot As Bitmap, ByVal Area As Rectangle, ByVal Colour As Color) As Boolean
        For Y As Integer = Area.Top To Area.Bottom - 1
            For X As Integer = Area.Left To Area.Right - 1
                If Shot.GetPixel(X, Y).ToArgb = Colour.ToArgb Then Return True
            Next
        Next
        Return False
    End Function
End Module
