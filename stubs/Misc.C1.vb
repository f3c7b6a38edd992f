' Stand-in for the C1 WinForms controls beneath the host's controls: the tab control (C1DockingTab, on WinForms'
' TabControl) and the grid (C1FlexGridBase, on DataGridView; the table area creates Table.Grid as one).
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Command
    Public Enum VisualStyle
        Custom = 0
        Office2010Blue = 5
    End Enum

    Public Class C1DockingTab
        Inherits TabControl
        Private _style As Global.C1.Win.C1Command.VisualStyle

        ''' <summary>Office2010Blue gives the pages a light blue background.</summary>
        Public Property VisualStyle As Global.C1.Win.C1Command.VisualStyle
            Get
                Return _style
            End Get
            Set(v As Global.C1.Win.C1Command.VisualStyle)
                _style = v
                For Each p As TabPage In TabPages
                    Tint(p)
                Next
            End Set
        End Property

        Private Sub Tint(p As TabPage)
            p.BackColor = If(_style = Global.C1.Win.C1Command.VisualStyle.Office2010Blue, Color.FromArgb(223, 233, 245), SystemColors.Control)
        End Sub

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If TypeOf e.Control Is TabPage Then Tint(DirectCast(e.Control, TabPage))
        End Sub
    End Class
End Namespace

Namespace C1.Win.C1FlexGrid
    Public Class C1FlexGridBase
        Inherits DataGridView
        Private _extend As Boolean

        ''' <summary>True: the last shown column fills the grid's free width.</summary>
        Public Property ExtendLastCol As Boolean
            Get
                Return _extend
            End Get
            Set(v As Boolean)
                _extend = v
                Extend()
            End Set
        End Property

        Private Sub Extend()
            Dim last = Columns.GetLastColumn(DataGridViewElementStates.Visible, DataGridViewElementStates.None)
            For Each c As DataGridViewColumn In Columns
                If c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then c.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
            Next
            If _extend AndAlso last IsNot Nothing Then last.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End Sub

        Protected Overrides Sub OnDataBindingComplete(e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            If _extend Then Extend()
        End Sub
    End Class
End Namespace

Namespace Foxtable
    Partial Public Class Table
        ''' <summary>The grid's ExtendLastCol (Grid is a C1FlexGridBase).</summary>
        Public Property ExtendLastCol As Boolean
            Get
                Return DirectCast(Grid, C1.Win.C1FlexGrid.C1FlexGridBase).ExtendLastCol
            End Get
            Set(v As Boolean)
                DirectCast(Grid, C1.Win.C1FlexGrid.C1FlexGridBase).ExtendLastCol = v
            End Set
        End Property
    End Class
End Namespace
