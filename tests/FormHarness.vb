<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reaches Form_Main as the program joins it: raises its own events and reads its private state.
''' </summary>
Public Module FormHarness
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>A form made and loaded as the start makes it, but not shown.</summary>
    Public Function LoadedForm() As Form_Main
        Dim f As New Form_Main
        Raise(f, "OnLoad", EventArgs.Empty)
        Return f
    End Function

    ''' <summary>The program started as the start starts it, on its own thread; returns once it has loaded.</summary>
    Public Function Running(ByRef UI As Thread) As Form_Main
        Dim f As Form_Main = Nothing
        Dim ready As New ManualResetEvent(False)
        UI = New Thread(Sub()
                            f = New Form_Main
                            AddHandler f.Load, Sub() ready.Set()
                            Application.Run(f)
                        End Sub)
        UI.SetApartmentState(ApartmentState.STA)
        UI.Start()
        Assert.True(ready.WaitOne(20000))
        Return f
    End Function

    Public Function Eventually(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > limit
            Thread.Sleep(20)
        Loop
        Return condition()
    End Function

    Public Function WaitFor(ByVal f As Form_Main, ByVal state As String, ByVal seconds As Integer) As Boolean
        Return Eventually(Function() Status(f) = state, seconds)
    End Function

    ''' <summary>A click on the running program's screen.</summary>
    Public Sub ClickOn(ByVal f As Form_Main, ByVal button As MouseButtons)
        f.Invoke(Sub()
                     Raise(Screen(f), "OnMouseDown", Click(button))
                     Raise(Screen(f), "OnMouseUp", Click(button))
                 End Sub)
    End Sub

    ''' <summary>A key released on the running program's form.</summary>
    Public Sub KeyOn(ByVal f As Form_Main, ByVal code As Keys)
        f.Invoke(Sub() Raise(f, "OnKeyUp", New KeyEventArgs(code)))
    End Sub

    ''' <summary>Sets up a new game as Game_Play does on entry, without its frame loop.</summary>
    Public Sub NewGame(ByVal f As Form_Main)
        CommonInfo.MouseData.Initialize()
        CType(GetField(f, "myCup"), Cup).Initialize()
        CType(GetField(f, "myEater"), Eater).Initialize()
        CType(GetField(f, "myPot"), Pot).Initialize()
        CType(GetField(f, "myTimer"), Timer_3min).Initialize()
        SetField(f, "StartTime", Now)
        SetField(f, "LimitTime", Now + CType(GetField(f, "Postponement"), TimeSpan))
    End Sub

    ''' <summary>The shared state as Form_Main's Load makes it, for tests of the parts alone.</summary>
    Public Sub FreshCommonInfo()
        CommonInfo.ScreenData.Client = New Size(340, 480)
        CommonInfo.ScreenData.Table = New Point(64, 416)
        CommonInfo.MouseData = New Mouse
        CommonInfo.MouseData.Initialize()
        CommonInfo.OpHint = New OperationHint
        CommonInfo.ShortCut = False
    End Sub

    Public Sub SetButton(ByVal Down As Boolean, Optional ByVal Right As Boolean = False)
        If Right Then
            CommonInfo.MouseData.RightButton(Mouse.ButtomKey.Master) = Down
        Else
            CommonInfo.MouseData.LeftButton(Mouse.ButtomKey.Master) = Down
        End If
    End Sub

    Public Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, Flags).GetValue(target)
    End Function

    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        Dim fi As FieldInfo = target.GetType().GetField(name, Flags)
        If fi.FieldType.IsEnum AndAlso TypeOf value Is String Then value = [Enum].Parse(fi.FieldType, value)
        fi.SetValue(target, value)
    End Sub

    Public Function Run(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Flags).Invoke(target, args)
    End Function

    ''' <summary>Raises a control's event through its protected On... method, as Windows Forms does.</summary>
    Public Sub Raise(ByVal control As Control, ByVal onMethod As String, ByVal e As EventArgs)
        Dim t As Type = control.GetType()
        Do Until t.GetMethod(onMethod, Flags, Nothing, New Type() {e.GetType()}, Nothing) IsNot Nothing
            t = t.BaseType
        Loop
        t.GetMethod(onMethod, Flags, Nothing, New Type() {e.GetType()}, Nothing).Invoke(control, New Object() {e})
    End Sub

    Public Function Status(ByVal f As Form_Main) As String
        Return GetField(f, "Status").ToString()
    End Function

    Public Function Screen(ByVal f As Form_Main) As PictureBox
        Return CType(GetField(f, "_PicScreen"), PictureBox)
    End Function

    Public Function Click(ByVal button As MouseButtons) As MouseEventArgs
        Return New MouseEventArgs(button, 1, 0, 0, 0)
    End Function

    ''' <summary>The folder the program keeps Save.dat in.</summary>
    Public Function SavePath() As String
        Dim my As Type = GetType(Form_Main).Assembly.GetType("selridor.My.MyProject")
        Dim app As Object = my.GetProperty("Application", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing, Nothing)
        Return IO.Path.Combine(app.Info.DirectoryPath, "Save.dat")
    End Function

    ''' <summary>Closes every message box the program opens while the action runs, and counts them.</summary>
    Public Function ClosingMessageBoxes(ByVal action As Action) As Integer
        Dim closed As Integer = 0
        Dim closer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each open As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If Not TypeOf open Is Form_Main AndAlso Not TypeOf open Is Form_Debug Then
                                            open.Close()
                                            closed += 1
                                        End If
                                    Next
                                End Sub
        closer.Start()
        action()
        closer.Dispose()
        Return closed
    End Function
End Module
