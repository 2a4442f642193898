Imports System.IO
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' DranoRia.exe started from a temporary install folder beside a standard.sdf, with the
''' Shutdown stand-in first on PATH, on the tests' display, which has no tray.
''' </summary>
Public Class DranoRiaTests
    Implements IDisposable

    Private ReadOnly _Install As New InstallCopy()
    Private ReadOnly _Database As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9}

    Public Sub New()
        File.WriteAllBytes(_Install.FilePath("standard.sdf"), _Database)
    End Sub

    Friend Shared Function ShutdownStandIn() As String
        Return Path.GetFullPath(Path.Combine(InstallCopy.InstallFolder(), "..", "stubs", "shutdown"))
    End Function

    Friend Shared Function ShutdownLog(ByVal install As InstallCopy) As String
        Dim log As String = install.FilePath("shutdown.log")
        Return If(File.Exists(log), File.ReadAllText(log).Trim(), Nothing)
    End Function

    ''' <summary>
    ''' DranoRia's exit code, or -1 when it has not ended within 30 s.
    ''' </summary>
    Friend Shared Function ExitCode(ByVal p As Process) As Integer
        Return If(p.WaitForExit(30000), p.ExitCode, -1)
    End Function

    Private Sub AssertCompacted()
        Assert.Equal(_Database, File.ReadAllBytes(_Install.FilePath("standard.sdf")))
        Assert.False(File.Exists(_Install.FilePath("standard.sdfc")))
        Assert.False(File.Exists(_Install.FilePath("standard.sdfr")))
        Assert.Equal(_Database.Length.ToString(), File.ReadAllText(_Install.FilePath("data.dbs")))
    End Sub

    <Fact>
    Public Sub CompactsWritesTheSizeAndEnds()
        File.WriteAllBytes(_Install.FilePath("standard.sdfc"), {0})
        File.WriteAllBytes(_Install.FilePath("standard.sdfr"), {0})
        Assert.Equal(0, ExitCode(_Install.Start("DranoRia.exe", "", ShutdownStandIn())))
        AssertCompacted()
        Assert.Null(ShutdownLog(_Install))
    End Sub

    <Fact>
    Public Sub StartedWithSAsksForTheShutdownWhenComplete()
        Assert.Equal(0, ExitCode(_Install.Start("DranoRia.exe", "s", ShutdownStandIn())))
        AssertCompacted()
        Assert.Equal("Shutdown asked for with arguments: /s", ShutdownLog(_Install))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Install.Dispose()
    End Sub
End Class

''' <summary>
''' DranoRia.exe on a display with a tray, used as a user does: xdotool clicks its tray icon (a
''' window in trayer's "panel" window), the dialog's controls (each a window named by its text)
''' and the icon's menu. Its standard.sdf is a FIFO, so the compaction waits until the test opens
''' it for writing.
''' </summary>
Public Class DranoRiaTrayTests
    Implements IDisposable, IClassFixture(Of TrayDisplay)

    Private ReadOnly _Install As New InstallCopy()
    Private ReadOnly _Database As String = _Install.FilePath("standard.sdf")
    Private _DranoRia As Process

    Public Sub New()
        Process.Start("mkfifo", """" & _Database & """").WaitForExit()
    End Sub

    ''' <summary>
    ''' The icon's window: the one child of the tray's first slot in trayer's panel, once it has
    ''' its 24x24 size (while it is 1 pixel wide, a click misses the icon).
    ''' </summary>
    Private Shared Function IconWindow() As String
        Dim lines() As String = InstallCopy.WindowTitles().Split(ChrW(10))
        Dim panel As Integer = Array.FindIndex(lines, Function(line) line.Contains("""panel"""))
        If panel < 0 OrElse panel + 4 >= lines.Length OrElse Not lines(panel + 3).Contains("1 child") Then Return Nothing
        If Not lines(panel + 4).Contains(" 24x24+") Then Return Nothing
        Return lines(panel + 4).Trim().Split(" "c)(0)
    End Function

    ''' <summary>
    ''' The icon's menu: the shown window that is transient for the icon's window.
    ''' </summary>
    Private Shared Function MenuWindow(ByVal icon As String) As String
        For Each window As String In InstallCopy.Output("xdotool", "search --onlyvisible --maxdepth 1 --name ^").Split({ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
            If InstallCopy.Output("xprop", "-id " & window & " WM_TRANSIENT_FOR").Contains(icon) Then Return window
        Next
        Return Nothing
    End Function

    Private Shared Sub Click(ByVal window As String, ByVal x As Integer, ByVal y As Integer, ByVal button As Integer)
        Process.Start("xdotool", String.Format("mousemove --window {0} {1} {2} click {3}", window, x, y, button)).WaitForExit()
        Thread.Sleep(500)
    End Sub

    Private Shared Sub ClickControl(ByVal text As String)
        Click(InstallCopy.Output("xdotool", "search --onlyvisible --name ""^" & text & "$""").Trim(), 10, 8, 1)
    End Sub

    ''' <summary>
    ''' Starts DranoRia and gives its icon's window once the window has kept its size past the
    ''' icon's first animation tick. Now and then that tick, on a timer thread, leaves the window
    ''' 1 pixel wide for good, where no click reaches the icon; DranoRia is then started again
    ''' (its compaction still waits on the FIFO, so it has done nothing yet).
    ''' </summary>
    Private Function StartWithItsIcon(ByVal arguments As String) As String
        For attempt As Integer = 1 To 3
            _DranoRia = _Install.Start("DranoRia.exe", arguments, DranoRiaTests.ShutdownStandIn())
            Assert.True(InstallCopy.WaitUntil(Function() IconWindow() IsNot Nothing, 30))
            Thread.Sleep(1000)
            Dim icon As String = IconWindow()
            If icon IsNot Nothing Then Return icon
            _DranoRia.Kill()
            _DranoRia.WaitForExit()
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Starts DranoRia and, once its icon is in the tray, does the action: "click-ok" or
    ''' "click-stop", a left click on the icon, then OK alone or Stop DranoRia and OK;
    ''' "menu-cancel" or "menu-shutdown", a right click, then the menu's first item (Cancel
    ''' Optimization) or its second (Shut Down Windows When Complete), each 22 pixels high.
    ''' </summary>
    Private Sub StartAndChooseOnTheIcon(ByVal arguments As String, ByVal action As String)
        Dim icon As String = StartWithItsIcon(arguments)
        Assert.NotNull(icon)
        If action.StartsWith("click") Then
            Click(icon, 12, 12, 1)
            If action = "click-stop" Then ClickControl("Stop DranoRia")
            ClickControl("&OK")
        Else
            Click(icon, 12, 12, 3)
            Assert.True(InstallCopy.WaitUntil(Function() MenuWindow(icon) IsNot Nothing, 10))
            Click(MenuWindow(icon), 30, If(action = "menu-cancel", 13, 35), 1)
        End If
    End Sub

    <Theory>
    <InlineData("s", "click-ok")>
    <InlineData("", "menu-shutdown")>
    Public Sub TheShutdownChoiceOnTheIconShutsDownWhenComplete(ByVal arguments As String, ByVal action As String)
        ' Started with s, the left click shows the dialog with the shutdown choice selected; OK keeps it.
        StartAndChooseOnTheIcon(arguments, action)
        Process.Start("sh", "-c "": > '" & _Database & "'""")
        Assert.Equal(0, DranoRiaTests.ExitCode(_DranoRia))
        Assert.True(File.Exists(_Install.FilePath("data.dbs")))
        Assert.Equal("Shutdown asked for with arguments: /s", DranoRiaTests.ShutdownLog(_Install))
    End Sub

    <Theory>
    <InlineData("click-stop")>
    <InlineData("menu-cancel")>
    Public Sub StoppingOnTheIconEndsAtOnceWithoutTheSizeFile(ByVal action As String)
        StartAndChooseOnTheIcon("s", action)
        Assert.Equal(0, DranoRiaTests.ExitCode(_DranoRia))
        Assert.False(File.Exists(_Install.FilePath("data.dbs")))
        Assert.Null(DranoRiaTests.ShutdownLog(_Install))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Install.Dispose()
    End Sub
End Class
