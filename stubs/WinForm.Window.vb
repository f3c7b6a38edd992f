' Stand-in for the host's form/control event arguments, the globals Forms, InputValue and ContextMenus, and the
' main window (a menu with the project's ribbon commands, the main tables, and the main form).
Imports System.Xml.Linq
Imports SWF = System.Windows.Forms

Namespace Foxtable
    Public Class FormEventArgs
        Inherits EventArgs
        Public Property Form As WinForm.Form
        Public Property Cancel As Boolean
    End Class

    Public Class ControlEventArgs
        Inherits FormEventArgs
        Public Property Sender As Object
    End Class

    Public Class ControlKeyEventArgs
        Inherits ControlEventArgs
        Public Property KeyCode As SWF.Keys
    End Class

    Public Class ControlKeyPressEventArgs
        Inherits ControlEventArgs
        Public Property KeyChar As String
    End Class

    Public Class TreeViewEventArgs
        Inherits ControlEventArgs
        Public Property Node As CustomTreeNodeProperty
    End Class

    Public Class ListViewRowEventArgs
        Inherits ControlEventArgs
        Public Property Row As WinForm.ListViewRow
    End Class

    Public Class TopicLinkEventArgs
        Inherits ControlEventArgs
        Public Property Page As WinForm.TopicPage
        Public Property Link As WinForm.TopicLink
    End Class

    ''' <summary>Format (column value to shown value) and Parse (back) of a bound control.</summary>
    Public Class BindingEventArgs
        Inherits ControlEventArgs
        Public Property Value As Object
    End Class

    Public Class BeforeGetImageEventArgs
        Inherits ControlEventArgs
        Public Property File As String
    End Class

    Public Class RibbonButtonEventArgs
        Inherits EventArgs
        Public Property Text As String
    End Class

    Public Class ContextCommandEventArgs
        Inherits EventArgs
        Public Property Text As String
    End Class

    Partial Public Module OO_00oOO
        Public ReadOnly Property Forms As New WinForm.FormCollection
        Private ReadOnly _menus As New Dictionary(Of String, SWF.ContextMenuStrip)
        Private _menusOf As XElement

        ''' <summary>Asks for a value in a small dialog (its text box is named "Value"); True on OK.</summary>
        Public Function InputValue(ByRef value As String, title As String, prompt As String) As Boolean
            Using f As New SWF.Form With {.Text = title, .Width = 360, .Height = 150, .FormBorderStyle = SWF.FormBorderStyle.FixedDialog, .StartPosition = SWF.FormStartPosition.CenterScreen, .MinimizeBox = False, .MaximizeBox = False}
                Dim tb As New SWF.TextBox With {.Name = "Value", .Text = value, .Left = 12, .Top = 36, .Width = 320}
                Dim ok As New SWF.Button With {.Text = "确定", .DialogResult = SWF.DialogResult.OK, .Left = 170, .Top = 70}
                Dim cancel As New SWF.Button With {.Text = "取消", .DialogResult = SWF.DialogResult.Cancel, .Left = 255, .Top = 70}
                f.Controls.AddRange({New SWF.Label With {.Text = prompt, .Left = 12, .Top = 12, .AutoSize = True}, tb, ok, cancel})
                f.AcceptButton = ok
                f.CancelButton = cancel
                If f.ShowDialog() <> SWF.DialogResult.OK Then Return False
                value = tb.Text
                Return True
            End Using
        End Function

        ''' <summary>The project's context menu of that name; its commands call their handlers.</summary>
        Public Function ContextMenus(name As String) As SWF.ContextMenuStrip
            If _menusOf IsNot Host.ProjectXml Then
                _menus.Clear()
                _menusOf = Host.ProjectXml
            End If
            Dim m As SWF.ContextMenuStrip = Nothing
            If _menus.TryGetValue(name, m) Then Return m
            m = New SWF.ContextMenuStrip
            For Each c In Host.ProjectXml.Elements("ContextMenu").First(Function(x) x.@Name = name).Elements("Command")
                Dim h = c.@Handler, t = c.@Text
                m.Items.Add(t, Nothing, Sub() Host.Invoke(h, New ContextCommandEventArgs With {.Text = t}))
            Next
            _menus(name) = m
            Return m
        End Function
    End Module

    ''' <summary>The main window: the ribbon's commands and the project's forms in menus, a page per main table, the main form.</summary>
    Public NotInheritable Class MainWindow
        Public Shared Property Window As SWF.Form
        Private Shared _tabs As SWF.TabControl

        ''' <summary>Shows the page of the main table t, as the host does when the code sets MainTable.</summary>
        Friend Shared Sub ShowPage(t As Table)
            If Window IsNot Nothing AndAlso t IsNot Nothing AndAlso _tabs.TabPages.ContainsKey(t.Name) Then _tabs.SelectedTab = _tabs.TabPages(t.Name)
        End Sub

        Public Shared Sub Show()
            If Window IsNot Nothing Then Window.Close()
            Dim px = Host.ProjectXml
            Dim w As New SWF.Form With {.Text = If(CStr(Vars("rjmc")), "Receipts"), .Width = 1100, .Height = 750}
            Dim menu As New SWF.MenuStrip
            Dim cmds As New SWF.ToolStripMenuItem("功能")
            For Each b In px.Elements("Ribbon").Descendants("Button")
                Dim h = b.@Handler, t = b.@Text
                cmds.DropDownItems.Add(t, Nothing, Sub() Host.Invoke(h, New RibbonButtonEventArgs With {.Text = t}))
            Next
            menu.Items.Add(cmds)
            Dim formMenu As New SWF.ToolStripMenuItem("窗口")
            For Each f In WinForm.FormCollection.FormFiles()
                Dim n = IO.Path.GetFileNameWithoutExtension(f)
                formMenu.DropDownItems.Add(n, Nothing, Sub() Forms(n).Open())
            Next
            menu.Items.Add(formMenu)
            Dim tabs As New SWF.TabControl With {.Dock = SWF.DockStyle.Fill}
            For Each t In px.Elements("Table").Where(Function(x) CStr(x.Attribute("Main")) = "true")
                Dim page As New SWF.TabPage(t.@Name) With {.Name = t.@Name}
                Dim g = Tables(t.@Name).Grid
                g.Dock = SWF.DockStyle.Fill
                page.Controls.Add(g)
                tabs.TabPages.Add(page)
            Next
            AddHandler tabs.SelectedIndexChanged, Sub() If tabs.SelectedTab IsNot Nothing Then MainTable = Tables(tabs.SelectedTab.Name)
            w.Controls.Add(tabs)
            _tabs = tabs
            w.Controls.Add(menu)
            w.MainMenuStrip = menu
            Window = w
            AddHandler w.Disposed, Sub() Window = Nothing
            w.Show()
            Dim main = CStr(px.Attribute("MainForm"))
            If Not String.IsNullOrEmpty(main) Then
                Forms(main).Open()
                Forms(main).BaseForm.Owner = w
            End If
        End Sub
    End Class
End Namespace
