Imports System.Windows.Forms

''' <summary>
''' Closes the modal boxes that MsgBox and InputBox open, so that no test is left waiting on one.
''' </summary>
Friend Module Boxes
    ''' <summary>
    ''' Runs the action while a timer on this thread answers each box it opens: the box's caption
    ''' is recorded, with ": " and the offered text for an InputBox, whose text becomes the next
    ''' answer; then OK is pressed.
    ''' </summary>
    Public Function Answer(ByVal action As Action, ByVal ParamArray answers() As String) As List(Of String)
        Dim seen As New List(Of String)
        Dim pending As New Queue(Of String)(answers)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToArray()
                    Dim input = box.Controls.OfType(Of TextBox)().FirstOrDefault()
                    If input Is Nothing Then
                        seen.Add(box.Text)
                    Else
                        seen.Add(box.Text & ": " & input.Text)
                        input.Text = If(pending.Count > 0, pending.Dequeue(), "")
                    End If
                    box.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>calculate, failing the test where it shows a box.</summary>
    Public Function Evaluate(ByVal expression As String) As Double
        Dim result As Double
        Xunit.Assert.Empty(Answer(Sub() result = calculate(expression)))
        Return result
    End Function
End Module
