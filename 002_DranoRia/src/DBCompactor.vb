Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Text

''' <summary>
''' Compacts standard.sdf in the startup folder by writing a compacted copy, then swapping it in
''' under the original name.
''' </summary>
Public Class DBCompactor
    Private _CompactDone As CompactDoneDelegate

    Public Sub New(ByVal compactDone As CompactDoneDelegate)
        _CompactDone = compactDone
    End Sub

    Public Shared Function DatabasePath() As String
        Return Path.Combine(Application.StartupPath, "standard.sdf")
    End Function

    Public Function RenameDatabasePath() As String
        Return Path.Combine(Application.StartupPath, "standard.sdfr")
    End Function

    Public Function CompactDatabasePath() As String
        Return Path.Combine(Application.StartupPath, "standard.sdfc")
    End Function

    Public Function ConnectionString() As String
        'only used when opening up the database...
        Dim sb As New StringBuilder
        With sb
            .Append("Data Source=")
            .Append(DatabasePath)
            .Append("; password=YOUR_DATABASE_PASSWORD; ssce:max database size=4091; ssce:AutoShrink Threshold=60; ssce:Max Buffer Size = 4096")
        End With
        Return sb.ToString
    End Function

    Public Function CompactConnectionString() As String
        Dim sb As New StringBuilder
        With sb
            .Append("Data Source=")
            .Append(CompactDatabasePath)
            .Append("; password=YOUR_DATABASE_PASSWORD; ssce:max database size=4091; ssce:AutoShrink Threshold=60; ssce:Max Buffer Size = 4096")
        End With
        Return sb.ToString
    End Function

    Public Sub CompactDatabase()
        Dim oEngine As New SqlCeEngine(ConnectionString)
        Try
            'Create sdfc file
            Dim databaseFile As String = DatabasePath()
            Dim compactFile As String = CompactDatabasePath()
            Dim renamedFile As String = RenameDatabasePath()
            ' A leftover copy from an earlier run is removed first, because Compact must create
            ' its destination file new.
            If File.Exists(compactFile) Then File.Delete(compactFile)
            If File.Exists(DatabasePath()) Then
                oEngine.Compact(CompactConnectionString)
                'Rename the Files; a renamed copy left by an earlier run is the old database
                If File.Exists(renamedFile) Then File.Delete(renamedFile)
                File.Move(databaseFile, renamedFile)
                File.Move(compactFile, databaseFile)

                'Delete the original file
                File.Delete(renamedFile)
            End If
            ' Runs even when no database file exists, but not when any step above throws.
            _CompactDone.Invoke()
        Finally
            If Not oEngine Is Nothing Then oEngine.Dispose()
        End Try
    End Sub

End Class
