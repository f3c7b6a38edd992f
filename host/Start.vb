' The start program: opens a project folder (first argument; default the project/ folder found from the working
' directory or next to the program) and runs the main window. FOXTABLE_USERTYPE (Developer/Administrator/User) sets
' User.Type; a plain user by default.
Imports System.IO
Imports System.Windows.Forms
Imports Foxtable

Module Start
    <STAThread>
    Sub Main(args As String())
        Dim path = If(args.Length > 0, args(0), FindProject())
        Dim t As UserTypeEnum
        If [Enum].TryParse(Environment.GetEnvironmentVariable("FOXTABLE_USERTYPE"), True, t) Then User.Type = t
        Application.EnableVisualStyles()
        Host.OpenProject(path, True)
        If MainWindow.Window IsNot Nothing Then Application.Run(MainWindow.Window)
        Host.CloseProject()
    End Sub

    ''' <summary>project/ under the working directory or a folder above the program.</summary>
    Private Function FindProject() As String
        Dim d = AppDomain.CurrentDomain.BaseDirectory
        Dim here = System.IO.Path.Combine(Directory.GetCurrentDirectory(), "project")
        If File.Exists(System.IO.Path.Combine(here, "project.xml")) Then Return here
        While d IsNot Nothing
            If File.Exists(System.IO.Path.Combine(d, "project", "project.xml")) Then Return System.IO.Path.Combine(d, "project")
            d = System.IO.Path.GetDirectoryName(d.TrimEnd("/"c, "\"c))
        End While
        Return here
    End Function
End Module
