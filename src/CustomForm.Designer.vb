Partial Class CustomForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        SuspendLayout()
        ' 
        ' CustomForm
        ' 
        ClientSize = New Size(284, 262)
        Name = "CustomForm"
        StartPosition = FormStartPosition.CenterScreen
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ResumeLayout(False)

    End Sub
End Class
