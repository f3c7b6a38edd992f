// Test runner: runs every method marked [Test] on this STA thread with a WinForms context, prints one line per
// failure and then "N passed, N failed"; exit code 1 on any failure. An argument runs only the tests whose name holds it.
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

static class Runner
{
    const int TimeoutSeconds = 120;

    [STAThread]
    static int Main(string[] args)
    {
        Console.OutputEncoding = new System.Text.UTF8Encoding(false);
        System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        int passed = 0, failed = 0;
        string current = "";
        var watchdog = new System.Threading.Timer(_ =>
        {
            Console.WriteLine("FAIL " + current + ": still running after " + TimeoutSeconds + " s");
            Console.WriteLine(passed + " passed, " + (failed + 1) + " failed");
            Environment.Exit(1);
        });
        var tests = from t in typeof(Runner).Assembly.GetTypes()
                    from m in t.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.Instance | BindingFlags.DeclaredOnly)
                    where m.GetCustomAttributes(typeof(TestAttribute), false).Any()
                    let name = t.Name + "." + m.Name
                    where args.Length == 0 || name.Contains(args[0])
                    orderby name
                    select new { name, t, m };
        foreach (var test in tests)
        {
            current = test.name;
            watchdog.Change(TimeoutSeconds * 1000, System.Threading.Timeout.Infinite);
            try
            {
                TestKit.Start();
                test.m.Invoke(test.m.IsStatic ? null : Activator.CreateInstance(test.t), null);
                TestKit.Finish();
                passed++;
            }
            catch (Exception e)
            {
                var ex = e is TargetInvocationException && e.InnerException != null ? e.InnerException : e;
                failed++;
                Console.WriteLine("FAIL " + test.name + ": " + (ex is TestFailure ? ex.Message : ex.ToString()));
            }
            finally
            {
                TestKit.Reset();
            }
        }
        watchdog.Dispose();
        Console.WriteLine(passed + " passed, " + failed + " failed");
        return failed > 0 ? 1 : 0;
    }
}
