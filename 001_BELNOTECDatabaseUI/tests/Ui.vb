''' <summary>
''' Plays the user: runs a call on a UI thread and answers each window it opens. Message boxes are
''' recorded in Messages and answered Yes; any other window takes the next step, a list of
''' "control=text" (fill), "?control" (record in Seen) and "control" (click) parts split by "|";
''' a file or folder dialog's step is the path to choose ("" cancels).
''' </summary>
Public Class Ui
  ''' <summary>
  ''' These lists are shared and cleared at the start of each Run, which is why the assembly turns
  ''' off parallel tests.
  ''' </summary>
  Public Shared Messages As New List(Of String)
  Public Shared Seen As New List(Of String)
  Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

  Public Shared Sub Run(ByVal body As Action, ByVal ParamArray steps() As String)
    Dim queue As New Queue(Of String)(steps)
    Dim failure As Exception = Nothing
    Messages.Clear()
    Seen.Clear()
    Dim thread As New Thread(
      Sub()
        ' Creating this control gives the thread a window handle that BeginInvoke can post to.
        Dim poster As New Control
        poster.CreateControl()
        Dim busy As Boolean = False
        ' Every 200 ms the timer looks for a window to answer. busy allows one pending answer at a
        ' time, and BeginInvoke runs the answer outside the Tick handler, because the answer may
        ' itself open a modal window.
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
          Sub()
            ' The last visible form in OpenForms is the one most recently opened, which is the
            ' modal window now waiting.
            Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
            If busy OrElse top Is Nothing Then Return
            busy = True
            poster.BeginInvoke(
              Sub()
                busy = False
                Try
                  Answer(top, queue)
                Catch ex As Exception
                  ' Only the first failure is kept. Closing the window lets the body's modal call
                  ' return, so the thread can end.
                  failure = If(failure, ex)
                  top.Close()
                End Try
              End Sub)
          End Sub
        timer.Start()
        Try
          body()
        Catch ex As Exception
          failure = If(failure, ex)
        End Try
        timer.Dispose()
      End Sub)
    thread.SetApartmentState(ApartmentState.STA)
    thread.Start()
    ' A run stuck on a window gives up after 60 seconds and reports the messages seen so far.
    If Not thread.Join(60000) Then failure = New TimeoutException("still waiting; messages: " & String.Join(" / ", Messages))
    If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    ' Every step must be used up, or the test fails.
    Assert.Empty(queue)
  End Sub

  Private Shared Sub Answer(ByVal top As Form, ByVal queue As Queue(Of String))
    ' A form whose type has a private msgbox_text field is treated as a message box: it is
    ' recorded, answered Yes, and uses no step.
    Dim text As FieldInfo = top.GetType().GetField("msgbox_text", Hidden)
    If text IsNot Nothing Then
      Messages.Add(top.Text & ": " & text.GetValue(top))
      top.DialogResult = DialogResult.Yes
      Return
    End If
    If queue.Count = 0 Then Throw New Exception("unexpected window " & top.Name & " " & top.Text)
    Dim [step] As String = queue.Dequeue()
    ' A DialogForm belongs to a file or folder dialog. Its private owner field gives the dialog,
    ' whose own buttons and file name box are then driven through reflection.
    If top.GetType().Name = "DialogForm" Then
      Dim dialog As Object = top.GetType().GetField("owner", Hidden).GetValue(top)
      Dim kind As Type = If(TypeOf dialog Is FileDialog, GetType(FileDialog), GetType(FolderBrowserDialog))
      If TypeOf dialog Is FileDialog Then Seen.Add(dialog.InitialDirectory)
      If [step] = "" Then
        kind.GetField("cancelButton", Hidden).GetValue(dialog).PerformClick()
      ElseIf TypeOf dialog Is FileDialog Then
        kind.GetField("fileNameComboBox", Hidden).GetValue(dialog).Text = [step]
        kind.GetField("openSaveButton", Hidden).GetValue(dialog).PerformClick()
      Else
        dialog.SelectedPath = [step]
        kind.GetField("okButton", Hidden).GetValue(dialog).PerformClick()
      End If
      Return
    End If
    For Each part As String In [step].Split("|"c)
      Dim name As String = part.Split("="c)(0).TrimStart("?"c)
      ' A tool strip item with that name is clicked through OnItemClicked, so handlers of the
      ' strip's ItemClicked event run.
      Dim item As ToolStripItem = top.Controls.OfType(Of ToolStrip)().Select(Function(s) s.Items(name)).FirstOrDefault(Function(i) i IsNot Nothing)
      If item IsNot Nothing Then
        GetType(ToolStrip).GetMethod("OnItemClicked", Hidden).Invoke(item.Owner, {New ToolStripItemClickedEventArgs(item)})
        Continue For
      End If
      ' Single makes a missing or duplicated control name fail the run.
      Dim control As Control = top.Controls.Find(name, True).Single()
      Dim grid As DataGridView = TryCast(control, DataGridView)
      If part.StartsWith("?") Then
        ' A grid is recorded as "cell0=cell1" for each row, joined by ";".
        Seen.Add(If(grid Is Nothing, control.Text, String.Join(";", grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value))))
      ElseIf part.Contains("=") AndAlso grid IsNot Nothing Then
        ' "grid=value" makes current the single row whose first cell equals value.
        grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) r.Cells(0).Value = part.Split("="c)(1)).Cells(0)
      ElseIf part.Contains("=") Then
        ' Substring keeps every "=" after the first, so a value may itself contain "=".
        control.Text = part.Substring(name.Length + 1)
      ElseIf TypeOf control Is ComboBox Then
        CType(control, ComboBox).DroppedDown = True
        Seen.Add(String.Join(";", CType(control, ComboBox).Items.Cast(Of Object)()))
        CType(control, ComboBox).DroppedDown = False
      Else
        CType(control, Button).PerformClick()
      End If
    Next
  End Sub

End Class
