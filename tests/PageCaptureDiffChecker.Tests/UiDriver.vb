' Test helper: runs a test body on a Windows Forms UI thread and drives the program's windows as a user does
' (clicking the items and buttons they show, answering the dialogs they open).
Imports System.Runtime.ExceptionServices
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module UiDriver

    ''' <summary>
    ''' One UI thread for the whole test run: Mono's Windows Forms serves a single UI thread per process, so every
    ''' test posts its body to this one.
    ''' </summary>
    Private ReadOnly UiContext As SynchronizationContext = StartUiThread()

    ''' <summary>The AnswerDialogs pollers of the running test; they end with it, so none answers a later test's windows.</summary>
    Private ReadOnly AnswerPollers As New List(Of Timer)

    Private Function StartUiThread() As SynchronizationContext
        Dim ready As New ManualResetEventSlim()
        Dim context As SynchronizationContext = Nothing
        Dim thread As New Thread(
            Sub()
                context = New WindowsFormsSynchronizationContext()
                SynchronizationContext.SetSynchronizationContext(context)
                ready.Set()
                Application.Run()
            End Sub) With {.IsBackground = True}
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        ready.Wait()
        Return context
    End Function

    ''' <summary>Runs body on the UI thread, closes the windows it left open and rethrows what it threw.</summary>
    Public Sub RunOnUiThread(body As Func(Of Task), Optional timeoutMinutes As Integer = 3)
        Dim failure As Exception = Nothing
        Dim finished As New ManualResetEventSlim()
        UiContext.Post(
            Async Sub(state)
                Try
                    Await body()
                Catch ex As Exception
                    failure = ex
                Finally
                    AnswerPollers.ForEach(Sub(poller) poller.Dispose())
                    AnswerPollers.Clear()
                    For Each openForm In Application.OpenForms.Cast(Of Form)().ToList()
                        openForm.Dispose()
                    Next
                    finished.Set()
                End Try
            End Sub, Nothing)
        Assert.True(finished.Wait(TimeSpan.FromMinutes(timeoutMinutes)), "The test body did not finish in time.")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Lets the message loop run until condition holds; fails after timeoutSeconds.</summary>
    Public Async Function WaitUntil(condition As Func(Of Boolean), Optional timeoutSeconds As Integer = 60) As Task
        Dim deadline = DateTime.Now.AddSeconds(timeoutSeconds)
        While Not condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("The window did not reach the expected state in time.")
            Await Task.Delay(50)
        End While
    End Function

    ''' <summary>All ToolStrip items shown under root (ribbon, status bar) and in the given menus.</summary>
    Private Iterator Function ShownItems(root As Control) As IEnumerable(Of ToolStripItem)
        Dim strip = TryCast(root, ToolStrip)
        If strip IsNot Nothing Then
            For Each item As ToolStripItem In strip.Items
                Yield item
            Next
        End If
        For Each child As Control In root.Controls
            For Each item In ShownItems(child)
                Yield item
            Next
        Next
    End Function

    ''' <summary>Clicks the ribbon or status-bar item whose caption is the given text.</summary>
    Public Sub ClickItem(root As Control, caption As String)
        Dim wanted = caption.Replace(vbCrLf, " ").Replace(vbLf, " ")
        Dim item = ShownItems(root).FirstOrDefault(Function(i) i.Text.Replace(vbCrLf, " ").Replace(vbLf, " ") = wanted)
        Assert.True(item IsNot Nothing, "No item captioned " & caption)
        Assert.True(item.Enabled, caption & " is disabled")
        item.PerformClick()
    End Sub

    ''' <summary>Whether the item captioned caption is shown enabled.</summary>
    Public Function IsItemEnabled(root As Control, caption As String) As Boolean
        Return ShownItems(root).First(Function(i) i.Text.Replace(vbCrLf, " ").Replace(vbLf, " ") = caption).Enabled
    End Function

    ''' <summary>Clicks the item captioned caption in the context menu that is open now.</summary>
    Public Sub ClickMenuItem(menu As ContextMenuStrip, caption As String)
        Dim item = menu.Items.Cast(Of ToolStripItem)().FirstOrDefault(Function(i) i.Text = caption)
        Assert.True(item IsNot Nothing, "No menu item captioned " & caption)
        Assert.True(item.Enabled, caption & " is disabled")
        item.PerformClick()
        menu.Close()
    End Sub

    ''' <summary>
    ''' Answers the next modal window (message box or dialog) that opens: handler gets it and closes it, e.g.
    ''' by clicking one of its buttons. The returned list collects the captions of the windows answered.
    ''' </summary>
    Public Function AnswerDialogs(handler As Action(Of Form)) As List(Of String)
        Dim answered As New List(Of String)
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim poll As New Timer() With {.Interval = 100}
        AddHandler poll.Tick,
            Sub()
                For Each openForm In Application.OpenForms.Cast(Of Form)().ToList()
                    If openForm.Modal AndAlso openForm.Visible AndAlso seen.Add(openForm) Then
                        answered.Add(openForm.Text)
                        handler(openForm)
                    End If
                Next
            End Sub
        AnswerPollers.Add(poll)
        poll.Start()
        Return answered
    End Function

    ''' <summary>Clicks the button showing the given text in a window (message box or dialog).</summary>
    Public Sub ClickButton(window As Control, text As String)
        Dim button = AllControls(window).OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = text)
        Assert.True(button IsNot Nothing, $"No button '{text}' in {window.Text}")
        button.PerformClick()
    End Sub

    ''' <summary>The text a message box shows (Mono's message box draws it itself and keeps it in a field).</summary>
    Public Function MessageText(box As Form) As String
        Dim field = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field?.GetValue(box)?.ToString(), box.Text)
    End Function

    Public Iterator Function AllControls(root As Control) As IEnumerable(Of Control)
        For Each child As Control In root.Controls
            Yield child
            For Each grandChild In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

End Module
