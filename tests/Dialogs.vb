Imports System.Reflection
Imports System.Threading
Imports WindowsApplication1

''' <summary>
''' Test helper: runs a job on a UI thread of its own, so that the program's default forms are new,
''' answers the modal windows that the job opens, one answer each in turn, and keeps the text of
''' every message box (answered OK). A file dialog takes a path, Form6 the text
''' to type, Form4 the text of the entry to pick, any other window an Action(Of Form); Nothing, or
''' no answer left, cancels or closes.
''' </summary>
Public Class Dialogs
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly Answers As New Queue(Of Object)
    Private ReadOnly Busy As New HashSet(Of Form)
    Private Failure As Exception

    Public Shared Function Run(ByVal job As Action, ByVal ParamArray answers() As Object) As Dialogs
        Dim d As New Dialogs
        For Each a In answers
            d.Answers.Enqueue(a)
        Next
        Dim t As New Thread(
            Sub()
                Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
                AddHandler timer.Tick, AddressOf d.Answer
                Dim onError As ThreadExceptionEventHandler = Sub(s, e) d.Failure = If(d.Failure, e.Exception)
                AddHandler Application.ThreadException, onError
                timer.Start()
                Try
                    job()
                Catch ex As Exception
                    d.Failure = If(d.Failure, ex)
                End Try
                timer.Stop()
                RemoveHandler Application.ThreadException, onError
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    f.Dispose()
                Next
            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If d.Failure IsNot Nothing Then Throw New Exception(d.Failure.Message, d.Failure)
        Return d
    End Function

    ''' <summary>An answer for a region or documents window: the job, then Close.</summary>
    Public Shared Function Window(Of T As Form)(ByVal job As Action(Of T)) As Action(Of Form)
        Return Sub(f)
                   job(DirectCast(f, T))
                   f.Close()
               End Sub
    End Function

    ''' <summary>Starts for the airport, opens its region window and runs the job there.</summary>
    Public Shared Function Airport(Of T As Form)(ByVal args() As String, ByVal job As Action(Of T)) As Dialogs
        Return Run(Sub() Host.Start(args).Button1.PerformClick(), Window(job))
    End Function

    ''' <summary>Pumps the UI thread until the condition holds, for pages that load later.</summary>
    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        Dim limit = Date.Now.AddSeconds(seconds)
        Do Until condition() OrElse Date.Now > limit
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Assert.True(condition(), "timed out")
    End Sub

    ''' <summary>The last message box text, or "".</summary>
    Public ReadOnly Property Last As String
        Get
            Return If(Messages.Count = 0, "", Messages(Messages.Count - 1))
        End Get
    End Property

    Private Shared Function Field(ByVal target As Object, ByVal name As String) As Object
        Dim t = target.GetType()
        Do Until t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance) IsNot Nothing
            t = t.BaseType
        Loop
        Return t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        Dim top = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If top Is Nothing OrElse Busy.Contains(top) Then Exit Sub
        Busy.Add(top)
        If top.GetType().Name = "MessageBoxForm" Then
            Messages.Add(CStr(Field(top, "msgbox_text")))
            top.DialogResult = DialogResult.OK
            Exit Sub
        End If
        Dim reply = If(Answers.Count > 0, Answers.Dequeue(), Nothing)
        top.BeginInvoke(New Action(Sub()
                                       Try
                                           Act(top, reply)
                                       Catch ex As Exception
                                           Failure = If(Failure, ex)
                                           top.Close()
                                       End Try
                                       Busy.Remove(top)
                                   End Sub))
    End Sub

    Private Shared Sub Act(ByVal top As Form, ByVal reply As Object)
        If TypeOf top Is Form6 Then
            Dim enter = DirectCast(top, Form6)
            If reply Is Nothing Then enter.Button2.PerformClick() : Exit Sub
            enter.TextBox1.Text = CStr(reply)
            enter.Button1.PerformClick()
        ElseIf TypeOf top Is Form4 Then
            Dim pick = DirectCast(top, Form4)
            If reply Is Nothing Then pick.Button2.PerformClick() : Exit Sub
            For i = 0 To pick.ListBox1.Items.Count - 1
                If pick.ListBox1.Items(i).ToString.Contains(CStr(reply)) Then pick.ListBox1.SelectedIndex = i : Exit Sub
            Next
            pick.Button2.PerformClick()
        ElseIf top.GetType().Name = "DialogForm" Then
            Dim dialog = Field(top, "owner")
            Dim click = If(reply Is Nothing, "OnClickCancelButton", "OnClickOpenSaveButton")
            If reply IsNot Nothing Then DirectCast(Field(dialog, "fileNameComboBox"), ComboBox).Text = CStr(reply)
            GetType(FileDialog).GetMethod(click, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {Nothing, EventArgs.Empty})
        ElseIf TypeOf reply Is Action(Of Form) Then
            DirectCast(reply, Action(Of Form))(top)
        Else
            top.Close()
        End If
    End Sub
End Class
