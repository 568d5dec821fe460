' Stands in for nssm.exe (the Non-Sucking Service Manager), which is Windows-only. Only the
' commands ServerSetup gives: "install <name> <program>" and "remove <name> confirm", which write
' and delete the service record Services\<name>.txt beside this program. The service manager
' stand-in (stubs/ServiceProcess) starts a service as "run <name>": like nssm's service host this
' runs the program (a .NET exe, run by Mono, with MONO_IOMAP=all), starts it again when it exits
' by itself, and ends it when Services\<name>.stop appears.
Imports System.IO

Module modNssm

    ' ServerSetup starts this program as "<folder>\nssm.exe": on Mono the backslash is no separator of its own.
    Private ReadOnly strFolder As String = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location.Replace("\"c, Path.DirectorySeparatorChar)), "Services")

    Function Main(ByVal args() As String) As Integer
        If args.Length = 3 AndAlso args(0) = "install" Then
            If File.Exists(fnFile(args(1), ".txt")) Then
                Console.Error.WriteLine("Error creating service!")
                Return 1
            End If
            Directory.CreateDirectory(strFolder)
            File.WriteAllText(fnFile(args(1), ".txt"), args(2))
            Console.WriteLine("Service """ & args(1) & """ installed successfully!")
        ElseIf args.Length = 3 AndAlso args(0) = "remove" AndAlso args(2) = "confirm" Then
            If Not File.Exists(fnFile(args(1), ".txt")) Then
                Console.Error.WriteLine("Can't open service!")
                Return 1
            End If
            File.Delete(fnFile(args(1), ".txt"))
            Console.WriteLine("Service """ & args(1) & """ removed successfully!")
        ElseIf args.Length = 2 AndAlso args(0) = "run" Then
            subRun(args(1))
        Else
            Console.Error.WriteLine("Usage: nssm install <servicename> <program> | nssm remove <servicename> confirm")
            Return 1
        End If
        Return 0
    End Function

    Private Sub subRun(ByVal strName As String)
        Dim strProgram As String = File.ReadAllText(fnFile(strName, ".txt")).Replace("\"c, Path.DirectorySeparatorChar)
        Dim psiProgram As New ProcessStartInfo(strProgram) With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(strProgram)}
        psiProgram.EnvironmentVariables("MONO_IOMAP") = "all"
        File.Delete(fnFile(strName, ".stop"))
        Dim prProgram As Process = Process.Start(psiProgram)
        Dim dtStarted As DateTime = Now
        File.WriteAllText(fnFile(strName, ".pid"), Process.GetCurrentProcess.Id.ToString)
        Do Until File.Exists(fnFile(strName, ".stop"))
            If prProgram.WaitForExit(250) Then
                ' Like nssm's throttling: a program that ran less than 1.5 s is started again only 1.5 s after its start.
                Threading.Thread.Sleep(Math.Max(0, 1500 - CInt((Now - dtStarted).TotalMilliseconds)))
                prProgram = Process.Start(psiProgram)
                dtStarted = Now
            End If
        Loop
        If Not prProgram.HasExited Then prProgram.Kill()
        prProgram.WaitForExit()
        File.Delete(fnFile(strName, ".pid"))
        File.Delete(fnFile(strName, ".stop"))
    End Sub

    Private Function fnFile(ByVal strName As String, ByVal strExt As String) As String
        Return Path.Combine(strFolder, strName & strExt)
    End Function

End Module
