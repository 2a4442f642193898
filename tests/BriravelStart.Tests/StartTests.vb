Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' qixitstart.exe started from a temporary install folder, as a user starts it.
''' </summary>
Public Class StartTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh install copy, because xUnit makes a new instance per test; Dispose
    ''' ends its processes and deletes the copy.
    ''' </summary>
    Private ReadOnly _Install As New InstallCopy()

    ''' <summary>
    ''' Returns true when qixitstart ends within 30 seconds. A process still running is left for the
    ''' install copy's Dispose to end.
    ''' </summary>
    Private Function RunToEnd(Optional ByVal arguments As String = "") As Boolean
        Using p As Process = _Install.Start("qixitstart.exe", arguments)
            Return p.WaitForExit(30000)
        End Using
    End Function

    ''' <summary>
    ''' The version error window must appear and keep qixitstart running until it is killed. The
    ''' mail client must not have started.
    ''' </summary>
    Private Sub AssertVersionErrorShown()
        Using p As Process = _Install.Start("qixitstart.exe")
            Assert.True(InstallCopy.WaitForWindow("Version Error", 30))
            Assert.False(p.HasExited)
            p.Kill()
        End Using
        Assert.Equal(0, _Install.MailClientStarts)
    End Sub

    <Fact>
    Public Sub CurrentVersionStartsTheMailClientAndExits()
        File.WriteAllText(_Install.FilePath("data.vnm"), "1")
        Assert.True(RunToEnd())
        ' The client may start after qixitstart has exited, so its log is polled rather than read
        ' once.
        Assert.True(InstallCopy.WaitUntil(Function() _Install.MailClientStarts = 1, 20))
        Assert.Equal("1", File.ReadAllText(_Install.FilePath("data.vnm")))
    End Sub

    <Fact>
    Public Sub OlderVersionReportsTheFailedUpgrade()
        File.WriteAllText(_Install.FilePath("data.vnm"), "0")
        AssertVersionErrorShown()
        Assert.Equal("0", File.ReadAllText(_Install.FilePath("data.vnm")))
    End Sub

    <Theory>
    <InlineData("2")>
    <InlineData("one")>
    <InlineData(Nothing)>
    Public Sub NewerCorruptOrMissingVersionFileIsReported(ByVal content As String)
        ' With Nothing, no data.vnm is written, which covers the missing-file case.
        If content IsNot Nothing Then File.WriteAllText(_Install.FilePath("data.vnm"), content)
        AssertVersionErrorShown()
    End Sub

    <Fact>
    Public Sub RestoreWaitsForTheRunningMailClient()
        File.WriteAllText(_Install.FilePath("data.vnm"), "1")
        Using client As Process = _Install.Start("mailclient.exe")
            Assert.True(InstallCopy.WaitUntil(Function() _Install.MailClientStarts = 1, 20))
            Using p As Process = _Install.Start("qixitstart.exe", "restore")
                ' With restore, qixitstart must still be running after 3 seconds while the client
                ' runs, and end only after the client is killed.
                Assert.False(p.WaitForExit(3000))
                client.Kill()
                Assert.True(p.WaitForExit(30000))
            End Using
        End Using
        ' The wait ends by starting the client again, which gives its log a second line.
        Assert.True(InstallCopy.WaitUntil(Function() _Install.MailClientStarts = 2, 20))
    End Sub

    <Fact>
    Public Sub WithoutRestoreARunningMailClientIsNotStartedTwice()
        File.WriteAllText(_Install.FilePath("data.vnm"), "1")
        Using client As Process = _Install.Start("mailclient.exe")
            Assert.True(InstallCopy.WaitUntil(Function() _Install.MailClientStarts = 1, 20))
            Assert.True(RunToEnd())
            ' The pause gives a second client, if one were wrongly started, time to log before the
            ' count is checked.
            Threading.Thread.Sleep(3000)
            Assert.Equal(1, _Install.MailClientStarts)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Install.Dispose()
    End Sub
End Class
