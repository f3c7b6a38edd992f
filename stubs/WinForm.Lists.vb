' Stand-in for the host's list, tree, topic-bar and container controls (Foxtable.WinForm.*) on WinForms controls.
Imports System.Drawing
Imports SWF = System.Windows.Forms

Namespace Foxtable
    ''' <summary>A tree node: Name is its key (the grouped value), DataRow the first row of its group.</summary>
    Public Class CustomTreeNodeProperty
        Inherits SWF.TreeNode
        Public Property DataRow As DataRow

        Public Sub New(name As String, text As String)
            MyBase.New(text)
            Me.Name = name
        End Sub

        Public ReadOnly Property ParentNode As CustomTreeNodeProperty
            Get
                Return TryCast(Parent, CustomTreeNodeProperty)
            End Get
        End Property
    End Class

    Partial Public Module OO_00oOO
        ''' <summary>The list row type as code without Imports Foxtable.WinForm names it; every row is one.</summary>
        Public Class ListViewRow
            Inherits WinForm.ListViewRow
            Friend Sub New(item As SWF.ListViewItem)
                MyBase.New(item)
            End Sub
        End Class
    End Module
End Namespace

Namespace Foxtable.WinForm
    Public Class TreeView
        Inherits ControlBase
        Private ReadOnly _tv As SWF.TreeView

        Public Sub New()
            MyBase.New(New SWF.TreeView With {.Width = 220, .Height = 300, .HideSelection = False})
            _tv = DirectCast(Base, SWF.TreeView)
            Nodes = New TreeNodes(_tv.Nodes)
            AddHandler _tv.AfterSelect, Sub(s, e) If e.Node IsNot Nothing Then Fire("AfterSelect", New TreeViewEventArgs With {.Node = e.Node})
            AddHandler _tv.NodeMouseClick, Sub(s, e) If e.Node IsNot Nothing Then Fire("NodeMouseClick", New TreeViewEventArgs With {.Node = e.Node})
        End Sub

        Public ReadOnly Property Nodes As TreeNodes

        Public ReadOnly Property SelectedNode As CustomTreeNodeProperty
            Get
                Return TryCast(_tv.SelectedNode, CustomTreeNodeProperty)
            End Get
        End Property

        ''' <summary>Test hook: a click on the node (select it, NodeMouseClick). Finds it by Name ("a" or "a\b").</summary>
        Public Sub ClickNode(path As String)
            Dim col = _tv.Nodes, n As SWF.TreeNode = Nothing
            For Each k In path.Split("\"c)
                n = col(k)
                If n Is Nothing Then Throw New ArgumentException("TreeView has no node " & path)
                col = n.Nodes
            Next
            _tv.SelectedNode = n
            Fire("NodeMouseClick", New TreeViewEventArgs With {.Node = n})
        End Sub

        ''' <summary>Builds the tree from a table's rows: one level per column of "a|b", grouped by value.</summary>
        Public Sub BuildTree(table As String, cols As String, Optional filter As String = "", Optional sort As String = "")
            _tv.Nodes.Clear()
            Dim names = cols.Split("|"c)
            For Each r As System.Data.DataRow In DataTables(table).BaseTable.Select(filter, sort)
                Dim col = _tv.Nodes
                For Each c In names
                    Dim v = If(IsDBNull(r(c)), "", CStr(r(c)))
                    Dim n = col(v)
                    If n Is Nothing Then
                        n = New CustomTreeNodeProperty(v, v) With {.DataRow = DataRow.Wrap(r)}
                        col.Add(n)
                    End If
                    col = n.Nodes
                Next
            Next
        End Sub

        Public Sub ExpandAll()
            _tv.ExpandAll()
        End Sub
    End Class

    Public Class TreeNodes
        Private ReadOnly _nodes As SWF.TreeNodeCollection
        Friend Sub New(n As SWF.TreeNodeCollection)
            _nodes = n
        End Sub

        Public Function Add(name As String, Optional text As String = Nothing) As CustomTreeNodeProperty
            Return Insert(name, If(text, name), "", _nodes.Count)
        End Function

        Public Function Insert(name As String, text As String, image As String, index As Integer) As CustomTreeNodeProperty
            Dim n As New CustomTreeNodeProperty(name, text) With {.ImageKey = image}
            _nodes.Insert(index, n)
            Return n
        End Function
    End Class

    Public Class ListView
        Inherits ControlBase
        Friend ReadOnly LV As SWF.ListView

        Public Sub New()
            MyBase.New(New SWF.ListView With {.Width = 300, .Height = 250, .HideSelection = False})
            LV = DirectCast(Base, SWF.ListView)
            LV.SmallImageList = New SWF.ImageList
            LV.LargeImageList = New SWF.ImageList With {.ImageSize = New Size(32, 32)}
            Rows = New ListViewRows(Me)
            Columns = New ListViewColumns(LV)
            Images = New ListViewImages(LV)
            Groups = New ListViewGroups(LV)
        End Sub

        Public ReadOnly Property Rows As ListViewRows
        Public ReadOnly Property Columns As ListViewColumns
        Public ReadOnly Property Images As ListViewImages
        Public ReadOnly Property Groups As ListViewGroups

        Public Property View As SWF.View
            Get
                Return LV.View
            End Get
            Set(v As SWF.View)
                LV.View = v
            End Set
        End Property

        Public Property CheckBoxes As Boolean
            Get
                Return LV.CheckBoxes
            End Get
            Set(v As Boolean)
                LV.CheckBoxes = v
            End Set
        End Property

        Public Property MultiSelect As Boolean
            Get
                Return LV.MultiSelect
            End Get
            Set(v As Boolean)
                LV.MultiSelect = v
            End Set
        End Property

        Public ReadOnly Property SelectedRows As List(Of ListViewRow)
            Get
                Return LV.SelectedItems.Cast(Of SWF.ListViewItem).Select(Function(i) Row(i)).ToList()
            End Get
        End Property

        Public ReadOnly Property CheckedRows As List(Of ListViewRow)
            Get
                Return LV.CheckedItems.Cast(Of SWF.ListViewItem).Select(Function(i) Row(i)).ToList()
            End Get
        End Property

        Friend Shared Function Row(i As SWF.ListViewItem) As ListViewRow
            If i.Tag Is Nothing Then i.Tag = New OO_00oOO.ListViewRow(i)
            Return DirectCast(i.Tag, ListViewRow)
        End Function

        ''' <summary>DoubleClick, then RowDoubleClick for the selected row.</summary>
        Public Overrides Sub PerformDoubleClick()
            MyBase.PerformDoubleClick()
            If LV.SelectedItems.Count > 0 Then Fire("RowDoubleClick", New ListViewRowEventArgs With {.Row = Row(LV.SelectedItems(0))})
        End Sub
    End Class

    Public Class ListViewRows
        Private ReadOnly _v As ListView
        Friend Sub New(v As ListView)
            _v = v
        End Sub

        Public Function Add(Optional text As String = "") As ListViewRow
            Return ListView.Row(_v.LV.Items.Add(text))
        End Function

        Public Sub Clear()
            _v.LV.Items.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _v.LV.Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ListViewRow
            Get
                Return ListView.Row(_v.LV.Items(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ListViewRow)
            Return _v.LV.Items.Cast(Of SWF.ListViewItem).Select(Function(i) ListView.Row(i)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class ListViewRow
        Private ReadOnly _i As SWF.ListViewItem
        Protected Friend Sub New(i As SWF.ListViewItem)
            _i = i
        End Sub

        Public Property Text As String
            Get
                Return _i.Text
            End Get
            Set(v As String)
                _i.Text = v
            End Set
        End Property

        Public Property ImageKey As String
            Get
                Return _i.ImageKey
            End Get
            Set(v As String)
                _i.ImageKey = v
            End Set
        End Property

        Public Property Checked As Boolean
            Get
                Return _i.Checked
            End Get
            Set(v As Boolean)
                _i.Checked = v
            End Set
        End Property

        ''' <summary>The name of the row's group.</summary>
        Public Property Group As String
            Get
                Return If(_i.Group Is Nothing, "", _i.Group.Name)
            End Get
            Set(v As String)
                _i.Group = _i.ListView.Groups(v)
            End Set
        End Property

        ''' <summary>The cell of the named column (the first column is the row's Text).</summary>
        Default Public Property Item(col As String) As String
            Get
                Dim k = Index(col)
                Return If(k < _i.SubItems.Count, _i.SubItems(k).Text, "")
            End Get
            Set(v As String)
                Dim k = Index(col)
                While _i.SubItems.Count <= k
                    _i.SubItems.Add("")
                End While
                _i.SubItems(k).Text = v
            End Set
        End Property

        Private Function Index(col As String) As Integer
            Dim k = _i.ListView.Columns.IndexOfKey(col)
            If k < 0 Then Throw New ArgumentException("ListView has no column " & col)
            Return k
        End Function

        Public Sub Delete()
            _i.Remove()
        End Sub
    End Class

    Public Class ListViewColumn
        Private ReadOnly _c As SWF.ColumnHeader
        Friend Sub New(c As SWF.ColumnHeader)
            _c = c
        End Sub
        Public Property Name As String
            Get
                Return _c.Name
            End Get
            Set(v As String)
                _c.Name = v
            End Set
        End Property
        Public Property Text As String
            Get
                Return _c.Text
            End Get
            Set(v As String)
                _c.Text = v
            End Set
        End Property
    End Class

    Public Class ListViewColumns
        Private ReadOnly _lv As SWF.ListView
        Friend Sub New(lv As SWF.ListView)
            _lv = lv
        End Sub
        Public Function Add() As ListViewColumn
            Return New ListViewColumn(_lv.Columns.Add("", 100))
        End Function
        Public Sub Clear()
            _lv.Columns.Clear()
        End Sub
    End Class

    Public Class ListViewGroup
        Private ReadOnly _g As SWF.ListViewGroup
        Friend Sub New(g As SWF.ListViewGroup)
            _g = g
        End Sub
        Public Property Name As String
            Get
                Return _g.Name
            End Get
            Set(v As String)
                _g.Name = v
            End Set
        End Property
        Public Property Text As String
            Get
                Return _g.Header
            End Get
            Set(v As String)
                _g.Header = v
            End Set
        End Property
    End Class

    Public Class ListViewGroups
        Private ReadOnly _lv As SWF.ListView
        Friend Sub New(lv As SWF.ListView)
            _lv = lv
        End Sub
        Public Function Add() As ListViewGroup
            Dim g As New SWF.ListViewGroup
            _lv.Groups.Add(g)
            Return New ListViewGroup(g)
        End Function
    End Class

    ''' <summary>The list's images from the project's images folder, by key.</summary>
    Public Class ListViewImages
        Private ReadOnly _lv As SWF.ListView
        Friend Sub New(lv As SWF.ListView)
            _lv = lv
        End Sub
        Public Sub AddSmallImage(key As String, file As String)
            AddImage(key, file, file)
        End Sub
        Public Sub AddImage(key As String, small As String, large As String)
            If Not _lv.SmallImageList.Images.ContainsKey(key) Then _lv.SmallImageList.Images.Add(key, GetImage(small))
            If Not _lv.LargeImageList.Images.ContainsKey(key) Then _lv.LargeImageList.Images.Add(key, GetImage(large))
        End Sub
        Public Sub Clear()
            _lv.SmallImageList.Images.Clear()
            _lv.LargeImageList.Images.Clear()
        End Sub
    End Class

    ''' <summary>Pages of links; a click on a link raises LinkClick.</summary>
    Public Class TopicBar
        Inherits ControlBase
        Public Sub New()
            MyBase.New(New SWF.FlowLayoutPanel With {.FlowDirection = SWF.FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True, .Width = 260, .Height = 400, .BorderStyle = SWF.BorderStyle.FixedSingle})
            Pages = New TopicPages(Me)
        End Sub

        Public ReadOnly Property Pages As TopicPages

        Friend Sub Place(c As SWF.Control)
            Base.Controls.Add(c)
        End Sub

        Friend Sub OnLink(p As TopicPage, l As TopicLink)
            Fire("LinkClick", New TopicLinkEventArgs With {.Page = p, .Link = l})
        End Sub

        ''' <summary>Test hook: a click on a link, as the user's.</summary>
        Public Sub ClickLink(page As String, link As String)
            Dim p = Pages.Item(page)
            OnLink(p, p.Links.Item(link))
        End Sub
    End Class

    Public Class TopicPages
        Private ReadOnly _bar As TopicBar
        Private ReadOnly _pages As New List(Of TopicPage)
        Friend Sub New(bar As TopicBar)
            _bar = bar
        End Sub
        Public Function Add(name As String, text As String, Optional image As String = "") As TopicPage
            Dim p As New TopicPage(_bar, name)
            _bar.Place(New SWF.Label With {.Text = text, .AutoSize = True, .Font = New Font(SWF.Control.DefaultFont, FontStyle.Bold), .Margin = New SWF.Padding(4, 6, 0, 0)})
            _pages.Add(p)
            Return p
        End Function
        Public Sub Clear()
            _pages.Clear()
            _bar.BaseControl.Controls.Clear()
        End Sub
        Default Public ReadOnly Property Item(name As String) As TopicPage
            Get
                Return _pages.First(Function(p) p.Name = name)
            End Get
        End Property
    End Class

    Public Class TopicPage
        Public ReadOnly Property Name As String
        Public ReadOnly Property Links As TopicLinks
        Friend Sub New(bar As TopicBar, name As String)
            Me.Name = name
            Links = New TopicLinks(bar, Me)
        End Sub
    End Class

    Public Class TopicLinks
        Private ReadOnly _bar As TopicBar, _page As TopicPage
        Private ReadOnly _links As New List(Of TopicLink)
        Friend Sub New(bar As TopicBar, page As TopicPage)
            _bar = bar
            _page = page
        End Sub
        Public Function Add(name As String, text As String, Optional image As String = "") As TopicLink
            Dim l As New TopicLink With {.Name = name, .Text = text}
            Dim ll As New SWF.LinkLabel With {.Text = text, .AutoSize = True, .Margin = New SWF.Padding(16, 2, 0, 0)}
            AddHandler ll.LinkClicked, Sub() _bar.OnLink(_page, l)
            _bar.Place(ll)
            _links.Add(l)
            Return l
        End Function
        Default Public ReadOnly Property Item(name As String) As TopicLink
            Get
                Return _links.First(Function(l) l.Name = name)
            End Get
        End Property
    End Class

    Public Class TopicLink
        Public Property Name As String
        Public Property Text As String
    End Class

    ''' <summary>A container: its WinForms control and the panel its children go in.</summary>
    Public Class Container
        Inherits ControlBase
        Friend Inner As SWF.Control
        Friend Sub New(b As SWF.Control, inner As SWF.Control)
            MyBase.New(b)
            Me.Inner = inner
        End Sub
    End Class

    Public Class TabControl
        Inherits Container
        Public Sub New()
            MyBase.New(New C1.Win.C1Command.C1DockingTab With {.Width = 760, .Height = 360}, Nothing)
            Inner = Base
        End Sub
    End Class

    Public Class SplitContainer
        Inherits Container
        Public Sub New()
            MyBase.New(New SWF.SplitContainer With {.Width = 760, .Height = 360}, Nothing)
            Dim s = DirectCast(Base, SWF.SplitContainer)
            Panel1 = New SplitPanel(s, 1)
            Panel2 = New SplitPanel(s, 2)
        End Sub
        Public ReadOnly Property Panel1 As SplitPanel
        Public ReadOnly Property Panel2 As SplitPanel
    End Class

    Public Class SplitPanel
        Private ReadOnly _s As SWF.SplitContainer, _n As Integer
        Friend Sub New(s As SWF.SplitContainer, n As Integer)
            _s = s
            _n = n
        End Sub
        Public Property Collapsed As Boolean
            Get
                Return If(_n = 1, _s.Panel1Collapsed, _s.Panel2Collapsed)
            End Get
            Set(v As Boolean)
                If _n = 1 Then _s.Panel1Collapsed = v Else _s.Panel2Collapsed = v
            End Set
        End Property
    End Class
End Namespace
