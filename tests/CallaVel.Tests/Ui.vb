Imports System.Reflection
Imports System.Threading

' The program's forms run on one UI thread with a message loop, as under My.Application; the modal
' boxes they open are answered by the handlers a test queues, in order.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Ui
    Private host As Form
    Private ReadOnly handlers As New List(Of Action(Of Form))
    Private ReadOnly answering As New HashSet(Of Form)
    Private handlerFailure As Exception
    ''' <summary>The text of every modal box met during the last Run, in order.</summary>
    Public ReadOnly Boxes As New List(Of String)

    Private Sub StartThread()
        If host IsNot Nothing Then Return
        Dim ready As New ManualResetEvent(False)
        Dim uiThread As New Thread(
            Sub()
                host = New Form With {.ShowInTaskbar = False}
                host.CreateControl()
                Dim handle = host.Handle
                Dim ticker As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler ticker.Tick, AddressOf Tick
                ticker.Start()
                ready.Set()
                Application.Run()
            End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        ready.WaitOne()
        ' The message loop ends before the runner unloads the test domain, which otherwise times out.
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                             host.BeginInvoke(New MethodInvoker(AddressOf Application.ExitThread))
                                                             uiThread.Join(5000)
                                                         End Sub
    End Sub

    ''' <summary>Queues what to do with the next modal form (a MessageBox or a dialog of the program).</summary>
    Public Sub OnModal(ByVal handler As Action(Of Form))
        handlers.Add(handler)
    End Sub

    ''' <summary>Puts a handler before those already queued.</summary>
    Public Sub OnModalFirst(ByVal handler As Action(Of Form))
        handlers.Insert(0, handler)
    End Sub

    ''' <summary>Queues answers for the next modal boxes.</summary>
    Public Sub Answer(ByVal ParamArray results As DialogResult())
        For Each result In results
            Dim r = result
            OnModal(Sub(f) f.DialogResult = r)
        Next
    End Sub

    ''' <summary>Runs the action on the UI thread and waits; every queued handler must have been used.</summary>
    Public Sub Run(ByVal action As Action)
        StartThread()
        Boxes.Clear()
        Dim failure As Exception = Nothing
        host.Invoke(Sub()
                        Try
                            action()
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub)
        Dim unused = handlers.Count
        handlers.Clear()
        If failure Is Nothing Then failure = handlerFailure
        handlerFailure = Nothing
        If failure IsNot Nothing Then Throw New Exception("UI action failed; boxes: " & String.Join(" | ", Boxes), failure)
        If unused > 0 Then Throw New Exception(unused & " expected modal box(es) did not appear; boxes: " & String.Join(" | ", Boxes))
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim modal = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not answering.Contains(f))
        If modal Is Nothing Then Return
        answering.Add(modal)
        Boxes.Add(BoxText(modal))
        Dim handler As Action(Of Form) = Sub(f)
                                             Boxes.Add("(unexpected, cancelled)")
                                             f.DialogResult = DialogResult.Cancel
                                         End Sub
        If handlers.Count > 0 Then
            handler = handlers(0)
            handlers.RemoveAt(0)
        End If
        ' The handler runs after this tick, so that the boxes it opens are answered by later ticks.
        modal.BeginInvoke(New MethodInvoker(Sub()
                                                Try
                                                    handler(modal)
                                                Catch ex As Exception
                                                    handlerFailure = ex
                                                    modal.DialogResult = DialogResult.Cancel
                                                Finally
                                                    answering.Remove(modal)
                                                End Try
                                            End Sub))
    End Sub

    Private Function BoxText(ByVal f As Form) As String
        Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, f.Name & ": " & f.Text, CStr(field.GetValue(f)))
    End Function

    ''' <summary>Clicks the named button, menu item or toolbar button of a form, as the user does.</summary>
    Public Sub Click(ByVal f As Form, ByVal name As String)
        Dim item = f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(f)
        If TypeOf item Is ToolStripItem Then
            CType(item, ToolStripItem).PerformClick()
        Else
            CType(item, Button).PerformClick()
        End If
    End Sub

    ''' <summary>A control of a form by its name.</summary>
    Public Function Ctl(Of T)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(f), T)
    End Function
End Module
