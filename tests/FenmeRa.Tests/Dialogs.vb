' The tests show forms and modal dialogs on their own thread: they must not run side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>One modal dialog as it was found open: its caption and, for a message box, its text.</summary>
Public NotInheritable Class SeenDialog
    Public Form As Form
    Public Caption As String
    ''' <summary>A message box's text; for any other form its type name in brackets.</summary>
    Public Message As String
    Public Buttons As MessageBoxButtons
End Class

''' <summary>
''' Answers the modal dialogs an action opens, in order, from a Windows Forms timer on the test's
''' thread, and records each one. A dialog that stays open is answered again with the next answer.
''' A dialog with no answer left is closed with Cancel; after the time limit or a failed answer every
''' dialog is closed and hidden, so no test can leave one open.
''' </summary>
Public Module Dialogs

    Private ReadOnly BoxType As Type = GetType(MessageBox).GetNestedType("MessageBoxForm", BindingFlags.NonPublic)

    ''' <summary>Closes the dialog with the button that carries the result, or by setting it.</summary>
    Public Function Reply(ByVal result As DialogResult, Optional ByVal prepare As Action(Of Form) = Nothing) As Action(Of Form)
        Return Sub(dialog)
                   If prepare IsNot Nothing Then prepare(dialog)
                   Dim button = AllControls(dialog).OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = result)
                   If button IsNot Nothing Then button.PerformClick() Else dialog.DialogResult = result
               End Sub
    End Function

    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return AllControls(parent).OfType(Of T)().First(Function(c) c.Name = name)
    End Function

    Private Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Runs the action, answering its dialogs; fails when an answer is left over.</summary>
    Public Function Answer(ByVal action As Action, ParamArray answers() As Action(Of Form)) As List(Of SeenDialog)
        Dim seen As New List(Of SeenDialog)
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim busy As New HashSet(Of Form)
        Dim failures As New List(Of Exception)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(20)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim open As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
                    Dim late As Boolean = failures.Count > 0 OrElse DateTime.Now > deadline
                    Dim dialog As Form = open.LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso (late OrElse Not busy.Contains(f)))
                    If dialog Is Nothing Then Return
                    Dim record As New SeenDialog With {.Form = dialog, .Caption = dialog.Text, .Message = "[" & dialog.GetType().Name & "]"}
                    If dialog.GetType() Is BoxType Then
                        record.Message = CStr(BoxType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog))
                        record.Buttons = CType(BoxType.GetField("msgbox_buttons", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog), MessageBoxButtons)
                    End If
                    seen.Add(record)
                    ' Past the limit, or once an answer has failed, a dialog is closed with Cancel
                    ' and hidden: hiding ends a modal loop whatever state the form is left in.
                    Dim respond As Action(Of Form) = Sub(f)
                                                         f.DialogResult = DialogResult.Cancel
                                                         f.Hide()
                                                     End Sub
                    If Not late Then respond = If(pending.Count > 0, pending.Dequeue(), Reply(DialogResult.Cancel))
                    busy.Add(dialog)
                    ' Answered after the tick returns, so a dialog the answer opens gets its own tick.
                    dialog.BeginInvoke(New MethodInvoker(
                        Sub()
                            Try
                                respond(dialog)
                            Catch ex As Exception
                                failures.Add(ex)
                            Finally
                                busy.Remove(dialog)
                            End Try
                        End Sub))
                End Sub
            timer.Start()
            action()
            timer.Stop()
        End Using
        If failures.Count > 0 Then Throw New AggregateException(failures)
        Assert.True(pending.Count = 0, pending.Count & " answer(s) left; dialogs seen: " & String.Join(" / ", seen.Select(Function(s) s.Message)))
        Return seen
    End Function

    Public Function Messages(ByVal seen As IEnumerable(Of SeenDialog)) As String()
        Return seen.Select(Function(s) s.Message).ToArray()
    End Function

End Module
