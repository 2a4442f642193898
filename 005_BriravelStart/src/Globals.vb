Imports System.IO

''' <summary>
''' Values and helpers that the start form and the application events share.
''' </summary>
Public Module Globals
    ''' <summary>
    ''' Set by MyApplication_Startup when "restore" is passed on the command line.
    ''' </summary>
    Public g_Restore As Boolean = False

    ''' <summary>
    ''' True while a process of that name (the executable name without .exe, in any case) runs.
    ''' </summary>
    Public Function ProcessIsRunning(ByVal name As String) As Boolean
        For Each p As Process In Process.GetProcesses()
            Try
                If String.Equals(p.ProcessName, name, StringComparison.OrdinalIgnoreCase) Then Return True
                ' Under Mono a managed program runs as the runtime, which names its assembly on the command line.
                Dim cmdLine As String = "/proc/" & p.Id & "/cmdline"
                If p.ProcessName.StartsWith("mono") AndAlso File.Exists(cmdLine) Then
                    For Each arg As String In File.ReadAllText(cmdLine).Split(ChrW(0))
                        If String.Equals(Path.GetFileNameWithoutExtension(arg), name, StringComparison.OrdinalIgnoreCase) Then Return True
                    Next
                End If
            Catch ex As Exception
                ' The process ended while it was looked at.
            End Try
        Next
        Return False
    End Function
End Module
