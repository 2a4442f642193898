' Waits for StartTimer, then shows an animated tray icon and runs the database compactor on a
' worker thread. The compactor's callback only sets a flag. CheckDoneTimer checks that flag on the
' form's thread, then removes the icon, writes the database size to data.dbs, may start a Windows
' shutdown, and closes the form. Shutdown can be requested by an "s" argument, the radio buttons
' or the tray menu.
Imports System.Threading
Imports System.ComponentModel
Imports System.IO

Public Delegate Sub CompactDoneDelegate()

Public Class DranoRiaForm
#Region " Start stop timers "

    ''' <summary>
    ''' The callback runs on the worker thread, so it only records completion and never touches
    ''' controls.
    ''' </summary>
    Private _Compactor As New DBCompactor(AddressOf CompactDone)
    Private _CompactThread As System.Threading.Thread
    Private _IconAnimator As IconAnimator
    Private _ShutDownWhenComplete As Boolean = False
    Private _Done As Boolean = False

    Public Sub New()
        InitializeComponent()
        AddHandler StartTimer.Tick, AddressOf StartTimer_Tick
    End Sub

    Private Sub EndIcon()
        ' Covers closing or stopping before StartTimer fires, when no animator exists yet.
        If Not _IconAnimator Is Nothing Then
            _IconAnimator.Dispose()
        End If
    End Sub

    Private Sub DranoRiaForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        EndIcon()

    End Sub

#End Region
#Region " Start Icon "
    ''' <summary>
    ''' The work starts here, once the designer's StartTimer interval has passed.
    ''' </summary>
    Private Sub StartTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        StartTimer.Stop()
        StartIcon()
        _CompactThread = New Thread(AddressOf _Compactor.CompactDatabase)
        _CompactThread.Start()
        ' Polling starts once the worker is running and goes on until the callback sets _Done.
        CheckDoneTimer.Enabled = True
    End Sub

    Private Sub StartIcon()
        _IconAnimator = New IconAnimator
        ' The first image is given on the form's thread, so the tray window gets this thread's clicks.
        _IconAnimator._TrayIcon.Icon = My.Resources.Funds
        _IconAnimator._TrayIcon.ContextMenuStrip = NotifyIconContextMenuStrip
        AddHandler _IconAnimator._TrayIcon.Click, AddressOf IconClicked
    End Sub
#End Region

#Region " Compact Done. "
    Public ReadOnly Property ShutDownWhenComplete() As Boolean
        Get
            Return _ShutDownWhenComplete
        End Get
    End Property
    Public Sub CompactDone()
        _Done = True
    End Sub

    Private Sub CheckDoneTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckDoneTimer.Tick
        If _Done Then
            EndIcon()
            Me.Opacity = 0
            ' Runs after compaction, so the length recorded is the compacted file's size, written
            ' as bare decimal text.
            WriteSizeFile()
            If ShutDownWhenComplete Then
                System.Diagnostics.Process.Start("Shutdown", "/s")
            End If
            Me.Close()
        End If
    End Sub

    Private Sub WriteSizeFile()

        Dim dbInfo As New FileInfo(DBCompactor.DatabasePath())
        Dim dataFile As String = IO.Path.Combine(Application.StartupPath, "data.dbs")

        Using w As New StreamWriter(dataFile)
            w.Write(dbInfo.Length.ToString.Trim)
        End Using
    End Sub

#End Region
#Region "Button Click Events "
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        Me.Opacity = 0

        If StopRadioButton.Checked Then
            StopNow()
        End If
        ' A Stop choice never reaches here, because StopNow ends the process.
        _ShutDownWhenComplete = ContinueAndCloseWindowsRadioButton.Checked

    End Sub


    Public Sub IconClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' Only sets the radio button to true. This shows a shutdown requested by argument or menu,
        ' and never clears one.
        If ShutDownWhenComplete Then ContinueAndCloseWindowsRadioButton.Checked = True
        Me.Opacity = 1

    End Sub

    Private Sub CancelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelToolStripMenuItem.Click
        StopNow()
    End Sub

    Private Sub ShutDownWindowsWhenCompleteToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ShutDownWindowsWhenCompleteToolStripMenuItem.CheckedChanged
        _ShutDownWhenComplete = ShutDownWindowsWhenCompleteToolStripMenuItem.Checked
    End Sub
#End Region
#Region " Stop Now "
    ''' <summary>
    ''' End terminates the whole process at once, including a running compactor thread, so the tray
    ''' icon is disposed first.
    ''' </summary>
    Private Sub StopNow()
        EndIcon()
        End
    End Sub
#End Region
#Region "Main"

    Private Sub DranoRiaForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim argAry() As String = Environment.GetCommandLineArgs
        Dim arg As String
        For Each arg In argAry
            ' The match is exact and ignores case, so "S" counts but "/s" does not.
            Select Case arg.ToLower
                Case "s"
                    _ShutDownWhenComplete = True
            End Select

        Next
    End Sub
#End Region
End Class
