' Test kit: opens a fresh copy of the repository's project/ folder through the host's stand-in, and answers the
' dialogs a job shows (MessageBox, InputValue, file dialogs, any modal form), recording their text.
Imports System.IO
Imports System.Reflection

<AttributeUsage(AttributeTargets.Method)>
Public Class TestAttribute
    Inherits Attribute
End Class

Public Class TestFailure
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Public Module TestKit
    Private Const Flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Private ReadOnly _answers As New Queue(Of Object)
    Private ReadOnly _unanswered As New List(Of String)
    Private _folder As String
    Private _dialog As Form, _since As Date, _answer As Object
    Private WithEvents _timer As Timer

    ''' <summary>The text of every dialog shown in this test (message, or title and labels), in order.</summary>
    Public ReadOnly Property Messages As New List(Of String)

    ''' <summary>The text of the last dialog shown ("" when none).</summary>
    Public ReadOnly Property LastMessage As String
        Get
            Return If(Messages.Count = 0, "", Messages(Messages.Count - 1))
        End Get
    End Property

    ''' <summary>The repository: the nearest folder above the test program (or the current folder) holding project/project.xml.</summary>
    Public Function RepoFolder() As String
        For Each first In {AppDomain.CurrentDomain.BaseDirectory, Environment.CurrentDirectory}
            Dim d = New DirectoryInfo(first)
            While d IsNot Nothing
                If File.Exists(Path.Combine(d.FullName, "project", "project.xml")) Then Return d.FullName
                d = d.Parent
            End While
        Next
        Throw New TestFailure("project/project.xml not found above " & AppDomain.CurrentDomain.BaseDirectory)
    End Function

    ''' <summary>Copies project/ to a fresh temporary folder and opens it (no main window); returns the folder.</summary>
    Public Function OpenProject() As String
        _folder = Path.Combine(Path.GetTempPath(), "ft-test-" & Guid.NewGuid().ToString("N"))
        Copy(Path.Combine(RepoFolder(), "project"), _folder)
        Host.OpenProject(_folder, False)
        Return _folder
    End Function

    Private Sub Copy(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(source)
            Copy(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Queues answers for the next dialogs, one each, in order: a DialogResult closes the dialog with it; a String is typed into an InputValue box (then OK) or chosen as a file dialog's file name;
    ''' an Action(Of Form) is called with the open modal form. A dialog with no answer queued is closed with Cancel
    ''' and fails the test.
    ''' </summary>
    Public Sub Answer(ParamArray answers As Object())
        For Each a In answers
            _answers.Enqueue(a)
        Next
    End Sub

    ''' <summary>Called by the runner before each test: starts watching for dialogs.</summary>
    Public Sub Start()
        If _timer Is Nothing Then _timer = New Timer With {.Interval = 50}
        _timer.Start()
    End Sub

    ' A dialog is answered once it has been shown for 0.2 s (its own setup done), and again with the same answer when
    ' it is still open a second later; it counts as new again once it hides.
    Private Sub Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If dialog Is Nothing Then Return
        If dialog IsNot _dialog Then
            If _dialog IsNot Nothing Then RemoveHandler _dialog.VisibleChanged, AddressOf Hidden
            _dialog = dialog
            _since = Date.Now
            _answer = Nothing
            AddHandler dialog.VisibleChanged, AddressOf Hidden
            Return
        End If
        Dim age = (Date.Now - _since).TotalMilliseconds
        If _answer Is Nothing AndAlso age >= 200 Then
            Dim text = dialog.GetType().GetField("msgbox_text", Flags)?.GetValue(dialog)
            If text Is Nothing Then text = String.Join(" ", {dialog.Text}.Concat(All(dialog).OfType(Of Label)().Select(Function(l) l.Text)))
            Messages.Add(CStr(text))
            If _answers.Count = 0 Then _unanswered.Add(CStr(text))
            _answer = If(_answers.Count = 0, DialogResult.Cancel, _answers.Dequeue())
        ElseIf _answer Is Nothing OrElse age < 1000 OrElse TypeOf _answer Is Action(Of Form) Then
            Return
        End If
        _since = Date.Now
        ' Applied after this tick: an answer that opens another dialog must not block the timer.
        Dim answer = _answer
        dialog.BeginInvoke(New Action(Sub() Apply(dialog, answer)))
    End Sub

    Private Sub Hidden(sender As Object, e As EventArgs)
        If sender Is _dialog AndAlso Not _dialog.Visible Then _dialog = Nothing
    End Sub

    Private Sub Apply(dialog As Form, answer As Object)
        Dim owner = TryCast(dialog.GetType().GetField("owner", Flags)?.GetValue(dialog), FileDialog)
        If TypeOf answer Is Action(Of Form) Then
            CType(answer, Action(Of Form))(dialog)
        ElseIf owner IsNot Nothing AndAlso TypeOf answer Is String Then
            ' Mono's file dialog: its own closing would turn the result into Cancel unless told the file was chosen.
            owner.FileName = CStr(answer)
            GetType(FileDialog).GetField("disable_form_closed_event", Flags).SetValue(owner, True)
            dialog.DialogResult = DialogResult.OK
        ElseIf TypeOf answer Is String Then
            Dim box = All(dialog).FirstOrDefault(Function(c) TypeOf c Is TextBoxBase OrElse TypeOf c Is ComboBox)
            If box IsNot Nothing Then box.Text = CStr(answer)
            dialog.DialogResult = DialogResult.OK
        Else
            dialog.DialogResult = CType(answer, DialogResult)
        End If
    End Sub

    ''' <summary>A control and all the controls inside it.</summary>
    Public Function All(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(All(x)))
    End Function

    Public Sub Check(condition As Boolean, what As String)
        If Not condition Then Throw New TestFailure(what)
    End Sub

    Public Sub Equal(expected As Object, actual As Object, Optional what As String = "")
        If Not Object.Equals(expected, actual) Then
            Throw New TestFailure(what & If(what = "", "", ": ") & "expected <" & CStr(expected) & "> but was <" & CStr(actual) & ">")
        End If
    End Sub

    ''' <summary>Called by the runner after a test passed: fails it when a dialog came unanswered or an answer was left.</summary>
    Public Sub Finish()
        If _unanswered.Count > 0 Then Throw New TestFailure("unanswered dialog: " & String.Join(" | ", _unanswered))
        If _answers.Count > 0 Then Throw New TestFailure(_answers.Count & " answer(s) left: no dialog came for them")
    End Sub

    ''' <summary>Called by the runner after each test: closes the forms and the project, forgets answers and texts.</summary>
    Public Sub Reset()
        If _timer IsNot Nothing Then _timer.Stop()
        _answers.Clear()
        _unanswered.Clear()
        Messages.Clear()
        _dialog = Nothing
        ' Disposed, not closed: a form's closing handlers (guards, messages) are no part of the test's cleanup.
        For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
            f.Dispose()
        Next
        If _folder IsNot Nothing Then
            Host.CloseProject()
            Try
                Directory.Delete(_folder, True)
            Catch ex As IOException
            End Try
            _folder = Nothing
        End If
    End Sub
End Module
