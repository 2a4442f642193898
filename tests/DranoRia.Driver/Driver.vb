Imports System.Reflection

''' <summary>
''' Test driver, copied beside DranoRia.exe: it runs DranoRia's form as DranoRia.exe does and,
''' once the tray icon has started, does what the user does on it (under Xvfb there is no tray
''' to click): "click-stop", "click-shutdown", "menu-cancel" or "menu-shutdown".
''' It prints the form's Opacity after a click on the icon.
''' </summary>
Module Driver
    <STAThread>
    Sub Main(ByVal args() As String)
        Dim form As New DranoRia.DranoRiaForm
        Dim poll As New Timer With {.Interval = 50}
        AddHandler poll.Tick,
            Sub()
                Dim animator As DranoRia.IconAnimator = CType(GetType(DranoRia.DranoRiaForm).GetField("_IconAnimator", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), DranoRia.IconAnimator)
                If animator Is Nothing Then Return
                poll.Stop()
                Dim trayIcon As NotifyIcon = animator._TrayIcon
                If args(0).StartsWith("click") Then
                    GetType(NotifyIcon).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(trayIcon, {EventArgs.Empty})
                    Console.WriteLine("Opacity=" & form.Opacity)
                    CType(form.Controls(If(args(0) = "click-stop", "StopRadioButton", "ContinueAndCloseWindowsRadioButton")), RadioButton).Checked = True
                    CType(form.Controls("OkButton"), Button).PerformClick()
                ElseIf args(0) = "menu-cancel" Then
                    trayIcon.ContextMenuStrip.Items("CancelToolStripMenuItem").PerformClick()
                Else
                    trayIcon.ContextMenuStrip.Items("ShutDownWindowsWhenCompleteToolStripMenuItem").PerformClick()
                End If
            End Sub
        poll.Start()
        Application.Run(form)
    End Sub
End Module
