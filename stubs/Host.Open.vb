' Stand-in for the host program's project open and close: the sequence the host runs on a project folder.
Imports System.Xml.Linq

Namespace Foxtable
    Partial Public Module Host
        ''' <summary>Opens a project folder: events, data source, tables, project events, and the main window.</summary>
        Public Sub OpenProject(path As String, showWindow As Boolean)
            ClearBindings()
            Vars.Clear()
            path = IO.Path.GetFullPath(path)
            ProjectPath = If(path.EndsWith("/"), path, path & "/")
            ProjectXml = XElement.Load(ProjectPath & "project.xml")
            For Each ev In ProjectXml.Elements("Event")
                Bind(If(ev.@Target, "Project"), ev.@Name, ev.@Handler)
            Next
            DataStore.Open(ProjectXml)
            Tables.LoadProject()
            Fire("Project", "AfterOpenProject", Nothing)
            Fire("Project", "Timer", Nothing)
            If showWindow Then
                ' While its window is open the host raises the project's Timer event again every minute.
                _timer = New System.Windows.Forms.Timer With {.Interval = 60000}
                AddHandler _timer.Tick, Sub() Fire("Project", "Timer", Nothing)
                _timer.Start()
                MainWindow.Show()
            End If
        End Sub

        Private _timer As System.Windows.Forms.Timer

        ''' <summary>Closes the project: BeforeCloseProject, then the forms and the data source.</summary>
        Public Sub CloseProject()
            If ProjectXml Is Nothing Then Return
            _timer?.Dispose()
            _timer = Nothing
            Fire("Project", "BeforeCloseProject", New BeforeCloseProjectEventArgs())
            For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToList()
                f.Close()
            Next
            DataStore.Close()
            ProjectXml = Nothing
        End Sub
    End Module
End Namespace
