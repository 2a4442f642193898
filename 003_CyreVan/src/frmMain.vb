''' <summary>
''' Runs its startup once, on the form's first activation, as an updater and launcher. It makes sure
''' a softwareupdate folder exists, requires a server address from clsUpdateServerFile, and applies
''' any files waiting in that folder. It then loads DaltaRex.dll by reflection, wires that library's
''' Status event to TaltevanMail_Status, and asks it to check for updates into the same folder.
''' Status events only store text in mstrCurrentStatus, and a timer copies that text to the label. A
''' DONE status applies the folder again, and DONE or ERROR starts qixitstart.exe at most once.
''' </summary>
Public Class frmMain
    Public TaltevanMailAssembly As System.Reflection.Assembly
    Public TaltevanMailClassType As Type
    Public TaltevanMailObj As Object
    ''' <summary>
    ''' True while the Status handler is applying downloaded files; while it is set, the launch of
    ''' qixitstart.exe is held back.
    ''' </summary>
    Dim blnUpdatingFiles As Boolean
    Dim mstrCurrentStatus As String
    ''' <summary>
    ''' Activated fires every time the form regains focus, so this flag limits the startup sequence
    ''' to the first activation.
    ''' </summary>
    Dim blnActivated As Boolean
    ''' <summary>
    ''' Guarantees that qixitstart.exe is started at most once, even if several DONE or ERROR
    ''' statuses arrive.
    ''' </summary>
    Dim blnAppStarted As Boolean

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        blnAppStarted = False
        blnActivated = False
    End Sub

    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Not blnActivated Then
            blnActivated = True
            Try

                If Not System.IO.Directory.Exists(Application.StartupPath() & "\softwareupdate\") Then
                    System.IO.Directory.CreateDirectory(Application.StartupPath() & "\softwareupdate\")
                End If

                Dim udServerAddress As New clsUpdateServerFile

                udServerAddress.Read()

                ' An empty address comes from a missing ServerAddress element or from an
                ' unreadable file, and it ends the process.
                If udServerAddress.strServerAddress.Length = 0 Then
                    MsgBox("Invalid update server name")
                    End
                End If

                ' UpdateFiles returns False only when an error stops it partway through; End then
                ' terminates the whole application.
                If UpdateFiles() = False Then
                    MsgBox("A new version of the client has been downloaded, please restart.", MsgBoxStyle.SystemModal)
                    End
                End If
                ' The DLL is loaded only after UpdateFiles runs, so a replacement copied out of
                ' softwareupdate is the one that gets loaded.
                TaltevanMailAssembly = System.Reflection.Assembly.LoadFrom(Application.StartupPath() & "\DaltaRex.dll")
                TaltevanMailClassType = TaltevanMailAssembly.GetType("DaltaRex.TaltevanMail")
                TaltevanMailObj = TaltevanMailAssembly.CreateInstance("DaltaRex.TaltevanMail")

                Dim objEvent As System.Reflection.EventInfo = TaltevanMailClassType.GetEvent("Status")

                ' // Create the event handler delegate.
                Dim handler As [Delegate] = [Delegate].CreateDelegate( _
                  objEvent.EventHandlerType, Me, "TaltevanMail_Status")

                ' // Add the handler to the event.
                objEvent.AddEventHandler(TaltevanMailObj, handler)

                ' These members are reached through late binding on an Object, so a misspelled
                ' name fails only at run time.
                TaltevanMailObj.TaltevanSettings.ServerAddress = udServerAddress.strServerAddress
                TaltevanMailObj.TaltevanSettings.QueueDirectory = Application.StartupPath() & "\queue\"
                TaltevanMailObj.TaltevanSettings.ClientVersion = "1.0.001"

                TaltevanMailObj.MSPublicKey = ReadPublicKey()

                ' Any downloads land in softwareupdate; they are applied later, when the library
                ' reports DONE.
                TaltevanMailObj.CheckForSoftwareUpdate(Application.StartupPath() & "\softwareupdate\")
            Catch ex As Exception
                MsgBox("An error has occured updating BriraVel." & vbCr & vbLf & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads all of pk.smd, passes it through DecryptData and returns the result; the Finally
    ''' closes the reader even if decryption throws.
    ''' </summary>
    Private Function ReadPublicKey() As String
        Dim objEncryption As New DaltaRex.clsEncryption

        Dim oReader As New System.IO.StreamReader(Application.StartupPath() & "\pk.smd")

        Dim strData As String
        Try
            strData = objEncryption.DecryptData(oReader.ReadToEnd())
        Finally
            oReader.Close()
            oReader.Dispose()
        End Try
        Return strData
    End Function

    Private Sub TaltevanMail_Status(ByVal sender As Object, ByVal e As DaltaRex.StatusEventArgs)
        ' Trim and ToUpper make the match case- and space-insensitive, so " done " counts as DONE.
        If e.Detail.Trim.ToUpper = "DONE" Then
            blnUpdatingFiles = True
            If UpdateFiles() = False Then
                MsgBox("A new version of the client has been downloaded, please restart.")
                End
            End If
            blnUpdatingFiles = False
        End If
        If e.Detail.Trim.ToUpper = "DONE" Or e.Detail.Trim.ToUpper = "ERROR" Then
            ' During the UpdateFiles call above this flag is true, and it is reset right after, so
            ' in practice the launch follows once the files are applied.
            If Not blnUpdatingFiles Then
                If Not blnAppStarted Then
                    blnAppStarted = True
                    Process.Start(Application.StartupPath() & "\qixitstart.exe")
                End If
            End If
            mstrCurrentStatus = "Starting Application"
        Else
            mstrCurrentStatus = e.Detail
        End If
    End Sub

    Private Sub tmrStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrStatus.Tick
        lblStatus.Text = mstrCurrentStatus
    End Sub

    ''' <summary>
    ''' Processes every file in softwareupdate. UPDATE.CFG stays in place, MESSAGE.MHT is shown in a
    ''' dialog and then deleted, and UPDATE.EXE is run, waited for and then deleted. Every other
    ''' file overwrites the file of the same name in the startup folder and is then deleted. Any
    ''' error jumps to return False and leaves the remaining files for a later run.
    ''' </summary>
    Private Function UpdateFiles() As Boolean
        On Error GoTo ErrorHandlerErr
        Dim dir As New System.IO.DirectoryInfo(Application.StartupPath() & "\softwareupdate\")

        Dim arrFiles() As IO.FileInfo = dir.GetFiles()

        For i As Integer = 0 To arrFiles.Length - 1
            Dim fInfo As IO.FileInfo = arrFiles(i)
            If fInfo.Name.ToUpper <> "UPDATE.CFG" Then
                If fInfo.Name.ToUpper = "MESSAGE.MHT" Then
                    Dim fMsg As New frmMessage
                    fMsg.strFileName = fInfo.FullName
                    fMsg.ShowDialog()
                    System.IO.File.Delete(fInfo.FullName)
                ElseIf fInfo.Name.ToUpper = "UPDATE.EXE" Then
                    Dim p As Process = Process.Start(fInfo.FullName)
                    ' This blocks the form's thread until the installer exits, so files copied
                    ' after it are not touched while it runs.
                    p.WaitForExit()
                    System.IO.File.Delete(fInfo.FullName)
                Else
                    System.IO.File.Copy(fInfo.FullName, Application.StartupPath() & "\" & fInfo.Name, True)
                    System.IO.File.Delete(fInfo.FullName)
                End If
            End If
        Next

        Return True

ErrorHandlerErr:

        Return False

    End Function

End Class
