' Foxtable event handlers for one table: new rows get today's date, the next 内码 and defaults
' copied from lrcz; Vars("djbh") holds the current row's 编号, or its value before an edit; rows are
' styled by their 审核 and 作废 flags.
Option Compare Text
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Foxtable
Imports Foxtable.Script

Public Module UserCode
#Region "手动修改的代码"
    Sub DataRowAdding(ByVal e As Foxtable.DataRowEventArgs) '添加行的自定义代码
        e.DataRow("日期") = Date.Today
        '取内码最大值加1
        e.DataRow("内码") = e.DataTable.Compute("max(内码)", "") + 1
        ' Each default comes from the lrcz row whose 临时列名 matches and whose 备注 is 默认值; if no such
        ' row is found, the field stays unset.
        Dim dr As Foxtable.DataRow = DataTables("lrcz").Find("临时列名='dwbm' and 备注='默认值'", "", 0)
        If dr IsNot Nothing Then
            e.DataRow("单位编码") = dr("临时项目")
        End If
        dr = DataTables("lrcz").Find("临时列名='JYM' and 备注='默认值'", "", 0)
        If dr IsNot Nothing Then
            e.DataRow("检验码") = dr("临时项目")
        End If
        dr = DataTables("lrcz").Find("临时列名='FHR' and 备注='默认值'", "", 0)
        If dr IsNot Nothing Then
            e.DataRow("复核人") = dr("临时项目")
        End If
        dr = DataTables("lrcz").Find("临时列名='jbr' and 备注='默认值'", "", 0)
        If dr IsNot Nothing Then
            e.DataRow("经办人") = dr("临时项目")
        End If
    End Sub
    Sub DataColChanging(ByVal e As Foxtable.DataColEventArgs) '单元格内容改变之前的自定义代码
        If e.DataCol.Name = "编号" Then
            ' Keeps the value from before the change, so Vars("djbh") holds the old 编号 while it is
            ' being edited.
            Vars("djbh") = e.OldValue
        End If
    End Sub
    Sub PositionChanged(ByVal e As Foxtable.TableEventArgs) '当前行改变时的自定义代码
        If e.Table.Rows.Count > 0 Then

            Vars("djbh") = e.Table.Current("编号")
            Vars("del_shenhedj") = False
        End If
    End Sub
    Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs) '绘制单元格的自定义代码
        '审核后变色
        If e.Row("审核") = True Then
            e.Style = "审核"
        End If
        '作废单变色
        If e.Row("作废") = True Then
            ' This is checked after 审核, so a row that is both audited and void gets the 作废 style.
            e.Style = "作废"
        End If
    End Sub
#End Region
End Module
