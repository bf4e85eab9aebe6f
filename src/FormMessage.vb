''' <summary>
''' A small window that shows a message while the device works; it hides when the wait ends, and the caller closes it.
''' </summary>
Public Class FormMessage
    Inherits Form

    Private ReadOnly labelMessage As New Label

    Public Sub New()
        Text = "Vibration Evaluation"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ControlBox = False
        TopMost = True
        ClientSize = New Size(300, 80)
        labelMessage.Dock = DockStyle.Fill
        labelMessage.TextAlign = ContentAlignment.MiddleCenter
        Controls.Add(labelMessage)
    End Sub

    ''' <summary>
    ''' Shows the text for that many seconds, painting the window while it waits, then hides the window.
    ''' </summary>
    Public Sub ShowMessage(ByVal message As String, ByVal seconds As Integer)
        labelMessage.Text = message
        Show()
        Dim waitEnd As DateTime = DateTime.Now.AddSeconds(seconds)
        Do While DateTime.Now < waitEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Hide()
    End Sub
End Class
