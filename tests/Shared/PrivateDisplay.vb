Imports System.IO
Imports System.Threading

''' <summary>
''' A display of the tests' own, under the openbox window manager; the tests' processes use it.
''' Disposing it gives the tests back the display they had.
''' </summary>
Public Class PrivateDisplay
    Implements IDisposable

    Private ReadOnly _Display As String = ":" & (70 + New Random().Next(20))
    Private ReadOnly _Earlier As String = Environment.GetEnvironmentVariable("DISPLAY")
    Private ReadOnly _Xvfb As Process = Process.Start("Xvfb", _Display & " -screen 0 1024x768x24")
    Private ReadOnly _Programs As New List(Of Process)

    Public Sub New()
        Me.New(False)
    End Sub

    Protected Sub New(ByVal withTray As Boolean)
        Environment.SetEnvironmentVariable("DISPLAY", _Display)
        InstallCopy.WaitUntil(Function() File.Exists("/tmp/.X11-unix/X" & _Display.Substring(1)), 10)
        _Programs.Add(Process.Start("openbox"))
        Thread.Sleep(1000)
        If withTray Then
            _Programs.Add(Process.Start("trayer"))
            Thread.Sleep(1000)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A program that has already ended (openbox can) is passed over, so the others still end.
        For Each p As Process In _Programs
            If Not p.HasExited Then p.Kill()
        Next
        If Not _Xvfb.HasExited Then _Xvfb.Kill()
        Environment.SetEnvironmentVariable("DISPLAY", _Earlier)
    End Sub
End Class

''' <summary>
''' A display of the tests' own with a system tray: openbox and Debian's trayer.
''' </summary>
Public Class TrayDisplay
    Inherits PrivateDisplay

    Public Sub New()
        MyBase.New(True)
    End Sub
End Class
