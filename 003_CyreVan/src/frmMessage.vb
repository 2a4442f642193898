''' <summary>
''' Shows a message downloaded with the software update (MESSAGE.MHT): its text, read-only.
''' </summary>
Public Class frmMessage
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the message file. It must be set before the form loads, because Load reads the whole
    ''' file with no check.
    ''' </summary>
    Public strFileName As String

    Private WithEvents txtMessage As New TextBox
    Private WithEvents btnClose As New Button

    Public Sub New()
        Me.Text = "BriraVel Message"
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.StartPosition = FormStartPosition.CenterScreen
        txtMessage.Multiline = True
        txtMessage.ReadOnly = True
        txtMessage.ScrollBars = ScrollBars.Both
        txtMessage.Dock = DockStyle.Fill
        btnClose.Text = "&Close"
        btnClose.Dock = DockStyle.Bottom
        btnClose.DialogResult = DialogResult.OK
        Me.Controls.Add(txtMessage)
        Me.Controls.Add(btnClose)
        ' Enter and Escape both press Close, and its OK result ends a modal ShowDialog.
        Me.AcceptButton = btnClose
        Me.CancelButton = btnClose
    End Sub

    Private Sub frmMessage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtMessage.Text = System.IO.File.ReadAllText(strFileName)
        ' Focus starts on Close, so a single Return key press dismisses the message.
        btnClose.Select()
    End Sub
End Class
