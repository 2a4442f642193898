Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' CyreVan.exe started from a temporary install folder, with the update server stand-in on
''' 127.0.0.1 at its default port. The splash starts its work when it is activated, which takes a
''' window manager: the tests run it on a display of their own, under openbox.
''' </summary>
Public Class CyreVanTests
    Implements IDisposable, IClassFixture(Of PrivateDisplay)

    Private ReadOnly _Install As New InstallCopy()
    Private ReadOnly _Served As String = Path.Combine(_Install.Folder, "served")
    Private ReadOnly _Background As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(_Served)
        File.WriteAllText(_Install.FilePath("data.vnm"), "1")
        WriteServerAddress("127.0.0.1")
    End Sub

    Private Sub WriteServerAddress(ByVal address As String)
        File.WriteAllText(_Install.FilePath("updateserver.dat"), "<xml><Settings><ServerAddress>" & address & "</ServerAddress></Settings></xml>")
    End Sub

    Private Function StartServer() As Process
        Dim server As String = Path.Combine(InstallCopy.InstallFolder(), "..", "stubs", "UpdateServer", "bin", "UpdateServer.exe")
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & server & """ served .") With {.WorkingDirectory = _Install.Folder, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading the first output line blocks until the server has printed it, so CyreVan starts
        ' only after that. Dispose kills the server through _Background.
        p.StandardOutput.ReadLine()
        _Background.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Waits until the mail client has started the given total number of times, then checks that
    ''' the Starting Application window exists.
    ''' </summary>
    Private Sub RunCyreVanUntilTheApplicationStarts(ByVal starts As Integer)
        _Background.Add(_Install.Start("CyreVan.exe"))
        Assert.True(InstallCopy.WaitUntil(Function() _Install.MailClientStarts = starts, 60))
        Assert.True(InstallCopy.WaitForWindow("Starting Application", 10))
    End Sub

    <Fact>
    Public Sub AppliesTheUpdateShowsTheMessageAndStartsTheApplication()
        File.WriteAllText(Path.Combine(_Served, "readme.txt"), "new readme")
        File.WriteAllText(Path.Combine(_Served, "MESSAGE.MHT"), "What is new")
        Dim options As New CompilerParameters With {.GenerateExecutable = True, .OutputAssembly = Path.Combine(_Served, "UPDATE.EXE")}
        ' A C# program compiled as the served UPDATE.EXE. It sleeps 2 s, then writes update.ran
        ' into its working directory, and the test expects that file in the install copy.
        Dim result As CompilerResults = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(options,
            "class Update { static void Main() { System.Threading.Thread.Sleep(2000); System.IO.File.WriteAllText(""update.ran"", ""yes""); } }")
        Assert.Empty(result.Errors)
        StartServer()

        _Background.Add(_Install.Start("CyreVan.exe"))
        Assert.True(InstallCopy.WaitForWindow("BriraVel Message", 60))
        ' While the message is shown, a window titled Requesting followed by a quoted name must
        ' also exist; xwininfo puts quotes around titles.
        Assert.Matches("""Requesting: [^""]+""", InstallCopy.WindowTitles())
        Assert.Equal(0, _Install.MailClientStarts)
        ' Pressing Return in the activated message window closes it, and only then may the
        ' application start.
        Process.Start("xdotool", "search --name ""BriraVel Message"" windowactivate --sync key Return").WaitForExit()

        Assert.True(InstallCopy.WaitUntil(Function() _Install.MailClientStarts = 1, 60))
        Assert.True(File.Exists(_Install.FilePath("update.ran")))
        Assert.Equal("new readme", File.ReadAllText(_Install.FilePath("readme.txt")))
        ' After the update, only Update.cfg remains in softwareupdate.
        Assert.Equal({"Update.cfg"}, Directory.GetFiles(_Install.FilePath("softwareupdate")).Select(AddressOf Path.GetFileName))
    End Sub

    <Fact>
    Public Sub WithNothingNewTheApplicationStartsAtOnce()
        File.WriteAllText(Path.Combine(_Served, "readme.txt"), "new readme")
        StartServer()
        RunCyreVanUntilTheApplicationStarts(1)
        ' pkill ends every process whose command line contains the install folder, including the
        ' mail client. Deleting readme.txt then shows whether the second run downloads it again.
        Process.Start("pkill", "-f " & _Install.Folder).WaitForExit()
        File.Delete(_Install.FilePath("readme.txt"))

        RunCyreVanUntilTheApplicationStarts(2)
        Assert.False(File.Exists(_Install.FilePath("readme.txt")))
    End Sub

    <Fact>
    Public Sub StartedFromAnotherFolderItUpdatesItsOwnFolder()
        File.WriteAllText(Path.Combine(_Served, "readme.txt"), "new readme")
        StartServer()
        ' The working directory is the served folder, yet readme.txt must be written into the
        ' install copy.
        _Background.Add(_Install.Start("CyreVan.exe", workingDirectory:=_Served))
        Assert.True(InstallCopy.WaitUntil(Function() _Install.MailClientStarts = 1, 60))
        Assert.Equal("new readme", File.ReadAllText(_Install.FilePath("readme.txt")))
    End Sub

    <Fact>
    Public Sub WithTheServerDownTheApplicationStartsAnyway()
        ' Killing the server at once leaves nothing listening, and the application must still
        ' start.
        StartServer().Kill()
        RunCyreVanUntilTheApplicationStarts(1)
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData(Nothing)>
    Public Sub WithoutAServerNameItEnds(ByVal address As String)
        ' Nothing deletes the settings file, while an empty string writes an empty ServerAddress.
        If address Is Nothing Then File.Delete(_Install.FilePath("updateserver.dat")) Else WriteServerAddress(address)
        Using p As Process = _Install.Start("CyreVan.exe")
            Assert.True(InstallCopy.WaitForWindow("CyreVan", 60))
            ' The anchored name matches only a window titled exactly CyreVan; Return dismisses it,
            ' and CyreVan must then end.
            Process.Start("xdotool", "search --name ""^CyreVan$"" windowactivate --sync key Return").WaitForExit()
            Assert.True(p.WaitForExit(20000))
        End Using
        Assert.Equal(0, _Install.MailClientStarts)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Background processes are killed before InstallCopy.Dispose deletes the folder.
        For Each p As Process In _Background
            If Not p.HasExited Then p.Kill()
        Next
        _Install.Dispose()
    End Sub
End Class
