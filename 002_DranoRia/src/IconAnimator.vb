Imports System.Timers

''' <summary>
''' Shows a tray icon and cycles it through three images on a timer.
''' </summary>
Public Class IconAnimator
    Implements IDisposable
    Private WithEvents _Timer As New Timers.Timer
    Private _IconNum As Integer = 1
    Public WithEvents _TrayIcon As New NotifyIcon

    Dim disposedValue As Boolean = False        ' To detect redundant calls

    Public Sub New()
        With _Timer
            ' After the first 500 ms tick, each case sets how long its image stays: Funds 1000 ms,
            ' the others 300 ms, a 1.6 s cycle.
            .Interval = 500
            .Enabled = True
        End With
        With _TrayIcon
            .Visible = True
        End With
    End Sub

    ''' <summary>
    ''' No SynchronizingObject is set, so this runs on a thread-pool thread.
    ''' </summary>
    Private Sub _Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        ' Dispose sets the tray icon to Nothing, yet ticks can still arrive: the icon is read once.
        Dim trayIcon As NotifyIcon = _TrayIcon
        If trayIcon IsNot Nothing Then
            Select Case _IconNum
                Case 1
                    trayIcon.Icon = My.Resources.Funds
                    _IconNum = 2
                    _Timer.Interval = 1000
                Case 2
                    trayIcon.Icon = My.Resources.BarGraph
                    _IconNum = 3
                    _Timer.Interval = 300
                Case 3
                    trayIcon.Icon = My.Resources.Linegraph
                    _IconNum = 1
                    _Timer.Interval = 300
            End Select
        End If
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _Timer.Dispose()
                If Not _TrayIcon Is Nothing Then
                    _TrayIcon.Icon = Nothing
                    _TrayIcon.Dispose()
                    _TrayIcon = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
