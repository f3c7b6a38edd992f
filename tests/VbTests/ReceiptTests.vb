' Tests of jobs B1-B8 (issue 4, non-tax receipts): form 录入 over fssr1 / fssr1.fssr2 and the forms it opens,
' driven through the forms' bindings and the tables' events.
Option Explicit On

Public Class ReceiptTests
    ''' <summary>A stock batch of category kind ('01' receipts, '02' vouchers) with these unused bill numbers.</summary>
    Friend Shared Sub Stock(kind As String, ParamArray nos As String())
        Dim b = DataTables("pjlyjl").AddNew()
        b("类别编号") = kind
        DataTables("pjlyjl").Save()
        For Each n In nos
            Dim r = DataTables("pjrk").AddNew()
            r("内码") = b("内码")
            r("票据号") = n
        Next
        DataTables("pjrk").Save()
    End Sub

    Friend Shared Sub Conf(key As String, value As String)
        DataTables("lsconf").Find("f_vkey='" & key & "'")("F_VAL") = value
        DataTables("lsconf").Save()
    End Sub

    Friend Shared Function Ctl(form As String, name As String) As Object
        Return Forms(form).Controls(name)
    End Function

    Friend Shared Sub Click(form As String, name As String)
        CType(Ctl(form, name), WinForm.Button).PerformClick()
    End Sub

    Private Shared Function Bill(no As String) As DataRow
        Return DataTables("pjrk").Find("票据号='" & no & "'")
    End Function

    ''' <summary>A saved receipt (内码 n, number no) with one line.</summary>
    Private Shared Sub Saved(no As String, n As Integer)
        Dim r = DataTables("fssr1").AddNew()
        r("内码") = n
        r("编号") = no
        DataTables("fssr1").Save()
        Dim l = DataTables("fssr2").AddNew()
        l("内码") = n
        l("金额") = 10
        DataTables("fssr2").Save()
    End Sub

    ''' <summary>Opens 录入 with bills 0005, 0006 in stock and adds a receipt (one line: 96 元/人 × 3).</summary>
    Private Shared Sub NewReceipt()
        OpenProject()
        Stock("01", "0005", "0006")
        Conf("init_rowfs", "1")
        Forms("录入").Open()
        Click("录入", "zjdj1")
        Dim l = Tables("fssr1.fssr2").Current
        l("项目编码") = "001"
        l("项目名称") = "资料费"
        l("标准") = "96 元/人"
        l("数量") = 3
        Ctl("录入", "ComboBox1").Value = "张三"
        Ctl("录入", "ComboBox6").Value = "李四"
    End Sub

    Private Shared Sub SaveReceipt()
        Answer(DialogResult.OK)
        Click("录入", "bc")
        Equal("保存成功!", LastMessage)
    End Sub

    <Test> Public Sub B1_B5_AddAndSave()
        NewReceipt()
        Dim r = Tables("fssr1").Current
        Equal("0005", r("编号"), "first unused bill")
        Equal(1, CInt(r("内码")), "内码 = max + 1")
        Equal(Date.Today, CDate(r("日期")))
        Equal("000001", Ctl("录入", "ComboBox3").Value, "default unit code")
        Equal(1, Tables("fssr1.fssr2").Rows.Count, "init_rowfs lines")
        Equal(288.0, CDbl(Tables("fssr1.fssr2").Current("金额")), "96 × 3")
        Answer(DialogResult.OK)
        Click("录入", "zjdj1")
        Equal("请点击保存按钮后再新增单据!", LastMessage)
        SaveReceipt()
        Dim b = Bill("0005")
        Check(CBool(b("已开否")), "bill 0005 issued")
        Equal("张三", b("开具单位"))
        Equal(Date.Today, CDate(b("开票日期")))
        Equal(288.0, CDbl(b("金额")))
        Check(Tables("fssr1").Current.Locked, "saved receipt locked")
        Click("录入", "zjdj1")
        Equal("0006", Tables("fssr1").Current("编号"), "next Add")
        Equal(2, CInt(Tables("fssr1").Current("内码")), "内码 = max + 1")
        Answer(DialogResult.Yes)
        Forms("录入").Close()
        Equal("确认不保存退出?", LastMessage)
        Equal(1, DataTables("fssr1").DataRows.Count, "unsaved receipt dropped")
    End Sub
End Class
