Imports System.IO
Imports System.Threading

''' <summary>
''' Drives a built program as a user starts it: the install folder is copied into a temporary one, and the program runs there under Mono (MONO_IOMAP=all).
''' Disposing ends every process started from that folder and deletes it.
''' </summary>
Public Class InstallCopy
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "briravel-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        For Each name As String In Directory.GetFiles(InstallFolder())
            File.Copy(name, Path.Combine(Folder, Path.GetFileName(name)))
        Next
    End Sub

    Public Shared Function InstallFolder() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(dir.FullName, "Directory.Build.props")) AndAlso Directory.Exists(Path.Combine(dir.FullName, "install"))
            dir = dir.Parent
        Loop
        Return Path.Combine(dir.FullName, "install")
    End Function

    Public Function FilePath(ByVal name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    ''' <summary>
    ''' How often the mail client stand-in started from this folder (the lines of its mailclient.log).
    ''' </summary>
    Public ReadOnly Property MailClientStarts() As Integer
        Get
            Dim log As String = FilePath("mailclient.log")
            Return If(File.Exists(log), File.ReadAllLines(log).Length, 0)
        End Get
    End Property

    Public Function Start(ByVal program As String, Optional ByVal arguments As String = "", Optional ByVal pathFirst As String = Nothing, Optional ByVal workingDirectory As String = Nothing) As Process
        Dim info As New ProcessStartInfo("mono", """" & FilePath(program) & """ " & arguments) With {.WorkingDirectory = If(workingDirectory, Folder), .UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        If pathFirst IsNot Nothing Then info.EnvironmentVariables("PATH") = pathFirst & ":" & Environment.GetEnvironmentVariable("PATH")
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Polls until the condition holds or the time is up; returns the condition's last value.
    ''' </summary>
    Public Shared Function WaitUntil(ByVal condition As Func(Of Boolean), ByVal seconds As Integer) As Boolean
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition() OrElse DateTime.Now > deadline
            Thread.Sleep(200)
        Loop
        Return condition()
    End Function

    ''' <summary>
    ''' The titles of the display's windows, as xwininfo lists them.
    ''' </summary>
    Public Shared Function WindowTitles() As String
        Return Output("xwininfo", "-root -tree")
    End Function

    ''' <summary>
    ''' What a program (an X tool) prints on standard output.
    ''' </summary>
    Public Shared Function Output(ByVal program As String, ByVal arguments As String) As String
        Dim info As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    Public Shared Function WaitForWindow(ByVal title As String, ByVal seconds As Integer) As Boolean
        Return WaitUntil(Function() WindowTitles().Contains("""" & title), seconds)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("pkill", "-f " & Folder).WaitForExit()
        Thread.Sleep(300)
        Directory.Delete(Folder, True)
    End Sub
End Class
