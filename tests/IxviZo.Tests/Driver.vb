''' <summary>
''' Drives modal dialogs as a user would: a WinForms timer hands the topmost visible form to the
''' next step waiting for a form of that class, and records the text of each message box.
''' Forms still open after 60 s without progress are closed, so a test fails instead of hanging.
''' </summary>
Public Class Driver
    Private ReadOnly _steps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private _lastStep As DateTime
    Private _failure As Exception
    Private _online As Action
    Public ReadOnly Messages As New List(Of String)

    Public Shared Sub Init()
        Environment.SetEnvironmentVariable("SELDAVIK_DEVICES", Folder("SampleDevices.json"))
    End Sub

    Public Shared Function Folder(ByVal name As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
    End Function

    ''' <summary>
    ''' Adds a step for the next form of class formClass ("MessageBoxForm" for a message box).
    ''' </summary>
    Public Function [On](ByVal formClass As String, ByVal action As Action(Of Form)) As Driver
        _steps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(formClass, action))
        Return Me
    End Function

    ''' <summary>
    ''' Answers the next message box.
    ''' </summary>
    Public Function Answer(ByVal result As DialogResult) As Driver
        Return [On]("MessageBoxForm", Sub(f) f.DialogResult = result)
    End Function

    Public Sub Run(ByVal show As Action)
        Dim timer As New Timer With {.Interval = 150}
        AddHandler timer.Tick, AddressOf Tick
        _lastStep = DateTime.Now
        timer.Start()
        Try
            show()
        Finally
            timer.Dispose()
            If _online IsNot Nothing Then _online()
        End Try
        If _failure IsNot Nothing Then Throw New Exception("Step failed", _failure)
        Assert.Equal(0, _steps.Count)
    End Sub

    ''' <summary>
    ''' A failing step closes its form, so the test ends with its exception.
    ''' </summary>
    Private Sub RunStep(ByVal action As Action(Of Form), ByVal f As Form)
        Try
            action(f)
        Catch ex As Exception
            If _failure Is Nothing Then _failure = ex
            _steps.Clear()
            For Each open As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                open.Close()
            Next
        End Try
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
        If top Is Nothing Then Return
        If _steps.Count = 0 OrElse top.GetType().Name <> _steps.Peek().Key Then
            If (DateTime.Now - _lastStep).TotalSeconds > 60 Then top.Close()
            Return
        End If
        _lastStep = DateTime.Now
        If top.GetType().Name = "MessageBoxForm" Then
            Messages.Add(CStr(top.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(top)))
        End If
        ' Posted, so that a modal dialog the step opens does not block the timer.
        top.BeginInvoke(New Action(Of Action(Of Form), Form)(AddressOf RunStep), _steps.Dequeue().Value, top)
    End Sub

    ''' <summary>
    ''' Takes the simulated devices at ip off the network until Run ends.
    ''' </summary>
    Public Sub Offline(ByVal ip As String)
        Dim all As IList = CType(GetType(Seldavik.Api.Common.DaqEnvironment).Assembly.GetType("Seldavik.Api.SimulatedDevice").GetProperty("All").GetValue(Nothing), IList)
        Dim online As Object() = all.Cast(Of Object)().ToArray()
        For Each device As Object In online
            Dim settings As Object = device.GetType().GetField("Settings").GetValue(device)
            If CStr(settings.GetType().GetField("IpAddress").GetValue(settings)) = ip Then all.Remove(device)
        Next
        _online = Sub()
                      all.Clear()
                      Array.ForEach(online, Sub(d) all.Add(d))
                  End Sub
    End Sub

    ''' <summary>
    ''' A private field of a dialog.
    ''' </summary>
    Public Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public).GetValue(o)
    End Function
End Class
