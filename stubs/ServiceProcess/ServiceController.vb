' Stands in for System.ServiceProcess.ServiceController and the Windows service manager
' (Mono's ServiceController throws NotImplementedException). Only the members ServerSetup calls.
' A service is the record stubs/nssm writes beside this program (Services\<name>.txt, holding the
' application's path); Start runs "nssm.exe run <name>", which keeps the application running and
' writes Services\<name>.pid while it does; Stop asks it to end through Services\<name>.stop.
Imports System.IO

Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
    End Enum

    Public Class TimeoutException
        Inherits SystemException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ServiceController

        Private Shared ReadOnly strFolder As String = Path.Combine(Path.GetDirectoryName(GetType(ServiceController).Assembly.Location), "Services")
        Private ReadOnly strName As String

        Public Sub New(ByVal name As String)
            strName = name
        End Sub

        Public ReadOnly Property DisplayName As String
            Get
                Return strName
            End Get
        End Property

        Public Shared Function GetServices() As ServiceController()
            If Not Directory.Exists(strFolder) Then Return New ServiceController() {}
            Return Directory.GetFiles(strFolder, "*.txt").Select(Function(f) New ServiceController(Path.GetFileNameWithoutExtension(f))).ToArray
        End Function

        ' Running while the supervisor named in the .pid file is alive; StopPending once asked to stop.
        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Not File.Exists(fnFile(".txt")) Then Throw New InvalidOperationException("Service " & strName & " was not found on computer '.'.")
                Try
                    If Process.GetProcessById(CInt(File.ReadAllText(fnFile(".pid")))).HasExited = False Then
                        Return If(File.Exists(fnFile(".stop")), ServiceControllerStatus.StopPending, ServiceControllerStatus.Running)
                    End If
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidCastException
                End Try
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

        Public Sub Start()
            If Status <> ServiceControllerStatus.Stopped Then Throw New InvalidOperationException("Cannot start service " & strName & " on computer '.'.")
            Process.Start(Path.Combine(Path.GetDirectoryName(strFolder), "nssm.exe"), "run """ & strName & """")
        End Sub

        Public Sub [Stop]()
            If Status = ServiceControllerStatus.Stopped Then Throw New InvalidOperationException("Cannot stop " & strName & " service on computer '.'.")
            File.WriteAllText(fnFile(".stop"), "")
        End Sub

        ' As the real one: checks, then polls every 250 ms until the status is reached or the time is up.
        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
            Dim dtStart As DateTime = DateTime.UtcNow
            Do Until Status = desiredStatus
                If DateTime.UtcNow - dtStart > timeout Then Throw New TimeoutException("Time out has expired and the operation has not been completed.")
                Threading.Thread.Sleep(250)
            Loop
        End Sub

        Private Function fnFile(ByVal strExt As String) As String
            Return Path.Combine(strFolder, strName & strExt)
        End Function

    End Class

End Namespace
