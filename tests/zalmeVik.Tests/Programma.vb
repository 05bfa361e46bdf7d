Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' Every test runs as a program of its own: the test host starts this assembly under Mono with
''' the test's name, so that Application.StartupPath is the folder of zalmeVik.exe with its DB
''' folder and stand-ins, and an End of the program ends only that process.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Programma
    Private bolFiglio As Boolean

    <System.Runtime.InteropServices.DllImport("libc")>
    Private Sub _exit(ByVal intCodice As Integer)
    End Sub

    <STAThread>
    Public Function Main(ByVal args() As String) As Integer
        bolFiglio = True
        Dim parti() As String = args(0).Split("|"c)
        Dim tipo As Type = GetType(Programma).Assembly.GetType(parti(0))
        Try
            tipo.GetMethod(parti(1)).Invoke(Activator.CreateInstance(tipo), Nothing)
        Catch ex As TargetInvocationException
            Console.WriteLine(ex.InnerException.ToString)
            Return 1
        End Try
        Console.WriteLine("FINE")
        Console.Out.Flush()
        ' Ends at once: at Mono's shutdown the finalizer of a closed dialog may lay out its owner
        ' after the owner's fonts are gone, and fail the process.
        _exit(0)
        Return 0
    End Function

    ''' <summary>
    ''' In the test host: runs the calling test in a process of its own, checks that it printed
    ''' strAtteso and exited with 0, and returns False. In that process: returns True.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function InProcesso(Optional ByVal strAtteso As String = "FINE") As Boolean
        If bolFiglio Then Return True
        Dim metodo As MethodBase = New StackFrame(1).GetMethod()
        Dim psi As New ProcessStartInfo("mono", """" & New Uri(GetType(Programma).Assembly.CodeBase).LocalPath & """ " & metodo.DeclaringType.FullName & "|" & metodo.Name)
        Dim uscita As New StringBuilder
        psi.UseShellExecute = False
        ' As the README's start command: GDI+ with the multi-frame TIFF stand-in.
        psi.EnvironmentVariables("MONO_CONFIG") = Path.Combine(Path.GetDirectoryName(psi.Arguments.Split(""""c)(1)), "mono.config")
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            Dim scrivi As DataReceivedEventHandler = Sub(s, e)
                                                         SyncLock uscita
                                                             uscita.AppendLine(e.Data)
                                                         End SyncLock
                                                     End Sub
            AddHandler p.OutputDataReceived, scrivi
            AddHandler p.ErrorDataReceived, scrivi
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            If Not p.WaitForExit(60000) Then p.Kill()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0 AndAlso uscita.ToString.Contains(strAtteso), uscita.ToString)
        End Using
        Return False
    End Function
End Module
