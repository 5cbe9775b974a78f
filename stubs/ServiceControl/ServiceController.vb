' Stand-in for the Windows service control manager, which these machines lack: Mono's own
' ServiceController throws NotImplementedException on Linux. It holds only what the interface
' calls. A service counts as installed when <ServiceName>.exe stands beside the program; it is run
' under mono-service (Debian's mono-4.0-service) with a lock file of this stand-in's own, which
' holds the process id that Status and Stop read.
Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
    End Enum

    Public Class ServiceController

        Public Property ServiceName As String

        Private ReadOnly Property ExePath As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ServiceName & ".exe")
            End Get
        End Property

        Private ReadOnly Property LockPath As String
            Get
                Return ExePath & ".lock"
            End Get
        End Property

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Not File.Exists(ExePath) Then
                    Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '.'.")
                End If
                Return If(ServicePid() > 0, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
            End Get
        End Property

        ' Status is read afresh each time, so there is nothing to refresh.
        Public Sub Refresh()
        End Sub

        Public Sub Start()
            If Status = ServiceControllerStatus.Running Then
                Throw New InvalidOperationException("An instance of the service is already running.")
            End If
            ' A lock file left by a service that did not end cleanly would keep mono-service from starting.
            File.Delete(LockPath)
            Dim info As New ProcessStartInfo("mono-service", String.Format("-d:""{0}"" -l:""{1}"" ""{2}""", AppDomain.CurrentDomain.BaseDirectory, LockPath, ExePath))
            info.UseShellExecute = False
            Process.Start(info).WaitForExit()
            WaitFor(ServiceControllerStatus.Running)
        End Sub

        Public Sub [Stop]()
            Dim pid As Integer = ServicePid()
            If pid = 0 Then
                Throw New InvalidOperationException("The service " & ServiceName & " is not running.")
            End If
            Process.Start("kill", "-TERM " & pid).WaitForExit()
            WaitFor(ServiceControllerStatus.Stopped)
        End Sub

        Private Sub WaitFor(ByVal wanted As ServiceControllerStatus)
            Dim limit As Date = Date.Now.AddSeconds(30)
            While Status <> wanted
                If Date.Now > limit Then
                    Throw New System.TimeoutException("The service " & ServiceName & " did not reach " & wanted.ToString() & ".")
                End If
                Threading.Thread.Sleep(100)
            End While
        End Sub

        ' The process id in the lock file, or 0 when there is none or that process has ended.
        Private Function ServicePid() As Integer
            Dim pid As Integer
            Try
                If Not Integer.TryParse(File.ReadAllText(LockPath).Trim(), pid) Then Return 0
                Return If(File.ReadAllText("/proc/" & pid & "/cmdline").Contains(ServiceName & ".exe"), pid, 0)
            Catch ex As IOException
                Return 0
            End Try
        End Function

    End Class

End Namespace
