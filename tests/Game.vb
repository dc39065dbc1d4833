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
        If Not Main.Visible Then Main.Show() : Application.DoEvents()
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
End Module
