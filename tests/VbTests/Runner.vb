' Test runner: runs every method marked <Test> on this STA thread with a WinForms context, prints one line per
' failure and then "N passed, N failed"; exit code 1 on any failure. An argument runs only the tests whose name holds it.
Imports System.Reflection

Module Runner
    Const TimeoutSeconds = 120

    <STAThread>
    Function Main(args As String()) As Integer
        Console.OutputEncoding = New System.Text.UTF8Encoding(False)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim passed = 0, failed = 0, current = ""
        Dim watchdog As New Threading.Timer(Sub()
                                                Console.WriteLine("FAIL " & current & ": still running after " & TimeoutSeconds & " s")
                                                Console.WriteLine(passed & " passed, " & (failed + 1) & " failed")
                                                Environment.Exit(1)
                                            End Sub)
        Dim tests = From t In GetType(Runner).Assembly.GetTypes()
                    From m In t.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                    Where m.GetCustomAttributes(GetType(TestAttribute), False).Any()
                    Let name = t.Name & "." & m.Name
                    Where args.Length = 0 OrElse name.Contains(args(0))
                    Order By name
                    Select name, t, m
        For Each test In tests
            current = test.name
            watchdog.Change(TimeoutSeconds * 1000, Threading.Timeout.Infinite)
            Try
                TestKit.Start()
                test.m.Invoke(If(test.m.IsStatic, Nothing, Activator.CreateInstance(test.t)), Nothing)
                TestKit.Finish()
                passed += 1
            Catch ex As Exception
                If TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing Then ex = ex.InnerException
                failed += 1
                Console.WriteLine("FAIL " & test.name & ": " & If(TypeOf ex Is TestFailure, ex.Message, ex.ToString()))
            Finally
                TestKit.Reset()
            End Try
        Next
        watchdog.Dispose()
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed > 0, 1, 0)
    End Function
End Module
