Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' DranoRia.exe started from a temporary install folder beside a standard.sdf, with the
''' Shutdown stand-in first on PATH.
''' </summary>
Public Class DranoRiaTests
    Implements IDisposable

    Private ReadOnly _Install As New InstallCopy()
    Private ReadOnly _Database As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9}

    Public Sub New()
        File.WriteAllBytes(_Install.FilePath("standard.sdf"), _Database)
        File.Copy(Path.Combine(_Install.InstallFolder(), "..", "tests", "DranoRia.Driver", "bin", "DranoRia.Driver.exe"), _Install.FilePath("DranoRia.Driver.exe"))
    End Sub

    Private Function Run(ByVal program As String, ByVal arguments As String, Optional ByRef output As String = Nothing) As Boolean
        Dim stubs As String = Path.GetFullPath(Path.Combine(_Install.InstallFolder(), "..", "stubs", "shutdown"))
        Using p As Process = _Install.Start(program, arguments, stubs)
            Dim ended As Boolean = p.WaitForExit(30000)
            output = p.StandardOutput.ReadToEnd()
            Return ended
        End Using
    End Function

    Private ReadOnly Property ShutdownLog() As String
        Get
            Dim log As String = _Install.FilePath("shutdown.log")
            Return If(File.Exists(log), File.ReadAllText(log).Trim(), Nothing)
        End Get
    End Property

    Private Sub AssertCompacted()
        Assert.Equal(_Database, File.ReadAllBytes(_Install.FilePath("standard.sdf")))
        Assert.False(File.Exists(_Install.FilePath("standard.sdfc")))
        Assert.False(File.Exists(_Install.FilePath("standard.sdfr")))
        Assert.Equal(_Database.Length.ToString(), File.ReadAllText(_Install.FilePath("data.dbs")))
    End Sub

    <Fact>
    Public Sub CompactsWritesTheSizeAndEnds()
        File.WriteAllBytes(_Install.FilePath("standard.sdfc"), {0})
        Assert.True(Run("DranoRia.exe", ""))
        AssertCompacted()
        Assert.Null(ShutdownLog)
    End Sub

    <Theory>
    <InlineData("DranoRia.exe", "s")>
    <InlineData("DranoRia.Driver.exe", "menu-shutdown")>
    Public Sub AsksForTheShutdownWhenComplete(ByVal program As String, ByVal arguments As String)
        Assert.True(Run(program, arguments))
        AssertCompacted()
        Assert.Equal("Shutdown asked for with arguments: /s", ShutdownLog)
    End Sub

    <Fact>
    Public Sub TheIconClickShowsTheDialogWhoseShutdownChoiceFinishes()
        Dim output As String = Nothing
        Assert.True(Run("DranoRia.Driver.exe", "click-shutdown", output))
        Assert.Contains("Opacity=1", output)
        AssertCompacted()
        Assert.Equal("Shutdown asked for with arguments: /s", ShutdownLog)
    End Sub

    <Theory>
    <InlineData("click-stop")>
    <InlineData("menu-cancel")>
    Public Sub StoppingEndsAtOnceWithoutTheSizeFile(ByVal action As String)
        Assert.True(Run("DranoRia.Driver.exe", action))
        Assert.False(File.Exists(_Install.FilePath("data.dbs")))
        Assert.Null(ShutdownLog)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Install.Dispose()
    End Sub
End Class
