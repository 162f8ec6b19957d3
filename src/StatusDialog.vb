''' <summary>
''' Shows a status window centred on its parent whose label repeats a message followed by a cycling
''' run of dots. setText sets the title and message and restarts the dots.
''' </summary>
Public Class StatusDialog

    Private dots As Integer = 0

    Private Sub StatusDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.CenterToParent()
    End Sub

    Private _text As String

    Sub setText(title As String, text As String)

        _text = text

        Me.Text = title
        Me.Label1.Text = text

        Me.dots = 0

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Dim status As String = _text

        ' Each tick shows dots+1 periods, so the label cycles from one to seven periods.
        If dots < 6 Then
            dots += 1

        Else
            dots = 0

        End If

        For loopCounter As Integer = 0 To dots Step 1
            status = status + "."
        Next

        Me.Label1.Text = status

    End Sub

End Class
