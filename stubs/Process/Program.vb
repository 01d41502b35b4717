' Stand-in for "Process", the third-party command-line process tool that the program starts from
' its own folder: "Process -k NAME" ends the processes whose name is NAME, and says so.
Module Program
    Function Main(ByVal Args() As String) As Integer
        If Args.Length <> 2 OrElse Args(0) <> "-k" Then
            Console.WriteLine("Usage: Process -k name")
            Return 1
        End If
        Dim Ended As Integer = 0
        For Each Running As Diagnostics.Process In Diagnostics.Process.GetProcesses()
            Try
                ' A process is named after its executable file, less the ".exe" that Windows names give.
                If String.Equals(Running.ProcessName, Args(1), StringComparison.OrdinalIgnoreCase) OrElse
                   String.Equals(Running.ProcessName & ".exe", Args(1), StringComparison.OrdinalIgnoreCase) Then
                    Running.Kill()
                    Console.WriteLine("Killed " & Args(1) & " (" & Running.Id & ")")
                    Ended += 1
                End If
            Catch ex As InvalidOperationException
                ' It ended while the list was read.
            End Try
        Next
        If Ended = 0 Then Console.WriteLine("No process named " & Args(1))
        Return 0
    End Function
End Module
