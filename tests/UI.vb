Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's forms on one UI thread (default form instances are per thread) and answers
''' the modal message boxes and dialogs they open, recording each message box's caption and text.
''' </summary>
Public Module UI
    Private host As Form
    Private ReadOnly ready As New ManualResetEvent(False)
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As New Queue(Of DialogResult)
    ''' <summary>Called with each other modal form that opens; returns True once it has handled it.</summary>
    Public OnDialog As Func(Of Form, Boolean)
    ''' <summary>Milliseconds a message box stays open before it is answered, as a user reads it.</summary>
    Public AnswerDelay As Integer
    Private WithEvents tick As System.Windows.Forms.Timer

    Private Sub Start()
        If host IsNot Nothing Then Return
        Dim t As New Thread(Sub()
                                host = New Form With {.ShowInTaskbar = False, .Opacity = 0}
                                Dim h = host.Handle
                                tick = New System.Windows.Forms.Timer With {.Interval = 100}
                                tick.Start()
                                ready.Set()
                                Application.Run()
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>Runs action on the UI thread; message boxes get the answers given, in order, then
    ''' their first button.</summary>
    Public Sub Run(action As Action, ParamArray answer() As DialogResult)
        Start()
        SyncLock answers
            answers.Clear()
            For Each a In answer : answers.Enqueue(a) : Next
        End SyncLock
        Messages.Clear()
        Dim err As Exception = Nothing
        host.Invoke(Sub()
                        Try
                            action()
                        Catch ex As Exception
                            err = ex
                        End Try
                    End Sub)
        If err IsNot Nothing Then Throw New Exception("UI action failed: " & err.ToString, err)
    End Sub

    ''' <summary>Raises a control's Click as the user's click does, whichever tab it is on.</summary>
    Public Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Closes file and folder dialogs unchanged (a test sets FileName or SelectedPath
    ''' before it opens the dialog); other modal forms are left to OnDialog.</summary>
    Public Function CancelFileDialogs(f As Form) As Boolean
        ' Mono shows every common dialog in a form of type CommonDialog.DialogForm.
        If f.GetType.Name <> "DialogForm" Then Return False
        f.DialogResult = DialogResult.Cancel
        Return True
    End Function

    ''' <summary>Runs a function on the UI thread.</summary>
    Public Function Ask(Of T)(f As Func(Of T)) As T
        Dim r As T
        Run(Sub() r = f())
        Return r
    End Function

    Private Sub tick_Tick(sender As Object, e As EventArgs) Handles tick.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Visible OrElse Not f.Modal Then Continue For
            If f.GetType.Name = "MessageBoxForm" Then
                Dim text = CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                Messages.Add(f.Text & ": " & text)
                Thread.Sleep(AnswerDelay)
                SyncLock answers
                    f.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
                End SyncLock
            ElseIf OnDialog IsNot Nothing AndAlso OnDialog(f) Then
            End If
        Next
    End Sub
End Module
