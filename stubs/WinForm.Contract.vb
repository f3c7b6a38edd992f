' Stand-in for the host's forms: Foxtable.WinForm.Form (a real WinForms form built from project/forms/<name>.xml)
' and the Forms collection. The loader: each element builds its control (stacked in flow panels), plain attributes
' set properties, "NNN:Handler" attributes bind events (Host.Bind form or "form/control"; a <Table>'s to the table),
' Binding="table.column" binds a control, <Table Source=".."> is a form table (Tables.CreateFormTable),
' <DropDownBox DropForm="form">, <ListView ImageList="NNN:Field"><Row Text=".." ImageIndex="n"/></ListView>.
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports SWF = System.Windows.Forms

Namespace Foxtable.WinForm
    Public Class Form
        Public Property Name As String
        Friend Xml As XElement
        Private _text As String
        Private _base As SWF.Form
        Private ReadOnly _tables As New List(Of String)
        Friend Unbinds As New List(Of Action)
        Friend Errors As SWF.ErrorProvider
        Public ReadOnly Property Controls As New FormControls

        ''' <summary>The drop-down box this form was opened from.</summary>
        Public Property DropDownBox As DropDownBox

        ''' <summary>The WinForms form while open.</summary>
        Public ReadOnly Property BaseForm As SWF.Form
            Get
                Return _base
            End Get
        End Property

        Public ReadOnly Property Opened As Boolean
            Get
                Return _base IsNot Nothing
            End Get
        End Property

        Public Property Text As String
            Get
                Return If(_base Is Nothing, _text, _base.Text)
            End Get
            Set(v As String)
                _text = v
                If _base IsNot Nothing Then _base.Text = v
            End Set
        End Property

        ''' <summary>Opens the form at x, y (Integer.MaxValue: centred): AfterLoad, shown, AfterOpen.</summary>
        Public Sub Open(Optional x As Integer = Integer.MaxValue, Optional y As Integer = Integer.MaxValue)
            If _base IsNot Nothing Then
                _base.Activate()
                Return
            End If
            Try
                _building = True
                Build()
                FireEvent(Nothing, "AfterLoad", New FormEventArgs, Nothing)
            Catch
                _building = False
                Dim f = _base
                If f IsNot Nothing Then Teardown() : f.Dispose()
                Throw
            End Try
            If _base Is Nothing Then Return ' AfterLoad closed it
            For Each p In Controls.All.OfType(Of PictureBox)
                p.RefreshImage()
            Next
            If x = Integer.MaxValue Then
                _base.StartPosition = SWF.FormStartPosition.CenterScreen
            Else
                _base.StartPosition = SWF.FormStartPosition.Manual
                _base.Location = New Drawing.Point(x, y)
            End If
            _base.Show()
            FireEvent(Nothing, "AfterOpen", New FormEventArgs, Nothing)
        End Sub

        Public Sub Show(Optional x As Integer = Integer.MaxValue, Optional y As Integer = Integer.MaxValue)
            Open(x, y)
        End Sub

        ''' <summary>Opens the form in front of the main window (its table page: target).</summary>
        Public Sub OpenTo(target As String, Optional position As Integer = Integer.MaxValue)
            If MainWindow.Window IsNot Nothing AndAlso _base Is Nothing Then
                Open()
                _base.Owner = MainWindow.Window
            Else
                Open()
            End If
        End Sub

        Public Sub Close()
            If _base IsNot Nothing Then _base.Close()
        End Sub

        Private _building As Boolean

        ''' <summary>Raises an event of the form (ctl Nothing) or of one of its controls; none while it is being built.</summary>
        Friend Sub FireEvent(ctl As String, ev As String, e As FormEventArgs, sender As Object)
            e.Form = Me
            If _building Then Return
            Host.Fire(If(ctl Is Nothing, Name, Name & "/" & ctl), ev, e, sender)
        End Sub

        Private Sub Bind(ctl As String, ev As String, handler As String)
            Host.Bind(If(ctl Is Nothing, Name, Name & "/" & ctl), ev, handler)
        End Sub

        Private Shared ReadOnly HandlerRef As New Regex("^\d{3}:\w+$")

        Private Sub Build()
            _base = New SWF.Form With {.Text = If(_text, Name), .Width = 800, .Height = 600, .KeyPreview = False}
            Errors = New SWF.ErrorProvider(_base)
            Controls.Clear()
            Dim root As New SWF.FlowLayoutPanel With {.Dock = SWF.DockStyle.Fill, .AutoScroll = True}
            _base.Controls.Add(root)
            For Each a In Xml.Attributes()
                If HandlerRef.IsMatch(a.Value) Then
                    Bind(Nothing, a.Name.LocalName, a.Value)
                ElseIf a.Name.LocalName <> "Name" AndAlso a.Name.LocalName <> "Text" Then
                    SetProp({_base}, a)
                End If
            Next
            Dim binds As New List(Of Tuple(Of ControlBase, String))
            AddChildren(Xml, root, binds)
            Unflow(root)
            _building = False
            For Each b In binds
                b.Item1.Bind(b.Item2)
            Next
            AddHandler _base.FormClosing, Sub(s, e)
                                              If _abandon Then Return
                                              Dim a As New FormEventArgs
                                              FireEvent(Nothing, "Closing", a, Nothing)
                                              e.Cancel = a.Cancel
                                          End Sub
            AddHandler _base.Disposed, Sub() If _base IsNot Nothing Then Teardown()
            AddHandler _base.FormClosed, Sub()
                                             Teardown()
                                             If Not _abandon Then FireEvent(Nothing, "AfterClose", New FormEventArgs, Nothing)
                                             DropDownBox = Nothing
                                         End Sub
        End Sub

        Private _abandon As Boolean

        ''' <summary>Closes the form without its Closing/AfterClose events (the project is gone).</summary>
        Friend Sub Abandon()
            _abandon = True
            Close()
            _abandon = False
        End Sub

        ''' <summary>After the form closed or was disposed: bindings, form tables and the WinForms form go.</summary>
        Private Sub Teardown()
            For Each u In Unbinds
                u()
            Next
            Unbinds.Clear()
            For Each t In _tables
                Tables.Remove(t)
            Next
            _tables.Clear()
            _base = Nothing
        End Sub

        Private Sub AddChildren(x As XElement, parent As SWF.Control, binds As List(Of Tuple(Of ControlBase, String)))
            For Each el In x.Elements()
                Dim kind = el.Name.LocalName
                Dim name = CStr(el.Attribute("Name"))
                If kind = "Table" Then
                    If Not name.StartsWith(Me.Name & "_", StringComparison.OrdinalIgnoreCase) Then name = Me.Name & "_" & name
                    Dim t = Tables.CreateFormTable(name, CStr(el.Attribute("Source")), Me)
                    _tables.Add(name)
                    t.Grid.Dock = SWF.DockStyle.None
                    t.Grid.Size = New Drawing.Size(700, 250)
                    For Each a In el.Attributes()
                        If HandlerRef.IsMatch(a.Value) Then
                            Host.Bind(name, a.Name.LocalName, a.Value)
                        ElseIf a.Name.LocalName <> "Name" AndAlso a.Name.LocalName <> "Source" Then
                            SetProp({t, t.Grid}, a)
                        End If
                    Next
                    Place(parent, t.Grid)
                    Controls.Add(name, t)
                    Continue For
                End If
                Dim c = Make(kind)
                c.Name = name
                c.Form = Me
                c.Base.Name = If(name, "")
                For Each a In el.Attributes()
                    Dim an = a.Name.LocalName
                    If an = "Name" Then
                    ElseIf an = "Binding" Then
                        binds.Add(Tuple.Create(c, a.Value))
                    ElseIf an = "ImageList" Then
                        Dim p = a.Value.Split(":"c)
                        Dim mt = Assembly.Load("Part" & p(0)).GetTypes().First(Function(ty) ty.Name = "UserCode")
                        Dim il = DirectCast(mt.GetField(p(1), BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), SWF.ImageList)
                        DirectCast(c.Base, SWF.ListView).LargeImageList = il
                        DirectCast(c.Base, SWF.ListView).SmallImageList = il
                    ElseIf HandlerRef.IsMatch(a.Value) Then
                        Bind(name, an, a.Value)
                    Else
                        SetProp({c, c.Base}, a)
                    End If
                Next
                If name IsNot Nothing Then Controls.Add(name, c)
                Place(parent, c.Base)
                For Each r In el.Elements("Row")
                    DirectCast(c.Base, SWF.ListView).Items.Add(New SWF.ListViewItem(r.@Text, CInt(If(r.@ImageIndex, "-1"))))
                Next
                Dim box = TryCast(c, Container)
                If box IsNot Nothing AndAlso TypeOf c Is SplitContainer Then
                    Dim s = DirectCast(c.Base, SWF.SplitContainer)
                    For Each p In el.Elements()
                        Dim pn = Pane(If(p.Name.LocalName = "Panel1", s.Panel1, s.Panel2))
                        AddChildren(p, pn, binds)
                        Unflow(pn)
                    Next
                ElseIf box IsNot Nothing Then
                    AddChildren(el, box.Inner, binds)
                End If
            Next
        End Sub

        ''' <summary>Adds a control to a flow panel; a docked one to the panel's container.</summary>
        Private Shared Sub Place(parent As SWF.Control, c As SWF.Control)
            If c.Dock = SWF.DockStyle.None OrElse parent.Parent Is Nothing Then
                parent.Controls.Add(c)
            Else
                parent.Parent.Controls.Add(c)
                c.BringToFront()
            End If
        End Sub

        ''' <summary>Removes a flow panel left empty (its children docked in its parent).</summary>
        Private Shared Sub Unflow(p As SWF.Control)
            If p.Controls.Count = 0 Then p.Parent.Controls.Remove(p)
        End Sub

        ''' <summary>A flow panel filling a container's client area.</summary>
        Private Shared Function Pane(host As SWF.Control) As SWF.Control
            Dim p As New SWF.FlowLayoutPanel With {.Dock = SWF.DockStyle.Fill, .AutoScroll = True}
            host.Controls.Add(p)
            Return p
        End Function

        Private Shared Function Make(kind As String) As ControlBase
            Select Case kind.ToLowerInvariant()
                Case "textbox" : Return New TextBox
                Case "combobox", "numericcombobox" : Return New ComboBox
                Case "datetimepicker" : Return New DateTimePicker
                Case "checkbox" : Return New CheckBox
                Case "radiobutton" : Return New RadioButton
                Case "button" : Return New Button
                Case "label" : Return New Label
                Case "treeview" : Return New TreeView
                Case "listview" : Return New ListView
                Case "picturebox" : Return New PictureBox
                Case "dropdownbox" : Return New DropDownBox
                Case "topicbar" : Return New TopicBar
                Case "tabcontrol" : Return New TabControl
                Case "splitcontainer" : Return New SplitContainer
                Case "tabpage"
                    Dim p As New SWF.TabPage
                    Return New Container(p, Pane(p))
                Case "groupbox"
                    Dim g As New SWF.GroupBox With {.Width = 380, .Height = 200}
                    Return New Container(g, Pane(g))
                Case "panel"
                    Dim p As New SWF.FlowLayoutPanel With {.AutoSize = True, .BorderStyle = SWF.BorderStyle.None}
                    Return New Container(p, p)
            End Select
            Throw New NotSupportedException("form element " & kind)
        End Function

        ''' <summary>Sets the attribute's property on the first target that has it (converted from its text).</summary>
        Friend Shared Sub SetProp(targets As Object(), a As XAttribute)
            For Each t In targets
                Dim p = t.GetType().GetProperty(a.Name.LocalName, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If p Is Nothing OrElse Not p.CanWrite Then Continue For
                Dim v As Object = a.Value
                If p.PropertyType Is GetType(Boolean) Then
                    v = a.Value = "1" OrElse a.Value.Equals("true", StringComparison.OrdinalIgnoreCase)
                ElseIf p.PropertyType IsNot GetType(Object) AndAlso p.PropertyType IsNot GetType(String) Then
                    v = System.ComponentModel.TypeDescriptor.GetConverter(p.PropertyType).ConvertFromInvariantString(a.Value)
                End If
                p.SetValue(t, v)
                Return
            Next
            Throw New ArgumentException("no property " & a.Name.LocalName & " on " & targets(0).GetType().Name)
        End Sub
    End Class

    ''' <summary>A form's controls by name (case-insensitive); a form table is there under its name too.</summary>
    Public Class FormControls
        Private ReadOnly _c As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim c As Object = Nothing
                If Not _c.TryGetValue(name, c) Then Throw New ArgumentException("no control " & name)
                Return c
            End Get
        End Property
        Friend Sub Add(name As String, c As Object)
            _c(name) = c
        End Sub
        Friend Sub Clear()
            _c.Clear()
        End Sub
        Friend ReadOnly Property All As IEnumerable(Of Object)
            Get
                Return _c.Values
            End Get
        End Property
    End Class

    ''' <summary>The project's forms (project/forms/*.xml), by name, case-insensitive; each loaded on first use.</summary>
    Public Class FormCollection
        Private ReadOnly _forms As New Dictionary(Of String, Form)(StringComparer.OrdinalIgnoreCase)
        Private _project As XElement

        Default Public ReadOnly Property Item(name As String) As Form
            Get
                Sync()
                Dim f As Form = Nothing
                If Not _forms.TryGetValue(name, f) Then
                    Dim file = FormFiles().FirstOrDefault(Function(p) String.Equals(IO.Path.GetFileNameWithoutExtension(p), name, StringComparison.OrdinalIgnoreCase))
                    If file Is Nothing Then Throw New ArgumentException("no form " & name)
                    Dim x = XElement.Load(file)
                    f = New Form With {.Name = If(CStr(x.Attribute("Name")), name), .Xml = x, .Text = CStr(x.Attribute("Text"))}
                    _forms(name) = f
                End If
                Return f
            End Get
        End Property

        ''' <summary>A new project: the old one's forms close and are forgotten.</summary>
        Private Sub Sync()
            If _project Is Host.ProjectXml Then Return
            For Each f In _forms.Values.ToList()
                f.Abandon()
            Next
            _forms.Clear()
            _project = Host.ProjectXml
        End Sub

        Friend Shared Function FormFiles() As String()
            Dim dir = IO.Path.Combine(ProjectPath, "forms")
            Return If(IO.Directory.Exists(dir), IO.Directory.GetFiles(dir, "*.xml"), New String() {})
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Form)
            Return FormFiles().Select(Function(p) Item(IO.Path.GetFileNameWithoutExtension(p))).ToList().GetEnumerator()
        End Function
    End Class
End Namespace
