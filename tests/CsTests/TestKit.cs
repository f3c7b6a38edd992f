// Test kit: opens a fresh copy of the repository's project/ folder through the host's stand-in, and answers the
// dialogs a job shows (MessageBox, InputValue, file dialogs, any modal form), recording their text.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

[AttributeUsage(AttributeTargets.Method)]
public class TestAttribute : Attribute { }

public class TestFailure : Exception
{
    public TestFailure(string message) : base(message) { }
}

public static class TestKit
{
    const BindingFlags Flags = BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public;
    static readonly Queue<object> answers = new Queue<object>();
    static readonly List<string> unanswered = new List<string>();
    static string folder;
    static Form current;
    static DateTime since;
    static object answer;
    static Timer timer;

    /// <summary>The text of every dialog shown in this test (message, or title and labels), in order.</summary>
    public static readonly List<string> Messages = new List<string>();

    /// <summary>The text of the last dialog shown ("" when none).</summary>
    public static string LastMessage => Messages.Count == 0 ? "" : Messages[Messages.Count - 1];

    /// <summary>The repository: the nearest folder above the test program (or the current folder) holding project/project.xml.</summary>
    public static string RepoFolder()
    {
        foreach (var first in new[] { AppDomain.CurrentDomain.BaseDirectory, Environment.CurrentDirectory })
            for (var d = new DirectoryInfo(first); d != null; d = d.Parent)
                if (File.Exists(Path.Combine(d.FullName, "project", "project.xml"))) return d.FullName;
        throw new TestFailure("project/project.xml not found above " + AppDomain.CurrentDomain.BaseDirectory);
    }

    /// <summary>Copies project/ to a fresh temporary folder and opens it (no main window); returns the folder.</summary>
    public static string OpenProject()
    {
        folder = Path.Combine(Path.GetTempPath(), "ft-test-" + Guid.NewGuid().ToString("N"));
        Copy(Path.Combine(RepoFolder(), "project"), folder);
        Foxtable.Host.OpenProject(folder, false);
        return folder;
    }

    static void Copy(string source, string target)
    {
        Directory.CreateDirectory(target);
        foreach (var f in Directory.GetFiles(source)) File.Copy(f, Path.Combine(target, Path.GetFileName(f)));
        foreach (var d in Directory.GetDirectories(source)) Copy(d, Path.Combine(target, Path.GetFileName(d)));
    }

    /// <summary>
    /// Queues answers for the next dialogs, one each, in order: a DialogResult closes the dialog with it; a string is typed into an InputValue box (then OK) or chosen as a file dialog's file name;
    /// an Action&lt;Form&gt; is called with the open modal form. A dialog with no answer queued is closed with Cancel
    /// and fails the test.
    /// </summary>
    public static void Answer(params object[] list)
    {
        foreach (var a in list) answers.Enqueue(a);
    }

    /// <summary>Called by the runner before each test: starts watching for dialogs.</summary>
    public static void Start()
    {
        if (timer == null)
        {
            timer = new Timer { Interval = 50 };
            timer.Tick += Tick;
        }
        timer.Start();
    }

    // A dialog is answered once it has been shown for 0.2 s (its own setup done), and again with the same answer when
    // it is still open a second later; it counts as new again once it hides.
    static void Tick(object sender, EventArgs e)
    {
        var dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
        if (dialog == null) return;
        if (dialog != current)
        {
            if (current != null) current.VisibleChanged -= Hidden;
            current = dialog;
            since = DateTime.Now;
            answer = null;
            dialog.VisibleChanged += Hidden;
            return;
        }
        var age = (DateTime.Now - since).TotalMilliseconds;
        if (answer == null && age >= 200)
        {
            var text = dialog.GetType().GetField("msgbox_text", Flags)?.GetValue(dialog) as string
                ?? string.Join(" ", new[] { dialog.Text }.Concat(All(dialog).OfType<Label>().Select(l => l.Text)));
            Messages.Add(text);
            if (answers.Count == 0) unanswered.Add(text);
            answer = answers.Count == 0 ? DialogResult.Cancel : answers.Dequeue();
        }
        else if (answer == null || age < 1000 || answer is Action<Form>) return;
        since = DateTime.Now;
        // Applied after this tick: an answer that opens another dialog must not block the timer.
        var a = answer;
        dialog.BeginInvoke(new Action(() => Apply(dialog, a)));
    }

    static void Hidden(object sender, EventArgs e)
    {
        if (sender == current && !current.Visible) current = null;
    }

    static void Apply(Form dialog, object answer)
    {
        var owner = dialog.GetType().GetField("owner", Flags)?.GetValue(dialog) as FileDialog;
        if (answer is Action<Form> act) act(dialog);
        else if (owner != null && answer is string name)
        {
            // Mono's file dialog: its own closing would turn the result into Cancel unless told the file was chosen.
            owner.FileName = name;
            typeof(FileDialog).GetField("disable_form_closed_event", Flags).SetValue(owner, true);
            dialog.DialogResult = DialogResult.OK;
        }
        else if (answer is string s)
        {
            var box = All(dialog).FirstOrDefault(c => c is TextBoxBase || c is ComboBox);
            if (box != null) box.Text = s;
            dialog.DialogResult = DialogResult.OK;
        }
        else dialog.DialogResult = (DialogResult)answer;
    }

    /// <summary>A control and all the controls inside it.</summary>
    public static IEnumerable<Control> All(Control c) =>
        c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

    public static void Check(bool condition, string what)
    {
        if (!condition) throw new TestFailure(what);
    }

    public static void Equal(object expected, object actual, string what = "")
    {
        if (!Equals(expected, actual)) throw new TestFailure(what + (what == "" ? "" : ": ") + "expected <" + expected + "> but was <" + actual + ">");
    }

    /// <summary>Called by the runner after a test passed: fails it when a dialog came unanswered or an answer was left.</summary>
    public static void Finish()
    {
        if (unanswered.Count > 0) throw new TestFailure("unanswered dialog: " + string.Join(" | ", unanswered));
        if (answers.Count > 0) throw new TestFailure(answers.Count + " answer(s) left: no dialog came for them");
    }

    /// <summary>Called by the runner after each test: closes the forms and the project, forgets answers and texts.</summary>
    public static void Reset()
    {
        timer?.Stop();
        answers.Clear();
        unanswered.Clear();
        Messages.Clear();
        current = null;
        // Disposed, not closed: a form's closing handlers (guards, messages) are no part of the test's cleanup.
        foreach (var f in Application.OpenForms.Cast<Form>().ToArray()) f.Dispose();
        if (folder == null) return;
        Foxtable.Host.CloseProject();
        try { Directory.Delete(folder, true); } catch (IOException) { }
        folder = null;
    }
}
