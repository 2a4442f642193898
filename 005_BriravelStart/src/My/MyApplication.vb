Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            'Restore is passed as an argument when a restore is done 
            'by RestoreForm.vb when performing a restore.
            For i = 0 To e.CommandLine.Count - 1
                ' Matched case-insensitively at any argument position, so Restore or RESTORE also
                ' sets the flag.
                If e.CommandLine(i).ToLower = "restore" Then
                    g_Restore = True
                End If
            Next
        End Sub
    End Class

End Namespace
