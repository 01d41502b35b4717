Imports Xunit.Runners

' Runs the tests of this assembly with no command-line arguments, so that the program's
' Command() is empty as when a user starts it.
Module Program
    Function Main() As Integer
        Dim Passed As Integer = 0
        Dim Failed As Integer = 0
        Dim Finished As New Threading.ManualResetEvent(False)
        ' WithoutAppDomain runs the tests inside this process, so the forms and shared variables
        ' they use live here.
        Using Runner As AssemblyRunner = AssemblyRunner.WithoutAppDomain(GetType(Program).Assembly.Location)
            Runner.OnTestPassed = Sub(Info)
                                      Passed += 1
                                      Console.WriteLine("PASS " & Info.TestDisplayName)
                                  End Sub
            Runner.OnTestFailed = Sub(Info)
                                      Failed += 1
                                      Console.WriteLine("FAIL " & Info.TestDisplayName & vbLf & Info.ExceptionMessage & vbLf & Info.ExceptionStackTrace)
                                  End Sub
            Runner.OnExecutionComplete = Sub(Info) Finished.Set()
            ' Tests run one at a time because they share the registry, the current folder and the
            ' open message boxes.
            Runner.Start(parallel:=False)
            ' Blocks until OnExecutionComplete sets the event.
            Finished.WaitOne()
            ' Completion can be reported before the runner is idle, and disposing an
            ' AssemblyRunner that is not idle is refused, so Main waits.
            While Runner.Status <> AssemblyRunnerStatus.Idle
                Threading.Thread.Sleep(50)
            End While
        End Using
        Console.WriteLine(Passed & " passed, " & Failed & " failed")
        ' The exit code is 0 only if nothing failed and at least one test passed. An empty run
        ' counts as failure.
        Return If(Failed = 0 AndAlso Passed > 0, 0, 1)
    End Function
End Module
