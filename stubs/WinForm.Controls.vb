' Stand-in for the host's form controls (Foxtable.WinForm.*): each wraps a real WinForms control (BaseControl),
' raises the events the form binds (Host.Fire "form/control") and, with Binding="table.column", shows and edits
' that column of the table's current row. Test hooks where WinForms can't raise the event from code:
' RaiseKeyPress/RaiseKeyDown/PerformDoubleClick, TreeView.ClickNode, TopicBar.ClickLink, DropDownBox.OpenDropDown.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Namespace Foxtable.WinForm
    ''' <summary>What every control has: name, form, the WinForms control, common properties and events, binding.</summary>
    Public MustInherit Class ControlBase
        Public Property Name As String
        Public Property Form As Form
        Protected Friend Base As SWF.Control
        Private _err As String = ""
        Private _pulling As Boolean, _pushing As Boolean
        Private _bindTable As Table, _bindCol As String
        Friend BindingField As String

        ''' <summary>b: the control; eventsFrom: the one whose events are the control's (b when Nothing).</summary>
        Protected Sub New(b As SWF.Control, Optional eventsFrom As SWF.Control = Nothing)
            Base = b
            Hook(If(eventsFrom, b))
        End Sub

        ''' <summary>Raises the form's bound events from the WinForms control's own.</summary>
        Private Sub Hook(c As SWF.Control)
            AddHandler c.Click, Sub() Fire("Click", New ControlEventArgs)
            AddHandler c.DoubleClick, Sub() PerformDoubleClick()
            AddHandler c.Enter, Sub() Fire("Enter", New ControlEventArgs)
            AddHandler c.Leave, Sub() Fire("Leave", New ControlEventArgs)
            AddHandler c.MouseEnter, Sub() Fire("MouseEnter", New ControlEventArgs)
            AddHandler c.MouseLeave, Sub() Fire("MouseLeave", New ControlEventArgs)
            AddHandler c.KeyDown, Sub(s, k) k.SuppressKeyPress = Not RaiseKeyDown(k.KeyCode)
            AddHandler c.KeyPress, Sub(s, k)
                                       Dim a = Fire("KeyPress", New ControlKeyPressEventArgs With {.KeyChar = k.KeyChar.ToString()})
                                       If a.Cancel OrElse String.IsNullOrEmpty(a.KeyChar) Then k.Handled = True Else k.KeyChar = a.KeyChar(0)
                                   End Sub
        End Sub

        Protected Function Fire(Of T As ControlEventArgs)(ev As String, e As T) As T
            e.Form = Form
            e.Sender = Me
            If Form IsNot Nothing Then Form.FireEvent(Name, ev, e, Base)
            Return e
        End Function

        ''' <summary>Test hook: a key pressed in the control. False when KeyDown handled it.</summary>
        Public Function RaiseKeyDown(key As SWF.Keys) As Boolean
            Return Not Fire("KeyDown", New ControlKeyEventArgs With {.KeyCode = key}).Cancel
        End Function

        ''' <summary>Test hook: a typed character; the KeyPress handlers may change or refuse it. Returns what gets
        ''' typed (typed into a text box at the caret), Nothing when refused.</summary>
        Public Function RaiseKeyPress(ch As String) As String
            Dim a = Fire("KeyPress", New ControlKeyPressEventArgs With {.KeyChar = ch})
            If a.Cancel OrElse String.IsNullOrEmpty(a.KeyChar) Then Return Nothing
            Dim tb = TryCast(Base, SWF.TextBoxBase)
            If tb IsNot Nothing Then tb.SelectedText = a.KeyChar
            Return a.KeyChar
        End Function

        ''' <summary>Test hook (and the WinForms DoubleClick): raises DoubleClick.</summary>
        Public Overridable Sub PerformDoubleClick()
            Fire("DoubleClick", New ControlEventArgs)
        End Sub

        Public ReadOnly Property BaseControl As Object
            Get
                Return Base
            End Get
        End Property

        Public Overridable Property Text As String
            Get
                Return Base.Text
            End Get
            Set(v As String)
                Base.Text = v
            End Set
        End Property

        ''' <summary>The control's value; Nothing when empty.</summary>
        Public Overridable Property Value As Object
            Get
                Return If(Text = "", Nothing, Text)
            End Get
            Set(v As Object)
                Text = If(IsNothing(v) OrElse IsDBNull(v), "", CStr(v))
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return Base.Enabled
            End Get
            Set(v As Boolean)
                Base.Enabled = v
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Base.Visible
            End Get
            Set(v As Boolean)
                Base.Visible = v
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return Base.BackColor
            End Get
            Set(v As Color)
                Base.BackColor = v
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return Base.ForeColor
            End Get
            Set(v As Color)
                Base.ForeColor = v
            End Set
        End Property

        ''' <summary>An error text shown next to the control ("" clears it).</summary>
        Public Property [Error] As String
            Get
                Return _err
            End Get
            Set(v As String)
                _err = If(v, "")
                If Form IsNot Nothing Then Form.Errors.SetError(Base, _err)
            End Set
        End Property

        Public Sub [Select]()
            Base.Select()
            Base.Focus()
        End Sub

        ''' <summary>The value changed (by the user or by code, not by following the bound row): writes the bound
        ''' column and raises the change events.</summary>
        Protected Sub Changed(ParamArray events As String())
            If _pulling Then Return
            If _bindTable IsNot Nothing Then Push()
            For Each ev In events
                Fire(ev, New ControlEventArgs)
            Next
        End Sub

        Friend Sub Bind(spec As String)
            Dim i = spec.LastIndexOf("."c)
            BindingField = spec
            _bindTable = Tables(spec.Substring(0, i))
            _bindCol = spec.Substring(i + 1)
            Dim bs = _bindTable.BindingSource
            Dim cur As EventHandler = Sub() Pull()
            Dim lst As System.ComponentModel.ListChangedEventHandler =
                Sub(s, e) If Not _pushing AndAlso (e.ListChangedType <> System.ComponentModel.ListChangedType.ItemChanged OrElse e.NewIndex = bs.Position) Then Pull()
            AddHandler bs.CurrentChanged, cur
            AddHandler bs.ListChanged, lst
            Form.Unbinds.Add(Sub()
                                 RemoveHandler bs.CurrentChanged, cur
                                 RemoveHandler bs.ListChanged, lst
                             End Sub)
            Pull()
        End Sub

        Private Function CurrentRow() As System.Data.DataRow
            Dim v = TryCast(_bindTable.BindingSource.Current, System.Data.DataRowView)
            Return If(v Is Nothing OrElse v.Row.RowState = System.Data.DataRowState.Deleted OrElse v.Row.RowState = System.Data.DataRowState.Detached, Nothing, v.Row)
        End Function

        ''' <summary>Shows the bound column of the current row (through the Format event when bound).</summary>
        Friend Sub Pull()
            Dim r = CurrentRow()
            Dim v As Object = If(r Is Nothing, Nothing, DataRow.Wrap(r)(_bindCol))
            If IsDBNull(v) Then v = Nothing
            If v IsNot Nothing Then v = Fire("Format", New BindingEventArgs With {.Value = v}).Value
            _pulling = True
            Try
                Value = v
            Finally
                _pulling = False
            End Try
        End Sub

        Private Sub Push()
            Dim r = CurrentRow()
            If r Is Nothing Then Return
            Dim v = Value
            If v IsNot Nothing Then v = Fire("Parse", New BindingEventArgs With {.Value = v}).Value
            Dim w = DataRow.Wrap(r)
            If w.Locked Then Pull() : Return
            _pushing = True
            Try
                w(_bindCol) = If(v Is Nothing OrElse (TypeOf v Is String AndAlso v = ""), DBNull.Value, v)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is ArgumentException
                Return ' not (yet) a value of the column: the row keeps its value
            Finally
                _pushing = False
            End Try
        End Sub
    End Class

    Public Class TextBox
        Inherits ControlBase
        Public Sub New()
            MyBase.New(New SWF.TextBox With {.Width = 150})
            AddHandler Base.TextChanged, Sub() Changed("TextChanged", "ValueChanged")
        End Sub
    End Class

    Public Class Label
        Inherits ControlBase
        Public Sub New()
            MyBase.New(New SWF.Label With {.AutoSize = True})
        End Sub
    End Class

    Public Class Button
        Inherits ControlBase
        Public Sub New()
            MyBase.New(New SWF.Button With {.AutoSize = True})
        End Sub

        ''' <summary>A click, as the user's.</summary>
        Public Sub PerformClick()
            DirectCast(Base, SWF.Button).PerformClick()
        End Sub
    End Class

    Public Class ComboBox
        Inherits ControlBase
        Private ReadOnly _cb As SWF.ComboBox

        Public Sub New()
            MyBase.New(New SWF.ComboBox With {.Width = 150})
            _cb = DirectCast(Base, SWF.ComboBox)
            ' Mono raises TextChanged for the first pick only; later picks raise SelectedIndexChanged alone.
            Dim shown = ""
            Dim textChanged As EventHandler = Sub()
                                                  If _cb.Text = shown Then Return
                                                  shown = _cb.Text
                                                  Changed("TextChanged", "ValueChanged")
                                              End Sub
            AddHandler _cb.TextChanged, textChanged
            AddHandler _cb.SelectedIndexChanged, textChanged
            AddHandler _cb.DropDown, Sub() Fire("DropDownOpening", New ControlEventArgs)
            AddHandler _cb.DropDownClosed, Sub() Fire("DropDownClosed", New ControlEventArgs)
            AddHandler _cb.SelectionChangeCommitted, Sub() Fire("SelectionChangeCommitted", New ControlEventArgs)
        End Sub

        ''' <summary>The list: "a|b|c".</summary>
        Public Property ComboList As String
            Get
                Return String.Join("|", _cb.Items.Cast(Of Object))
            End Get
            Set(v As String)
                Dim t = _cb.Text
                _cb.Items.Clear()
                If Not String.IsNullOrEmpty(v) Then _cb.Items.AddRange(v.Split("|"c))
                _cb.Text = t
            End Set
        End Property

        ''' <summary>An empty text also drops the selected item (Mono keeps it, so picking it again would change nothing).</summary>
        Public Overrides Property Text As String
            Get
                Return _cb.Text
            End Get
            Set(v As String)
                If v = "" Then _cb.SelectedIndex = -1
                _cb.Text = v
            End Set
        End Property

        ''' <summary>Test hook: opens the list as the user does (DropDownOpening).</summary>
        Public Sub OpenDropDown()
            Fire("DropDownOpening", New ControlEventArgs)
        End Sub
    End Class

    Public Class CheckBox
        Inherits ControlBase

        Public Sub New()
            Me.New(New SWF.CheckBox With {.AutoSize = True})
            AddHandler DirectCast(Base, SWF.CheckBox).CheckedChanged, Sub() Changed("CheckedChanged", "ValueChanged")
        End Sub

        Protected Sub New(b As SWF.Control)
            MyBase.New(b)
        End Sub

        Public Property Checked As Boolean
            Get
                Dim r = TryCast(Base, SWF.RadioButton)
                Return If(r Is Nothing, DirectCast(Base, SWF.CheckBox).Checked, r.Checked)
            End Get
            Set(v As Boolean)
                Dim r = TryCast(Base, SWF.RadioButton)
                If r Is Nothing Then DirectCast(Base, SWF.CheckBox).Checked = v Else r.Checked = v
            End Set
        End Property

        Public Overrides Property Value As Object
            Get
                Return Checked
            End Get
            Set(v As Object)
                Checked = Not IsNothing(v) AndAlso Not IsDBNull(v) AndAlso CBool(v)
            End Set
        End Property
    End Class

    Public Class RadioButton
        Inherits CheckBox
        Public Sub New()
            MyBase.New(New SWF.RadioButton With {.AutoSize = True})
            AddHandler DirectCast(Base, SWF.RadioButton).CheckedChanged, Sub() Changed("CheckedChanged", "ValueChanged")
        End Sub
    End Class

    ''' <summary>A date box whose Value is Nothing while it is empty.</summary>
    Public Class DateTimePicker
        Inherits ControlBase
        Private ReadOnly _dt As SWF.DateTimePicker
        Private _empty As Boolean = True, _quiet As Boolean

        Public Sub New()
            MyBase.New(New SWF.DateTimePicker With {.Width = 150, .Format = SWF.DateTimePickerFormat.Custom, .CustomFormat = " "})
            _dt = DirectCast(Base, SWF.DateTimePicker)
            AddHandler _dt.ValueChanged, Sub()
                                             If _quiet Then Return
                                             Show(False)
                                             Changed("ValueChanged")
                                         End Sub
        End Sub

        Private Sub Show(empty As Boolean)
            _empty = empty
            _dt.Format = If(empty, SWF.DateTimePickerFormat.Custom, SWF.DateTimePickerFormat.Short)
        End Sub

        Public Overrides Property Value As Object
            Get
                Return If(_empty, Nothing, CObj(_dt.Value.Date))
            End Get
            Set(v As Object)
                Dim old = Value
                Dim empty = IsNothing(v) OrElse IsDBNull(v) OrElse (TypeOf v Is String AndAlso v = "")
                _quiet = True
                If Not empty Then _dt.Value = CDate(v)
                _quiet = False
                Show(empty)
                If Not Object.Equals(old, Value) Then Changed("ValueChanged")
            End Set
        End Property
    End Class

    ''' <summary>A picture whose file the BeforeGetImage handlers choose (e.File, under the project's images).</summary>
    Public Class PictureBox
        Inherits ControlBase
        Private _value As Object

        Public Sub New()
            MyBase.New(New SWF.PictureBox With {.SizeMode = SWF.PictureBoxSizeMode.Zoom, .Width = 120, .Height = 90})
        End Sub

        Public Overrides Property Value As Object
            Get
                Return _value
            End Get
            Set(v As Object)
                _value = v
                RefreshImage()
            End Set
        End Property

        ''' <summary>Asks BeforeGetImage for the file (e.File) and shows it; none when it is empty.</summary>
        Public Sub RefreshImage()
            Dim a = Fire("BeforeGetImage", New BeforeGetImageEventArgs With {.File = If(IsNothing(_value) OrElse IsDBNull(_value), "", CStr(_value))})
            File = a.File
            DirectCast(Base, SWF.PictureBox).Image = If(String.IsNullOrEmpty(File), Nothing, GetImage(File))
        End Sub

        ''' <summary>The file shown.</summary>
        Public Property File As String
    End Class

    ''' <summary>A box with a button that opens a form (DropForm) as its drop-down; that form's DropDownBox is this.</summary>
    Public Class DropDownBox
        Inherits ControlBase
        Private ReadOnly _tb As SWF.TextBox
        Public Property DropForm As String

        Public Sub New()
            Me.New(New SWF.TextBox With {.Width = 130})
        End Sub

        Private Sub New(tb As SWF.TextBox)
            MyBase.New(New SWF.FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .Margin = New SWF.Padding(0)}, tb)
            _tb = tb
            Dim b As New SWF.Button With {.Text = "...", .Width = 26}
            Base.Controls.Add(_tb)
            Base.Controls.Add(b)
            AddHandler _tb.TextChanged, Sub() Changed("TextChanged", "ValueChanged")
            AddHandler b.Click, Sub() OpenDropDown()
        End Sub

        Public Overrides Property Text As String
            Get
                Return _tb.Text
            End Get
            Set(v As String)
                _tb.Text = v
            End Set
        End Property

        ''' <summary>The Binding: "table.column".</summary>
        Public Shadows ReadOnly Property BindingField As String
            Get
                Return MyBase.BindingField
            End Get
        End Property

        ''' <summary>Opens the drop-down form under the box (the "..." button; a test calls it).</summary>
        Public Sub OpenDropDown()
            If Fire("DropDownOpening", New ControlEventArgs).Cancel Then Return
            Dim f = Forms(DropForm)
            f.DropDownBox = Me
            Dim p = Base.PointToScreen(New Point(0, Base.Height))
            f.Open(p.X, p.Y)
        End Sub

        Public Sub CloseDropdown()
            Dim f = Forms(DropForm)
            If f.Opened Then f.Close()
            Fire("DropDownClosed", New ControlEventArgs)
        End Sub
    End Class
End Namespace
