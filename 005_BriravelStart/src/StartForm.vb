' Acts as a hidden launcher that decides whether the mail client may start and whether the
' database needs upgrading first. On load it checks for a running client process, honouring the
' g_Restore flag that application startup sets when a "restore" command-line argument is present.
' It then reads the version number stored in a text file beside the executable and compares it
' with CurrentVersion: an equal number starts the client, a smaller one runs the Upgrade chain
' first, and a larger, missing or unparsable one shows an error. Upgrade steps advance one version
' at a time and rewrite the version file when the chain reaches CurrentVersion.
Imports System.IO
Imports System.Data.SqlServerCe
Imports System.Text

''' <summary>
''' This form is suposed to be invisible and start the main app.
''' All this app does is start the client or upgrade the database before
''' starting the client.
''' </summary>
Public Class StartForm

    ''' <summary>
    ''' The version this build expects. Load compares the file's number against it, and it is where
    ''' the Upgrade chain stops.
    ''' </summary>
    Private ReadOnly Property CurrentVersion() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Opens the file with append set to False, so the version file holds only the current number,
    ''' which Load reads back on the next start.
    ''' </summary>
    Public Sub UpdateVersionFile()
        Dim fPath As String = Path.Combine(Application.StartupPath, "data.vnm")
        Using writer As New StreamWriter(fPath, False)
            writer.Write(CurrentVersion.ToString.Trim)
        End Using
    End Sub

    Private Sub StartForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If g_Restore = True Then
            ' During a restore the launcher waits for the running client to exit, pumping messages
            ' so the form stays responsive, before it checks versions.
            Do While ProcessIsRunning("MailClient") = True
                System.Windows.Forms.Application.DoEvents()
            Loop
        Else
            ' Outside a restore, an already running client means nothing more is done, so a second
            ' client is never launched.
            If ProcessIsRunning("MailClient") = True Then
                Me.Close()
                Exit Sub
            End If
        End If
        Dim fPath As String = Path.Combine(Application.StartupPath, "data.vnm")
        If File.Exists(fPath) Then
            Dim ver As String = String.Empty
            Using sReader As New StreamReader(fPath)
                ver = sReader.ReadToEnd
            End Using
            Try
                ' Text that cannot convert to an integer, such as "abc" or an empty file, throws
                ' here and is reported through VersionFileError. A file containing "1" matches
                ' CurrentVersion and goes straight to StartClient.
                Dim vers As Integer = CType(ver, Integer)
                Select Case vers
                    Case CurrentVersion
                        'We good
                        StartClient()
                    ' An older file version is upgraded step by step from that number. The client
                    ' starts only when the whole chain reports success.
                    Case Is < CurrentVersion
                        'Need Upgrade
                        Dim resultObj As UpgradeResult = Upgrade(vers)
                        If resultObj.Succeeded = True Then
                            StartClient()
                        Else
                            UpgradeFailError(resultObj.ErrorString)
                        End If
                    ' A file version newer than this build cannot be handled here, so the client
                    ' is not started.
                    Case Is > CurrentVersion
                        'Need new installer
                        VersionFileError()
                End Select
            Catch ex As Exception
                VersionFileError()
            End Try
        Else
            VersionFileError()
        End If
        ' Closes the form after every branch, including those that only showed an error, so it
        ' never remains open.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the error text gathered by an upgrade step, which may include a stack trace, between
    ''' fixed lines that ask for a reinstall.
    ''' </summary>
    Private Sub UpgradeFailError(ByVal errorMsg As String)
        Dim sb As New StringBuilder()
        With sb
            .Append("The upgrade attempt failed.")
            .Append(vbCrLf)
            .Append(vbCrLf)
            .Append(errorMsg)
            .Append(vbCrLf)
            .Append(vbCrLf)
            .Append("Briravel must be re-installed.")
        End With
        MessageBox.Show(sb.ToString, "Version Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub VersionFileError()
        Dim sb As New StringBuilder()
        With sb
            .Append("The version file has been corrupted or does not exist.")
            .Append(vbCrLf)
            .Append(vbCrLf)
            .Append("Briravel must be re-installed.")
        End With
        MessageBox.Show(sb.ToString, "Version Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Shows the given detail under a restore-failure heading.
    ''' </summary>
    Private Sub RestoreError(ByVal errorMsg As String)
        Dim sb As New StringBuilder()
        With sb
            .Append("The attempt to restore a backup failed")
            .Append(vbCrLf)
            .Append(vbCrLf)
            .Append(errorMsg)
            .Append(vbCrLf)
            .Append(vbCrLf)

        End With
        MessageBox.Show(sb.ToString, "Restore Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Stamps the version file before launching, so the next start sees the current version.
    ''' </summary>
    Private Sub StartClient()
        'Update Version File
        Dim fPath As String = Path.Combine(Application.StartupPath, "data.vnm")
        Using sWriter As New StreamWriter(fPath)
            ' With only a string and an extra argument, Write treats the text as a format string
            ' and False as its argument. The text has no placeholders, so only the number is
            ' written. The writer, opened without append, replaces the file.
            sWriter.Write(CurrentVersion.ToString.Trim, False)
        End Using
        'Start MailClient
        Dim cPath As String = Path.Combine(Application.StartupPath, "mailclient.exe")
        ' Starts the client from the launcher's own folder without waiting for it.
        System.Diagnostics.Process.Start(cPath)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each call handles one step, fromVersion to fromVersion + 1. On success it either finishes at
    ''' CurrentVersion, or recurses and returns the deeper call's result. With CurrentVersion 4, a
    ''' start from 2 runs step 2, recurses into step 3, and then finishes with Succeeded True. A
    ''' version with no matching case leaves success False, returning a failure with CurrentVersion
    ''' 0.
    ''' </summary>
    Private Function Upgrade(ByVal fromVersion As Integer) As UpgradeResult
        Dim result As New UpgradeResult
        Dim success As Boolean = False
        Dim errorMsg As String = String.Empty
        Select Case fromVersion
            Case 1
                'Upgrade process from Version 1 to Version2

            Case 2
                'Upgrade process from Version 2 to Version 3

            Case 3
                'Upgrade process from Version 3 to Version 4

        End Select
        With result
            If success Then
                If fromVersion + 1 = CurrentVersion Then
                    .Succeeded = True
                    .ErrorString = errorMsg
                    .CurrentVersion = CurrentVersion
                    'Update version file
                    UpdateVersionFile()
                Else
                    'Another jump... recurse on next version
                    result = Upgrade(fromVersion + 1)
                End If
            Else
                .Succeeded = False
                .ErrorString = errorMsg
                .CurrentVersion = 0
            End If
        End With
        Return result
    End Function

    ''' <summary>
    ''' Uses the same one-step recursion as Upgrade, but each case changes the database over its own
    ''' connection, opened from ConnectionString.
    ''' </summary>
    Private Function UpgradeOLD(ByVal fromVersion As Integer) As UpgradeResult
        Dim result As New UpgradeResult
        Dim success As Boolean = False
        Dim errorMsg As String = String.Empty
        Select Case fromVersion
            Case 1
                'Upgrade process from Version 1 to Version2
                '1.  Add "NotifyBulkPop3Download" to tbOptions
                Try
                    ' The column is added as nullable, filled with 1, and only then made NOT NULL,
                    ' so rows that already exist have a value before the constraint applies.
                    Dim sqlText As String = "alter table tbOptions add NotifyBulkPop3Download bit NULL"
                    Using pConn As New SqlCeConnection(ConnectionString)
                        Using pComm As New SqlCeCommand(sqlText, pConn)
                            pConn.Open()
                            pComm.ExecuteNonQuery()
                            'Set the new field to a value
                            sqlText = "Update tbOptions set NotifyBulkPop3Download = 1"
                            pComm.CommandText = sqlText
                            pComm.ExecuteNonQuery()
                            'Set the field to not null
                            sqlText = "alter table tbOptions alter column NotifyBulkPop3Download bit NOT NULL"
                            pComm.CommandText = sqlText
                            pComm.ExecuteNonQuery()
                        End Using
                    End Using
                    success = True
                Catch ex As Exception
                    ' The message and stack trace are kept together so that UpgradeFailError can
                    ' show the full detail to the user.
                    errorMsg = ex.Message & vbCrLf & ex.StackTrace
                    success = False
                End Try

            Case 2
                'Upgrade process from Version 2 to Version 3
                '1.  Add "AutoAddRecipientsToContacts" to tbOptions
                Try
                    Dim sqlText As String = "alter table tbOptions add AutoAddRecipientsToContacts bit NULL"
                    Using pConn As New SqlCeConnection(ConnectionString)
                        Using pComm As New SqlCeCommand(sqlText, pConn)
                            pConn.Open()
                            pComm.ExecuteNonQuery()
                            'Set the new field to a value
                            sqlText = "Update tbOptions set AutoAddRecipientsToContacts = 1"
                            pComm.CommandText = sqlText
                            pComm.ExecuteNonQuery()
                            'Set the field to not null
                            sqlText = "alter table tbOptions alter column AutoAddRecipientsToContacts bit NOT NULL"
                            pComm.CommandText = sqlText
                            pComm.ExecuteNonQuery()
                        End Using
                    End Using
                    success = True
                Catch ex As Exception
                    errorMsg = ex.Message & vbCrLf & ex.StackTrace
                    success = False
                End Try

            Case 3
                'Upgrade process from Version 3 to Version 4
                '1. Create table tbMarketingRatings
                Try
                    ' This step only creates a new empty table, so no backfill is needed.
                    Dim sqlText As String = "CREATE TABLE tbMarketingRatings (UserID nvarchar (100) NOT NULL, MailID nvarchar (36) NOT NULL, RatingType tinyint NOT NULL, Rating tinyint NOT NULL)"
                    Using pConn As New SqlCeConnection(ConnectionString)
                        Using pcomm As New SqlCeCommand(sqlText, pConn)
                            pConn.Open()
                            pcomm.ExecuteNonQuery()
                        End Using
                    End Using
                    success = True
                Catch ex As Exception
                    errorMsg = ex.Message & vbCrLf & ex.StackTrace
                    success = False
                End Try

        End Select
        With result
            If success Then
                If fromVersion + 1 = CurrentVersion Then
                    .Succeeded = True
                    .ErrorString = errorMsg
                    .CurrentVersion = CurrentVersion
                    'Update version file
                    UpdateVersionFile()
                Else
                    'Another jump... recurse on next version
                    result = Upgrade(fromVersion + 1)
                End If
            Else
                .Succeeded = False
                .ErrorString = errorMsg
                .CurrentVersion = 0
            End If
        End With
        Return result
    End Function
    ''' <summary>
    ''' Carries one upgrade outcome back to Load. On failure it holds the error text and
    ''' CurrentVersion 0.
    ''' </summary>
    Private Class UpgradeResult
        Private _Succeeded As Boolean = False
        Private _ErrorString As String = String.Empty
        Private _CurrentVersion As Integer = 0

        Public Sub New()
            MyBase.New()

        End Sub

        Public Property Succeeded() As Boolean
            Get
                Return _Succeeded
            End Get
            Set(ByVal Value As Boolean)
                _Succeeded = Value
            End Set
        End Property

        Public Property ErrorString() As String
            Get
                Return _ErrorString
            End Get
            Set(ByVal Value As String)
                _ErrorString = Value
            End Set
        End Property

        Public Property CurrentVersion() As Integer
            Get
                Return _CurrentVersion
            End Get
            Set(ByVal Value As Integer)
                _CurrentVersion = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Produces a fixed-width 14-digit timestamp: four digits of year, then two each for month,
    ''' day, hour, minute and second. For example, month 3 becomes "03". Any exception yields a
    ''' fixed fallback of the same width.
    ''' </summary>
    Public Function DateToString(ByVal value As DateTime) As String
        Dim Result As String
        Try
            Dim returnValue As New StringBuilder()
            returnValue.Append(Format(value.Year, "0000"))
            returnValue.Append(Format(value.Month, "00"))
            returnValue.Append(Format(value.Day, "00"))
            returnValue.Append(Format(value.Hour, "00"))
            returnValue.Append(Format(value.Minute, "00"))
            returnValue.Append(Format(value.Second, "00"))
            Result = returnValue.ToString
        Catch ex As Exception
            Result = "20000101000000"
        End Try
        Return Result
    End Function

    Public Function DatabasePath() As String
        ' The database file is expected in the same folder as the executable.
        Return Path.Combine(Application.StartupPath, "standard.sdf")
    End Function

    ''' <summary>
    ''' Each call builds a fresh string from DatabasePath, adding the password and the size, shrink
    ''' and buffer settings.
    ''' </summary>
    Public Function ConnectionString() As String
        Dim sb As New StringBuilder
        With sb
            .Append("Data Source=")
            .Append(DatabasePath)
            .Append("; password=YOUR_DATABASE_PASSWORD; ssce:max database size=4091; ssce:AutoShrink Threshold=60; ssce:Max Buffer Size = 4096")
        End With
        Return sb.ToString
    End Function
End Class
