' Event handlers for Foxtable forms that show and act on invoice statistics. One handler builds a
' topic bar from rows in "tjxx". It has a day page, a month page and a remaining-count page.
' Another handler answers link clicks by opening a linked query form and filtering its table by
' date and void flag. The rest manage handler entries in "lrcz" and warn on locked rows in "zjwl1"
' and "fssr1". They also delete "skxm" rows after confirmation and load "lsconf" settings into a
' form. Under Option Compare Text, the Select Case and "Y"/"N" tests ignore letter case.
Option Compare Text
Imports System.Windows.Forms

Partial Public Module UserCode
	Public Sub ABRBfZAEZshDMtEBV(ByVal e As Foxtable.TopicLinkEventArgs)
		'编写代码:请用"'"符号注释不需要的代码
		
		dim d_m1=date.DaysInMonth(Date.Today.Year,date.Today.Month)
		dim ds_m1=new Date(Date.Today.Year,Date.Today.Month,1)
		dim de_m1=new Date(Date.Today.Year,Date.Today.Month,d_m1)
		Dim bar As Foxtable.WinForm.TopicBar 
		bar = e.Form.Controls("TopicBar1")
		' Page and link names must match those built by AR0PmFf32DRpxdDRL. Links on its "ye" page,
		' and any other name, fall through with no action.
		Select Case e.Page.Name
			  Case "rtj"
					Select Case e.Link.Name
						  Case "fs_R"  
						  	Forms("main_联查_FS").Open(Int32.MaxValue, Int32.MaxValue)
						  	forms("main_联查_FS").text="非税票据开具当日流水统计信息:"
						  	' The + operator turns Date.Today into text in the current culture's
						  	' format and wraps it in # as a filter date literal. The two cases
						  	' below add the 作废 (void) flag as false or true.
						  	Tables("main_联查_FS_table1").Filter = "[日期]=#" + Date.Today + "#"
						  Case "fszc_R"  
						  	Forms("main_联查_FS").Open(Int32.MaxValue, Int32.MaxValue)
						  	forms("main_联查_FS").text="非税票据开具当日正常开具流水信息:"
						  	Tables("main_联查_FS_table1").Filter = "[日期]=#" + Date.Today + "# and 作废 = false"
						  Case "fszf_R" 
						  	Forms("main_联查_FS").Open(Int32.MaxValue, Int32.MaxValue)
						  	forms("main_联查_FS").text="非税票据开具当日作废开具流水信息:"
						  	Tables("main_联查_FS_table1").Filter = "[日期]=#" + Date.Today + "# and 作废 = true"

						  ' The same three filters as above, applied to the 资金往来 (fund transfer)
						  ' form and table instead of the 非税 one.
						  Case "zjwl_R" 
						  	Forms("main_联查_wl").Open(Int32.MaxValue, Int32.MaxValue)
						  	forms("main_联查_wl").text="资金往来票据开具当日流水统计信息:"
						  	Tables("main_联查_wl_table1").Filter = "[日期]=#" + Date.Today + "#" 
						  Case "wlzc_R" 
						  	Forms("main_联查_WL").Open(Int32.MaxValue, Int32.MaxValue)
						  	forms("main_联查_WL").text="资金往来票据开具当日正常开具流水信息:"
						  	Tables("main_联查_WL_table1").Filter = "[日期]=#" + Date.Today + "# and 作废 = false"
						  Case "wlzf_R" 
						  	Forms("main_联查_WL").Open(Int32.MaxValue, Int32.MaxValue)
						  	forms("main_联查_WL").text="资金往来票据开具当日作废开具流水信息:"
						  	Tables("main_联查_WL_table1").Filter = "[日期]=#" + Date.Today + "# and 作废 = true"
							
					End Select
			  Case "ytj"
					Select Case e.Link.Name
						  Case "fs_Y"  
							Forms("main_联查_FS").Open(Int32.MaxValue, Int32.MaxValue)
							forms("main_联查_FS").text="非税票据开具当月流水统计信息:"
						  	' Month-to-date range built from the bounds computed at the top of the
						  	' method, rather than a single-day match.
						  	Tables("main_联查_FS_table1").Filter = "[日期]>=#"+ds_m1+"# and [日期]<=#"+de_m1+"#"
						  Case "fszc_Y"  
							Forms("main_联查_FS").Open(Int32.MaxValue, Int32.MaxValue)
							forms("main_联查_FS").text="非税票据开具当月正常开具流水信息:"
						  	Tables("main_联查_FS_table1").Filter = "[日期]>=#"+ds_m1+"# and [日期]<=#"+de_m1+"# and 作废 = false"
						  Case "fszf_Y" 
							Forms("main_联查_FS").Open(Int32.MaxValue, Int32.MaxValue)
							forms("main_联查_FS").text="非税票据开具当月作废开具流水信息:"
						  	Tables("main_联查_FS_table1").Filter = "[日期]>=#"+ds_m1+"# and [日期]<=#"+de_m1+"# and 作废 = true"
						  	
						  Case "zjwl_Y" 
							Forms("main_联查_wl").Open(Int32.MaxValue, Int32.MaxValue)
							forms("main_联查_wl").text="资金往来票据开具当月流水统计信息:"
						  	Tables("main_联查_wl_table1").Filter = "[日期]>=#"+ds_m1+"# and [日期]<=#"+de_m1+"#" 
						  Case "wlzc_Y" 
							Forms("main_联查_WL").Open(Int32.MaxValue, Int32.MaxValue)
							forms("main_联查_WL").text="资金往来票据开具当月正常开具流水信息:"
						  	Tables("main_联查_WL_table1").Filter = "[日期]>=#"+ds_m1+"# and [日期]<=#"+de_m1+"# and 作废 = false"
						  Case "wlzf_Y" 
							Forms("main_联查_WL").Open(Int32.MaxValue, Int32.MaxValue)
							forms("main_联查_WL").text="资金往来票据开具当月作废开具流水信息:"
						  	Tables("main_联查_WL_table1").Filter = "[日期]>=#"+ds_m1+"# and [日期]<=#"+de_m1+"# and 作废 = true"
							
					End Select
		End Select
	End Sub


	Public Sub AZbsxMJvNaS3ypMgR(ByVal e As Foxtable.ControlEventArgs)
		Dim jbr As string
		Dim r As Foxtable.DataRow
		' InputValue fills jbr and returns True only when the user confirms the prompt. The row is
		' tagged "JBR" so AggSQffjikhixiEA2 can list it in its combo box.
		If InputValue(jbr, "增经办人", "请输入常用经办人  ") Then 
			r  = Datatables("lrcz").AddNew(1)
			r.Item("临时列名") = "JBR"
			r.Item("临时项目") = jbr
		Else
			' A cancelled prompt cancels the triggering control event, and no row is added.
			e.Cancel  = True
		End If
	End Sub

	Public Sub AlEGbKps0LBhVXaMB(ByVal e As Foxtable.ControlEventArgs)
		' AndAlso skips the Locked test when no row is current. A saved, locked row only triggers
		' an information message here.
		If Tables("zjwl1").Current IsNot Nothing AndAlso Tables("zjwl1").Current.DataRow.Locked=True Then
			MessageBox.Show( "当前单据已经保存,如要修改单击修改按钮", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information )		
		End If
	End Sub

	Public Sub AggSQffjikhixiEA2(ByVal e As Foxtable.ControlEventArgs)
		' The combo list is taken from 临时项目 of the "lrcz" rows tagged 'JBR', which
		' AZbsxMJvNaS3ypMgR adds.
		e.Sender.ComboList= Datatables("lrcz").GetComboListString ("临时项目","临时列名 = 'JBR'","")
	End Sub

	Public Sub Agxu2AsbPQbpfAKLv(ByVal e As Foxtable.ControlEventArgs)
		' Deletion only runs when the table has rows, and only after the user answers Yes.
		If Tables("skxm").Rows.Count > 0 Then
			With Tables("skxm").Current
				If MessageBox.Show("确认要删除吗", Vars("rjmc"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
					.Delete
				Else
					Exit Sub
				End If
			End With
		End If 
	End Sub

	Public Sub AaJKofklKF4mqEr7U(ByVal e As Foxtable.ControlEventArgs)
		If Tables("fssr1").Current IsNot Nothing AndAlso Tables("fssr1").Current.DataRow.Locked=True Then
			MessageBox.Show( "当前单据已经保存,如要修改单击修改按钮", Vars("rjmc"), MessageBoxButtons.OK, MessageBoxIcon.Information )		
		End If
	End Sub

	Public Sub AHanuT04uERJI4LDt(ByVal e As Foxtable.ControlEventArgs)
		' Same lookup as the 'JBR' list, but for rows tagged 'JYM'.
		e.Sender.ComboList= Datatables("lrcz").GetComboListString ("临时项目","临时列名 = 'JYM'","")		
	End Sub

	Public Sub AUVoF4rbajZLDpeFt(ByVal e As Foxtable.BindingEventArgs)
		' The bound date is replaced by its day of month, so a value on the 15th displays as 15.
		e.Value =e.Value.day
		
	End Sub


	Public Sub AR0PmFf32DRpxdDRL(ByVal e As Foxtable.FormEventArgs)
		Dim bar As Foxtable.WinForm.TopicBar 
		Dim dr As Foxtable.DataRow
		Dim s as string
		bar = e.Form.Controls("TopicBar1")
			' Clearing first makes each call rebuild the bar instead of appending duplicate pages.
			bar.Pages.Clear	

			' Every name looked up below is expected to have a row in "tjxx", since dr.Item is
			' read without a check.
			dr = Datatables("tjxx").Find("name='fs_total_d'")
			' With sl = 12 and je = 340.5, the link text is "非税票据:12张【340.5元】".
			s = "非税票据:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			Dim page As Foxtable.WinForm.TopicPage = bar.Pages.Add("rtj", "本日开票统计信息" , "Arrow.png")
			page.Links.Add("fs_R", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='fs_total_d_zc'")
			s = "其中正常:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("fszc_R", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='fs_total_d_zf'")
			s = "其中作废:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("fszf_R", s, "tjtb.png")
			'' wl
			dr = Datatables("tjxx").Find("name='wl_total_d'")
			s = "资金往来:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("zjwl_R", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='wl_total_d_zc'")
			s = "其中正常:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("wlzc_R", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='wl_total_d_zf'")
			s = "其中作废:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("wlzf_R", s, "tjtb.png")
			''Month
			dr = Datatables("tjxx").Find("name='fs_total_m'")
			s = "非税票据:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			 ' page now refers to the month page, so the links added after this go there.
			 page = bar.Pages.Add("ytj", "本月开票统计信息" , "Arrow.png" )
			page.Links.Add("fs_Y", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='fs_total_M_zc'")
			s = "其中正常:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("fszc_Y", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='fs_total_M_zf'")
			s = "其中作废:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("fszf_Y", s, "tjtb.png")
			'' wl
			dr = Datatables("tjxx").Find("name='wl_total_M'")
			s = "资金往来:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("zjwl_Y", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='wl_total_M_zc'")
			s = "其中正常:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("wlzc_Y", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='wl_total_M_zf'")
			s = "其中作废:" & dr.Item("sl") & "张【" & dr.Item("je")& "元】"
			page.Links.Add("wlzf_Y", s, "tjtb.png")
			''Ye
			dr = Datatables("tjxx").Find("name='fs_rsl'")
			s = "非税票据:【" & dr.Item("sl") & "】张"
			 ' The remaining-count page shows only counts. Its link names have no matching case in
			 ' the click handler.
			 page = bar.Pages.Add("ye", "当前剩余张数统计" , "Arrow.png" )
			page.Links.Add("fs_Ye", s, "tjtb.png")
			dr = Datatables("tjxx").Find("name='wl_rsl'")
			s = "往来票据:【" & dr.Item("sl") & "】张"
			page.Links.Add("wl_Ye", s, "tjtb.png")
	End Sub

	Public Sub AfV3xICeE7aNwsVm6(ByVal e As Foxtable.FormEventArgs)
		Dim drp1 As Foxtable.WinForm.ComboBox
		Dim cb1,cb2,cb3,cb4,cb5 As Foxtable.WinForm.CheckBox 
		drp1 = e.Form.Controls("ComboBox1")
		cb1 = e.Form.Controls("CheckBox1")
		cb2 = e.Form.Controls("CheckBox2")
		cb3 = e.Form.Controls("CheckBox3")
		cb4 = e.Form.Controls("CheckBox4")
		cb5= e.Form.Controls("CheckBox5")
		dim dr as Foxtable.DataRow
		dr=Datatables("lsconf").find("f_vkey='Printer'")
		' Every key looked up in "lsconf" below is read without a check, so each must exist.
		drp1.Value = dr.Item("f_val")
		dr=Datatables("lsconf").find("f_vkey='direct_Print'")
		' Only "Y" or "N" change a checkbox. Any other value leaves it in its designer state.
		If dr.Item("F_VAL")="Y" then 
			cb1.Checked  = True
		elseif dr.Item("F_VAL")="N" Then
			cb1.Checked  = false
		End If
		dr=Datatables("lsconf").find("f_vkey='fsmbzj'")
		If dr.Item("F_VAL")="Y" then 
			cb3.Checked  = True
		elseif dr.Item("F_VAL")="N" Then
			cb3.Checked  = false
		End If
		dr=Datatables("lsconf").find("f_vkey='init_rowfs'")
		' The row-count settings are shown as raw text, with no validation.
		e.Form.Controls ("TextBox1").text=dr.Item("F_val")
		dr=Datatables("lsconf").find("f_vkey='init_rowzj'")
		e.Form.Controls ("TextBox2").text=dr.Item("F_val")	
		dr=Datatables("lsconf").find("f_vkey='jsje'")
		If dr.Item("F_VAL")="Y" then 
			cb2.Checked  = True
		elseif dr.Item("F_VAL")="N" Then
			cb2.Checked  = false
		End If
		dr=Datatables("lsconf").find("f_vkey='lyrtjms'")
		' ct is used as a test for whether "fssr1" already holds rows. When it does, the two rule
		' checkboxes are disabled before the _CS keys are read.
		dim ct=Datatables("fssr1").DataRows.Count
		' Both branches set Checked the same way. Only the disabling differs.
		if ct>0 then
			cb4.Enabled =false
			 If dr.Item("F_VAL")="Y" then 
				cb4.Checked  = True
			 elseif dr.Item("F_VAL")="N" Then
			   cb4.Checked  = false
			End If
		else
			If dr.Item("F_VAL")="Y" then 
				cb4.Checked  = True
			 elseif dr.Item("F_VAL")="N" Then
			   cb4.Checked  = false
			End If
		End IF
		If ct>0 then
			' With rows present, a _CS value of "N" re-enables cb4, while "Y" or any other value
			' keeps it disabled. For example, ct = 3 with lyrtjms_CS = "N" leaves cb4 enabled.
			' With ct = 0, cb4's enabled state is never changed.
			dr=Datatables("lsconf").find("f_vkey='lyrtjms_CS'")
			If dr.Item("F_VAL")="Y" then 
				cb4.Enabled  = false
			 elseif dr.Item("F_VAL")="N" Then
			   cb4.Enabled  = True
			End If			
		End If
		dr=Datatables("lsconf").find("f_vkey='jkrtjms'")
		if ct>0 then
			' Same disable-then-override pattern as cb4, driven by jkrtjms and jkrtjms_CS.
			cb5.Enabled =false
			 If dr.Item("F_VAL")="Y" then 
				cb5.Checked  = True
			 elseif dr.Item("F_VAL")="N" Then
			   cb5.Checked  = false
			End If
		else
			If dr.Item("F_VAL")="Y" then 
				cb5.Checked  = True
			 elseif dr.Item("F_VAL")="N" Then
			   cb5.Checked  = false
			End If
		End IF
		If ct>0 then
			dr=Datatables("lsconf").find("f_vkey='jkrtjms_CS'")
			If dr.Item("F_VAL")="Y" then 
				cb5.Enabled  = false
			 elseif dr.Item("F_VAL")="N" Then
			   cb5.Enabled  = True
			End If			
		End If

	End Sub

End Module
