Public Class Main

    Private Sub Main_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The first use of each variable asks with an empty box.
        For i As Integer = 0 To 25
            constantStatus(i) = 1
        Next
    End Sub

    Private Sub EqualButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EqualButton.Click
        ResultLabel.Text = manipulateNumber(calculate(ExpressionTextBox.Text))
    End Sub

End Class
