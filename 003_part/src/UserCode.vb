' Option Compare Text makes string = and <> in this module ignore case, so e.Name and
' MainTable.Name match their literals in any case. BeforeConnectOuterDataSource builds the
' connection string for the fsdata database, and the SQL in both timer routines reaches that
' database through ConnectionName "fsdata". InitializeConfig adds default lsconf keys and copies
' the rjmc value into Vars. MainTableChanging and MainTableChanged work as a pair: the first
' records the current 编号 and pauses redraw, and the second redirects to the main form and resumes
' redraw. Timer_compute rewrites je and sl on existing tjxx rows, using totals over fssr1 and
' zjwl1 plus two database counts.
Option Compare Text
Imports Foxtable

Public Module UserCode
''' <summary>
''' Runs before an outer source connects. Only the source named fsdata gets a connection string
''' here; this handler leaves other names unchanged.
''' </summary>
Public Sub BeforeConnectOuterDataSource(ByVal e As Foxtable.BeforeConnectOuterDataSourceEventArgs)
    If e.Name = "fsdata" Then
        '这里需要更改为您的fsdata所在的目录
        e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0" & ";" _
                    & "Password=;Data Source=" & e.ProjectPath & "data\fsdata.mdb;" _
                    & "Persist Security Info=False;" _
                    & "Jet OLEDB:Database password="
    End If
End Sub
''' <summary>
''' Adds each of the four lsconf keys only when Find returns Nothing for it. Running it again adds
''' no rows and does not overwrite an F_VAL that was edited later.
''' </summary>
Public Sub InitializeConfig() '初始化
    Dim dr As Foxtable.DataRow = DataTables("lsconf").Find("f_vkey='init_rowfs'")
    If (dr Is Nothing) Then
        dr = DataTables("lsconf").AddNew()
        dr("f_vkey") = "init_rowfs"
        dr.Item("F_VAL") = "1"
        dr.Item("F_note") = "非税单据默认行数"
    End If
    dr = DataTables("lsconf").Find("f_vkey='init_rowzj'")
    If (dr Is Nothing) Then
        dr = DataTables("lsconf").AddNew()
        dr("f_vkey") = "init_rowzj"
        dr.Item("F_VAL") = "1"
        dr.Item("F_note") = "资金单据认行数"
    End If
    dr = DataTables("lsconf").Find("f_vkey='rjmc'")
    If (dr Is Nothing) Then
        dr = DataTables("lsconf").AddNew()
        dr("f_vkey") = "rjmc"
        dr.Item("F_VAL") = "宇恒非税票据管理系统"
        dr.Item("F_note") = "mc"
    End If
    dr = DataTables("lsconf").Find("f_vkey='version'")
    If (dr Is Nothing) Then
        dr = DataTables("lsconf").AddNew()
        dr("f_vkey") = "version"
        dr.Item("F_VAL") = "v2.0"
        dr.Item("F_note") = "版本号"
    End If
    ' A single Save after all four checks writes any new rows together. When every key already
    ' exists, nothing new is written.
    DataTables("lsconf").Save()
    ' The rjmc row must exist at this point, because the block above creates it when it is
    ' missing. Indexing F_VAL on the Find result therefore does not hit Nothing.
    Vars("rjmc") = DataTables("lsconf").Find("f_vkey='rjmc'")("F_VAL")
End Sub
''' <summary>
''' Raised before the switch, so MainTable is still the table left: for non-developers, leaving
''' zjwl1 or fssr1 sends them to the main form at that table. Developers keep the normal table view.
''' </summary>
Public Sub MainTableChanging(ByVal e As Foxtable.MaintableChangingEventArgs)
    ' Developers skip both the redirect and StopRedraw. This matches MainTableChanged, which also
    ' calls ResumeRedraw only for non-developers.
    If User.Type <> UserTypeEnum.Developer Then
        If MainTable.Name = "zjwl1" Then   '!!!!非税也可以进入
            If Tables("zjwl1").Current IsNot Nothing Then
                ' Keeps the 编号 of the row the user was on: djbh1 for zjwl1, djbh for fssr1. If no
                ' row is current, the Vars entry keeps whatever value it held before.
                Vars("djbh1") = Tables("zjwl1").Current.Item("编号")
            End If
            Forms("main").OpenTo("zjwl1", Int32.MaxValue)
            ' Redraw stays paused on the table being left until MainTableChanged calls
            ' ResumeRedraw for it.
            DataTables("zjwl1").StopRedraw()
        ElseIf MainTable.Name = "fssr1" Then
            If Tables("fssr1").Current IsNot Nothing Then
                Vars("djbh") = Tables("fssr1").Current.Item("编号")
            End If
            Forms("main").OpenTo("fssr1", Int32.MaxValue)
            DataTables("fssr1").StopRedraw()
        End If
    End If
End Sub

''' <summary>
''' Runs after the switch, so MainTable now names the table being entered. Entering zjwl1 or fssr1
''' triggers the same capture of 编号 and the same OpenTo call that leaving it triggered in
''' MainTableChanging.
''' </summary>
Public Sub MainTableChanged()
    If User.Type <> UserTypeEnum.Developer Then
        If MainTable.Name = "zjwl1" Then '!!!!非税也可以进入
            If Tables("zjwl1").Current IsNot Nothing Then
                Vars("djbh1") = Tables("zjwl1").Current.Item("编号")
            End If
            Forms("main").OpenTo("zjwl1", Int32.MaxValue)
        ElseIf MainTable.Name = "fssr1" Then
            If Tables("fssr1").Current IsNot Nothing Then
                Vars("djbh") = Tables("fssr1").Current.Item("编号")
            End If
            Forms("main").OpenTo("fssr1", Int32.MaxValue)
        End If
        ' MainTableChanging stopped the table switched away from, which MainTable no longer names.
        DataTables("zjwl1").ResumeRedraw()
        DataTables("fssr1").ResumeRedraw()
    End If
End Sub
Public Sub SystemIdle()
End Sub
''' <summary>
''' Saves every loaded DataTable before the project closes, so pending edits reach the data source.
''' This includes the tjxx values that Timer_compute writes without saving.
''' </summary>
Public Sub BeforeCloseProject(ByVal e As Foxtable.BeforeCloseProjectEventArgs)
    DataTables.Save()
End Sub
''' <summary>
''' Each tjxx row is looked up by name, then gets je as a sum and sl as a count. The prefix fs_
''' reads fssr1 through 金额合计, and wl_ reads zjwl1 through 合计. The suffix _d means today and _m the
''' current month; _zc adds 作废=false and _zf adds 作废=true. Every named row must already exist in
''' tjxx, since the Find result is used directly.
''' </summary>
Public Sub Timer_compute()
    ' Month bounds come from today's date. In a 30-day month, count is 30, so dtbegin is day 1 and
    ' dtend is day 30, both at midnight. The _m filters include both ends.
    Dim count As Integer = DateTime.DaysInMonth(Date.Today.Year, Date.Today.Month)
    Dim dtbegin As Date = New Date(Date.Today.Year, Date.Today.Month, 1)
    Dim dtend As Date = New Date(Date.Today.Year, Date.Today.Month, count)

    ' One command on the fsdata connection is reused; only CommandText changes before each
    ' ExecuteScalar.
    Dim SqlCmd As New SQLCommand
    SqlCmd.ConnectionName = "fsdata"
    Dim dr As Foxtable.DataRow

    dr = DataTables("tjxx").Find("name= 'fs_total_d'")
    ' The filter places Date.Today between # signs, so it matches rows whose 日期 equals today's
    ' date at midnight.
    dr("je") = DataTables("fssr1").Compute("sum(金额合计)", "日期=#" & Date.Today & "#")
    dr("sl") = DataTables("fssr1").Compute("count(金额合计)", "日期=#" & Date.Today & "#")

    dr = DataTables("tjxx").Find("name= 'fs_total_d_zc'")
    dr("je") = DataTables("fssr1").Compute("sum(金额合计)", "日期=#" & Date.Today & "# and 作废=false")
    dr("sl") = DataTables("fssr1").Compute("count(金额合计)", "日期=#" & Date.Today & "# and 作废=false")

    dr = DataTables("tjxx").Find("name= 'fs_total_d_zf'")
    dr("je") = DataTables("fssr1").Compute("sum(金额合计)", "日期=#" & Date.Today & "# and 作废=true")
    dr("sl") = DataTables("fssr1").Compute("count(金额合计)", "日期=#" & Date.Today & "# and 作废=true")

    dr = DataTables("tjxx").Find("name= 'wl_total_d'")
    dr("je") = DataTables("zjwl1").Compute("sum(合计)", "日期=#" & Date.Today & "#")
    dr("sl") = DataTables("zjwl1").Compute("count(合计)", "日期=#" & Date.Today & "#")

    dr = DataTables("tjxx").Find("name= 'wl_total_d_zc'")
    dr("je") = DataTables("zjwl1").Compute("sum(合计)", "日期=#" & Date.Today & "# and 作废=false")
    dr("sl") = DataTables("zjwl1").Compute("count(合计)", "日期=#" & Date.Today & "# and 作废=false")

    dr = DataTables("tjxx").Find("name= 'wl_total_d_zf'")
    dr("je") = DataTables("zjwl1").Compute("sum(合计)", "日期=#" & Date.Today & "# and 作废=true")
    dr("sl") = DataTables("zjwl1").Compute("count(合计)", "日期=#" & Date.Today & "# and 作废=true")


    ' Monthly totals filter 日期 by the dtbegin..dtend range computed at the top. They repeat the
    ' same three splits as the daily block for each table.
    dr = DataTables("tjxx").Find("name= 'fs_total_m'")
    dr("je") = DataTables("fssr1").Compute("sum(金额合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "#")
    dr("sl") = DataTables("fssr1").Compute("count(金额合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "#")

    dr = DataTables("tjxx").Find("name= 'fs_total_m_zc'")
    dr("je") = DataTables("fssr1").Compute("sum(金额合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# and 作废=false")
    dr("sl") = DataTables("fssr1").Compute("count(金额合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# And 作废=false")

    dr = DataTables("tjxx").Find("name= 'fs_total_m_zf'")
    dr("je") = DataTables("fssr1").Compute("sum(金额合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# and 作废=true")
    dr("sl") = DataTables("fssr1").Compute("count(金额合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# And 作废=true")

    dr = DataTables("tjxx").Find("name= 'wl_total_m'")
    dr("je") = DataTables("zjwl1").Compute("sum(合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "#")
    dr("sl") = DataTables("zjwl1").Compute("count(合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "#")

    dr = DataTables("tjxx").Find("name= 'wl_total_m_zc'")
    dr("je") = DataTables("zjwl1").Compute("sum(合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# and 作废=false")
    dr("sl") = DataTables("zjwl1").Compute("count(合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# And 作废=false")

    dr = DataTables("tjxx").Find("name= 'wl_total_m_zf'")
    dr("je") = DataTables("zjwl1").Compute("sum(合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# and 作废=true")
    dr("sl") = DataTables("zjwl1").Compute("count(合计)", "日期>=#" & dtbegin & "# and 日期<= #" & dtend & "# And 作废=true")

    ' The two _rsl rows get only sl, and their je cells are left as they were. The value is the
    ' count of pjrk 票据号 joined to pjlyjl on 内码 where 已开否=0, with 类别编号 '01' for fs_rsl and '02' for
    ' wl_rsl.
    dr = DataTables("tjxx").Find("name= 'fs_rsl'")
    SqlCmd.CommandText = "select count(票据号) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=0"
    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'wl_rsl'")
    SqlCmd.CommandText = "select count(票据号) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=0"
    dr("sl") = SqlCmd.ExecuteScalar
End Sub

''' <summary>
''' Fills the same tjxx rows as Timer_compute, but from the fsdata database instead of the loaded
''' tables. It sums and counts pjrk 金额 joined to pjlyjl, split by 类别编号 ('01' for fs_, '02' for wl_)
''' and filtered on 开票日期 rather than 日期.
''' </summary>
Public Sub Timer_暂时不用()
    Dim count As Integer = DateTime.DaysInMonth(Date.Today.Year, Date.Today.Month)
    Dim dtbegin As Date = New Date(Date.Today.Year, Date.Today.Month, 1)
    Dim dtend As Date = New Date(Date.Today.Year, Date.Today.Month, count)

    Dim SqlCmd As New SQLCommand
    SqlCmd.ConnectionName = "fsdata"
    Dim dr As Foxtable.DataRow

    dr = DataTables("tjxx").Find("name= 'fs_total_d'")
    ' Jet stores True as -1 and False as 0. So 已开否=-1 keeps only rows with that flag set, and 作废=0
    ' or 作废=-1 selects the _zc or _zf split.
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 开票日期=#" & Date.Today & "#"
    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 开票日期=#" & Date.Today & "#"

    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'fs_total_d_zc'")

    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=0 and 开票日期=#" & Date.Today & "#"

    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=0 and 开票日期=#" & Date.Today & "#"
    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'fs_total_d_zf'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=-1 and 开票日期=#" & Date.Today & "#"

    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=-1 and 开票日期=#" & Date.Today & "#"

    dr("sl") = SqlCmd.ExecuteScalar


    dr = DataTables("tjxx").Find("name= 'wl_total_d'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 开票日期=#" & Date.Today & "#"

    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 开票日期=#" & Date.Today & "#"

    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'wl_total_d_zc'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=0 and 开票日期=#" & Date.Today & "#"

    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=0 and 开票日期=#" & Date.Today & "#"

    dr("sl") = SqlCmd.ExecuteScalar


    dr = DataTables("tjxx").Find("name= 'wl_total_d_zf'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=-1 and 开票日期=#" & Date.Today & "#"

    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=-1 and 开票日期=#" & Date.Today & "#"

    dr("sl") = SqlCmd.ExecuteScalar




    dr = DataTables("tjxx").Find("name= 'fs_total_m'")
    ' Monthly queries bound 开票日期 by dtbegin and dtend from the top of the method, and both bounds
    ' are inclusive.
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'fs_total_m_zc'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=0 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=0 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'fs_total_m_zf'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=-1 and 作废=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("sl") = SqlCmd.ExecuteScalar


    dr = DataTables("tjxx").Find("name= 'wl_total_m'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'wl_total_m_zc'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=0 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=0 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'wl_total_m_zf'")
    SqlCmd.CommandText = "select sum(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("je") = SqlCmd.ExecuteScalar
    SqlCmd.CommandText = "select count(金额) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=-1 and 作废=-1 and 开票日期>=#" & dtbegin & "# and   开票日期<=#" & dtend & "#"
    dr("sl") = SqlCmd.ExecuteScalar


    ' These are the same remaining-count queries as in Timer_compute, and they also write only sl.
    dr = DataTables("tjxx").Find("name= 'fs_rsl'")
    SqlCmd.CommandText = "select count(票据号) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '01' and  已开否=0"
    dr("sl") = SqlCmd.ExecuteScalar

    dr = DataTables("tjxx").Find("name= 'wl_rsl'")
    SqlCmd.CommandText = "select count(票据号) from pjrk Inner JOIN {pjlyjl} ON {pjlyjl}.[内码] = {pjrk}.[内码] Where 类别编号 = '02' and  已开否=0"
    dr("sl") = SqlCmd.ExecuteScalar

    Dim updateTime As Date = Now
End Sub
End Module
