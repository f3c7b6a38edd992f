using System;
using System.Drawing;
using Foxtable;
using Foxtable.WinForm;
using Data = Foxtable.OO_00oOO;
using MessageBox = System.Windows.Forms.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;
using DialogResult = System.Windows.Forms.DialogResult;
using View = System.Windows.Forms.View;
    
public static class UserCode
{

public static void 展示视图小_CheckedChanged(ControlEventArgs e)
{
if (Convert.ToBoolean((object)((dynamic)e.Sender).Checked)==true)
{
  ListView li=(ListView)e.Form.Controls["ListView1"];
   li.View=View.SmallIcon;
}
}

public static void PrintPro(ControlEventArgs e)
{
Data.Forms["收据"].Open();
}

public static void 恢复初始单价(ControlEventArgs e)
{
DataRow dr;
DataTable dt=Data.DataTables["sj1"];
dr=dt.DataRows[0];
 
if (Convert.ToDouble(dr.get_Item("单价"))!=0)
{
foreach(DataRow row in dt.DataRows)
{
 row.set_Item("单价",dr.get_Item("单价"));
}
}else{
 MessageBox.Show("请输入第一行的单价");
}

}

public static void Close(ControlEventArgs e)
{
 e.Form.Close();
}

public static void 参照表_Delete(ControlEventArgs e)
{
Row CurRow=Data.Tables["参照表"].Current;
if(CurRow!=null)
{
CurRow.Delete();
}

}

public static void PJ2_New(ControlEventArgs e)
{
if (Data.Tables["PJ2"].Rows.Count>=4)
{
MessageBox.Show("此单据最大只能增加到4行!",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Hand);
e.Cancel=true;
}else{
  Data.Tables["pj2"].AddNew();
}
}

public static void TreeView_Refresh(ControlEventArgs e)
{
TreeView Tree1=(TreeView)e.Form.Controls["TreeView1"];
if(Tree1.SelectedNode!=null)
    {
    if ( ((CustomTreeNodeProperty)Tree1.SelectedNode).Name!="显示所有")
        { 
        if ( Tree1.SelectedNode.Level==0)
        {
        
        string nj;
        Row row;
        nj=((CustomTreeNodeProperty)Tree1.SelectedNode).Name;
        row=Data.Tables[e.Form.Name+"_Table1"].AddNew();
        row.set_Item("年级",nj); 
        }
       else if (Tree1.SelectedNode.Level==1)
       {
       string bj;
        Row row;
        
        bj=((CustomTreeNodeProperty)Tree1.SelectedNode).Name;
        row=Data.Tables[e.Form.Name+"_Table1"].AddNew();
        row.set_Item("班级",bj);
         row.set_Item("年级",((CustomTreeNodeProperty)Tree1.SelectedNode.ParentNode).Name); 
       }
       }else{
        Data.Tables[e.Form.Name+"_Table1"].AddNew();}
    }

    
}

public static void ComboBox1_DropDown(ControlEventArgs e)
{
string strprinters;
strprinters="";

foreach(string lprint in Data.InstalledPrinters)
{
strprinters=strprinters+lprint+"|";
}

strprinters=strprinters.TrimEnd(new Char[] {'|','\0'});
ComboBox cob=(ComboBox)e.Form.Controls["ComboBox1"];

cob.ComboList =strprinters;
}

public static void 采用_Click(ControlEventArgs e)
{
Row row=Data.Tables["参照表"].AddNew();
}

public static void Form_Initialize(FormEventArgs e)
{
TreeView t=(TreeView)e.Form.Controls["TreeView1"];
foreach(Foxtable.WinForm.Form lform in Data.Forms)
{    
     Output.Show(lform.Name);

    t.Nodes.Add(lform.Name);
}
}

public static void Button5_Click(ControlEventArgs e)
{
//存储单位名称
string dwmc;

dwmc=Convert.ToString((object)((dynamic)e.Form.Controls["tb_dwmc"]).Value);
//机器码
string machin;
string sqzc_bc;
machin=Convert.ToString((object)((dynamic)e.Form.Controls["mid"]).Value);
string zc_bc;
//授权码
string shouquanma;
shouquanma=Convert.ToString((object)((dynamic)e.Form.Controls["sid"]).Value);
//系统应用程序
Process exe;
Process exe1;
string urllj;
string msg;
msg="您的注册信息如下:"+"\r\n"+"\r\n"+"单位名称:"+dwmc+"\r\n"+"\r\n"+"机器码:"+machin+"\r\n"+"\r\n"+"授权码:"+shouquanma+"\r\n"+"\r\n"+"保存时间:"+System.DateTime.Today.ToShortDateString()+"\r\n"+"\r\n"+"如果有技术问题请联系我们,邮件地址:support@vendor.example,我们将尽快帮您处理问题!";
sqzc_bc="宇恒幼儿园票据打印系统用户注册码申请信息:"+"\r\n"+"\r\n"+"单位名称:"+dwmc+"\r\n"+"\r\n"+"机器码:"+machin+"\r\n"+"\r\n"+"申请时间:"+System.DateTime.Today.ToShortDateString()+"\r\n"+"\r\n"+"请将此文件发送邮件到support@vendor.example,我们将尽快给您注册软件!";
zc_bc=SpecialFolder.MyDocuments+"\\宇恒幼儿园票据打印软件【授权信息】"+System.DateTime.Today.Year+System.DateTime.Today.Month+System.DateTime.Today.Day+".txt";
urllj=SpecialFolder.MyDocuments+"\\宇恒幼儿园票据打印软件【用户注册码申请信息】"+System.DateTime.Today.Year+System.DateTime.Today.Month+System.DateTime.Today.Day+".txt";


if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==false)
{
//生成注册申请
Data.FileSys.WriteAllText(urllj,sqzc_bc,false);
if (dwmc=="")
{
MessageBox.Show("请输入要注册的单位名称,此名称为单位的真实名称,注册后不可修改请正确输入!",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
((dynamic)e.Form.Controls["tb_dwmc"]).Select();  
}else
{
MessageBox.Show("稍后会生成单位信息,请将此信息发送给我们,业务QQ:10000000 或 邮箱:support@vendor.example!我们将会为您提供注册码!","宇恒幼儿园票据打印系统",MessageBoxButtons.OK,MessageBoxIcon.Asterisk);



 exe1=new Process();
  exe1.File =SpecialFolder.MyDocuments+"\\宇恒幼儿园票据打印软件【用户注册码申请信息】"+System.DateTime.Today.Year+System.DateTime.Today.Month+System.DateTime.Today.Day+".txt";
exe1.Start();
}
}else 
{
//生成授权码记录

Data.FileSys.WriteAllText(zc_bc,msg,false);
MessageBox.Show("注册信息已经保存到:我的文档中,请妥善保存!",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);

exe=new Process();
exe.File =SpecialFolder.MyDocuments+"\\宇恒幼儿园票据打印软件【授权信息】"+System.DateTime.Today.Year+System.DateTime.Today.Month+System.DateTime.Today.Day+".txt";
exe.Start();

}


}

public static void ListViewBiao_RowDoubleClick(ListViewRowEventArgs e)
{


}

public static void Form_申请注册(ControlEventArgs e)
{
Data.Forms["软件注册"].Open();
}

public static void UID1_EditValueChanged(ControlEventArgs e)
{
 string ls;
 ls=Convert.ToString((object)((dynamic)e.Sender).Value);
if(ls!=""){
  //去掉结尾的逗号
  if(ls.EndsWith(","))
{
ls=ls.Trim(new Char[] {','});
}
         string[] words= ls.Split(new Char[] {','});   
    ((dynamic)e.Form.Controls["textbox2"]).Text="本次将打印票据:"+ words.Length+"张";
       ((dynamic)e.Form.Controls["Label11"]).Visible=true;
       ((dynamic)e.Form.Controls["Label11"]).Text="总共:"+ words.Length+"人";
         
         }
}

public static void UID1_KeyPress(ControlKeyPressEventArgs e)
{

    if (!string.IsNullOrEmpty(e.KeyChar) && System.Char.IsPunctuation(e.KeyChar[0])) 
    {
     if (e.KeyChar=="，")
         {e.KeyChar=",";}
       else if (e.KeyChar!="," )
       {
       e.Cancel=true ;
       }
     
     }

}

public static void Form_OpenForm(FormEventArgs e)
{TabControl Tab=(TabControl)e.Form.Controls["TabControl1"];
((C1.Win.C1Command.C1DockingTab)Tab.BaseControl).VisualStyle= C1.Win.C1Command.VisualStyle.Office2010Blue;
TreeView Tree=(TreeView)e.Form.Controls["TreeView1"];
Tree.BuildTree("交款人","年级|班级","","年级,班级");
}

public static void 纵坐标_ValueChanged(ControlEventArgs e)
{
((dynamic)e.Form.Controls["0104Y"]).Value=(object)((dynamic)e.Sender).Value;
((dynamic)e.Form.Controls["0105Y"]).Value=(object)((dynamic)e.Sender).Value;
((dynamic)e.Form.Controls["0106Y"]).Value=(object)((dynamic)e.Sender).Value;
}

public static void 软件注册_AfterLoad(FormEventArgs e)
{
DataRow dwmc=Data.DataTables["config"].Find("item= 'DWMC'");
DataRow zcm=Data.DataTables["config"].Find("item= 'ZCM'");
((dynamic)e.Form.Controls["tb_dwmc"]).Value=dwmc.get_Item("value");
((dynamic)e.Form.Controls["mid"]).Value=Data.ComputerId;
((dynamic)e.Form.Controls["sid"]).Value=zcm.get_Item("value");
if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==true)
{
((dynamic)e.Form.Controls["sid"]).Enabled=false;
((dynamic)e.Form.Controls["sid"]).BackColor=Color.Khaki;
((dynamic)e.Form.Controls["Button1"]).Enabled=false;
((dynamic)e.Form.Controls["Button1"]).Text="已注册";
((dynamic)e.Form.Controls["Button3"]).Text="保存注册信息";
((dynamic)e.Form.Controls["tb_dwmc"]).Enabled=false;
}else{
((dynamic)e.Form.Controls["sid"]).Enabled=true;
((dynamic)e.Form.Controls["Button3"]).Text="生成注册文件";
}
}

public static void 联系客服_Click(ControlEventArgs e)
{
Process exe=new Process();
exe.File="tencent://message/?uin=10000000";
exe.Start();
}

public static void 收费票据_AfterLoad(FormEventArgs e)
{
DataRow dr=Data.DataTables["config"].Find("item='maxpjh'");
((dynamic)e.Form.Controls["TextBox3"]).Value=dr.get_Item("value");
((C1.Win.C1FlexGrid.C1FlexGridBase)Data.Tables["sj1"].Grid).ExtendLastCol=true;
Data.Tables["sj1"].Cols["金额"].GrandTotal=true;
Data.Tables["sj1"].GrandTotal=true;
}

public static void 收据_AfterClose(FormEventArgs e)
{
Data.DataTables["pj1"].Save();
}

public static void Form_XS_Open(ControlEventArgs e)
{
Data.Forms["学生信息维护"].Open();
}

public static void Form_ClearChecked(ControlEventArgs e)
{
ListView li=(ListView)e.Form.Controls["ListView1"];
foreach(ListViewRow row in li.Rows)
{
row.Checked=false;
}
}

public static void Form_SFXM(ControlEventArgs e)
{
Data.Forms["打印参数设置"].Open();
}

//树-选中
public static void TreeView1_AfterSelect(TreeViewEventArgs e)
{
DataTable SRY=Data.DataTables["交款人"];
ListView li=(ListView)e.Form.Controls["ListView1"];
li.CheckBoxes =true;
li.MultiSelect =false;
//清空标题
li.Columns.Clear();
//清空行
li.Rows.Clear();
//清空图像
li.Images.Clear();
//给表格添加列
 if (e.Node.Level==0) {
  ListViewColumn lvc3 =li.Columns.Add();
  lvc3.Name ="交款人";
  lvc3.Text = "交款人";
  ListViewColumn lvc1= li.Columns.Add();
 lvc1.Name = "班级";
 lvc1.Text = "班级";

foreach (string bj in SRY.GetValues("班级","年级 ='"+((CustomTreeNodeProperty)e.Node).Text+"'",""))
{
  ListViewGroup ListGroup;
  ListGroup=li.Groups.Add();
  ListGroup.Name =bj;
  ListGroup.Text =bj;
}
//根据条件添加数据
foreach(DataRow row in SRY.Select("[年级]='"+((CustomTreeNodeProperty)e.Node).Text+"'"))

{


  li.Images.AddImage("img","user_green16.png","user_green32.png");
 ListViewRow n=li.Rows.Add();
  n.ImageKey ="img";
 n["交款人"]=Convert.ToString(row.get_Item("缴款人"));
 n["班级"]=Convert.ToString(row.get_Item("班级"));
 n.Group =Convert.ToString(row.get_Item("班级"));
}







}
 if (e.Node.Level==1) {
  ListViewColumn lvc3 =li.Columns.Add();
  lvc3.Name ="交款人";
  lvc3.Text = "交款人";
  ListViewColumn lvc1= li.Columns.Add();
 lvc1.Name = "班级";
 lvc1.Text = "班级";
//根据条件添加数据
foreach(DataRow row in SRY.Select("[年级]='"+((CustomTreeNodeProperty)e.Node.ParentNode).Text+"' and [班级]='"+((CustomTreeNodeProperty)e.Node).Text+"'"))
{
  li.Images.AddImage("img","user_green16.png","user_green32.png");
 ListViewRow n=li.Rows.Add();
  n.ImageKey ="img";
 n["交款人"]=Convert.ToString(row.get_Item("缴款人"));
 n["班级"]=Convert.ToString(row.get_Item("班级"));
}

}

}



public static void 正常数量_Click(ControlEventArgs e)
{
DataRow dr;
DataTable dt=Data.DataTables["sj1"];
dr=dt.DataRows[0];
 
if (Convert.ToDouble(dr.get_Item("数量"))!=0)
{
foreach(DataRow row in dt.DataRows)
{
 row.set_Item("数量",dr.get_Item("数量"));
}
}else{
 MessageBox.Show("输入数量");
}
}

public static void TreeView1_NodeClick(TreeViewEventArgs e)
{
Data.Vars.set_Var("temp",((CustomTreeNodeProperty)e.Node).Name);
Data.Tables["软件功能"].Current.set_Item("打开窗口",Data.Vars.get_Var("temp"));
e.Form.Close();

}

public static void 计算金额_Click(ControlEventArgs e)
{
DataTable dt=Data.DataTables["sj1"];
foreach(DataRow row in dt.DataRows)
{
if((Convert.ToDouble(row.get_Item("数量"))==0) || (Convert.ToDouble(row.get_Item("单价"))==0) ){
 MessageBox.Show("输入单价或者数量后再计算金额");return;
}
}

foreach(DataRow row2 in dt.DataRows)
{
row2.set_Item("金额",Convert.ToDouble(row2.get_Item("单价"))*Convert.ToDouble(row2.get_Item("数量")));

}
}

public static void textbox2_EditValueChanged(ControlEventArgs e)
{
 string ls;
 ls=Convert.ToString((object)((dynamic)e.Sender).Value);
if(ls!=""){
  //去掉结尾的逗号
  if(ls.EndsWith(","))
{
ls=ls.Trim(new Char[] {','});
}
         string[] words= ls.Split(new Char[] {','});   
    ((dynamic)e.Form.Controls["textbox2"]).Text="本次将打印票据:"+ words.Length+"张";
       ((dynamic)e.Form.Controls["Label11"]).Visible=true;
       ((dynamic)e.Form.Controls["Label11"]).Text="总共:"+ words.Length+"人";
         
         }
}

public static void textbox1_KeyPress(ControlKeyPressEventArgs e)
{

    if (!string.IsNullOrEmpty(e.KeyChar) && System.Char.IsPunctuation(e.KeyChar[0])) 
    {
     if (e.KeyChar=="，")
         {e.KeyChar=",";}
       else if (e.KeyChar!="," )
       {
       e.Cancel=true ;
       }
     
     }

}

public static void Form_XM(ControlEventArgs e)
{
Data.Forms["维护收费项目"].Open();
}

public static void 清空学生信息_Click(ControlEventArgs e)
{


if( MessageBox.Show("确认清空所有学生信息吗?",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
{
Data.Tables[e.Form.Name+"_table1"].DataTable.DeleteFor("");
MessageBox.Show("当前信息已经被删除",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);

//刷新树
    TreeView Tree1=(TreeView)e.Form.Controls["TreeView1"];
   Tree1.BuildTree("交款人","年级|班级","","年级,班级");
 Tree1.Nodes.Insert("显示所有","显示所有","001.ico",0);
}else{
e.Cancel=true;
} 


}

public static void _syy_Click(ControlEventArgs e)
{
Process exe;
exe=new Process();
exe.File="http://www.vendor.example";
exe.Start();
}

public static void 增加收费明细_MouseEnter(ControlEventArgs e)
{
((dynamic)e.Sender).ForeColor=Color.Blue;
}

public static void 增加收费明细_MouseLeave(ControlEventArgs e)
{
((dynamic)e.Sender).ForeColor=Color.Black;
}

public static void PJ2_Delete(ControlEventArgs e)
{

if (Data.Tables["pj2"].Rows.Count==0)
  {
  MessageBox.Show("无可操作的数据,请点<增加>按钮增加新行","提示",MessageBoxButtons.OK,MessageBoxIcon.Question);return ;
  }

Row r = Data.Tables["pj2"].Current;
if (r !=null)
  {

 if( MessageBox.Show("删除当前分录?","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
   {
   r.Delete();
   }else
   {e.Cancel =true ;}

  }else{
  MessageBox.Show("请选择要删除的分录?","提示",MessageBoxButtons.OK,MessageBoxIcon.Asterisk);}
  Data.DataTables["pj2"].Save ();

}

public static void 展示视图大_CheckedChanged(ControlEventArgs e)
{
if (Convert.ToBoolean((object)((dynamic)e.Sender).Checked)==true)
{
  ListView li=(ListView)e.Form.Controls["ListView1"];
   li.View=View.LargeIcon;
}
}

public static void Form_Funcs(FormEventArgs e)
{
TreeView tr=(TreeView)e.Form.Controls["TreeView1"] ;
tr.BuildTree("软件功能","分组|功能","","sort");
tr.ExpandAll();
if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==false)
{
((dynamic)e.Form.Controls["Label12"]).Text="您当前使用的是试用版本,有部分功能限制,双击查看";
}else {
((dynamic)e.Form.Controls["Label12"]).Text="本软件注册给:"+Data.DataTables["config"].Find("item='dwmc'").get_Item("value");
((dynamic)e.Form.Controls["Button5"]).Enabled=false;

}
}

public static void Label12_DoubleClick(ControlEventArgs e)
{
if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==false){
Data.Forms["未注册限制"].Open();
}}

public static void 全选所有_Click(ControlEventArgs e)
{
ListView li=(ListView)e.Form.Controls["ListView1"];
foreach(ListViewRow row in li.Rows)
{
row.Checked=true;
}
}

public static void 学生信息维护_OpenForm(ControlEventArgs e)
{
Data.Forms["打印参数设置"].Open();
}

public static void Adt_Click(ControlEventArgs e)
{
 DataRow row;
 DataTable dt=Data.DataTables["sj1"];
 row=dt.DataRows[0];
//生成票据号
int jishu=0;
  if(row.get_IsNull("票据号") !=true) 
  {
  
   if (Convert.ToString(row.get_Item("票据号")).Length !=10)
   {
    MessageBox.Show("票据与长度应该为10位:年+月+四位流水号");
    return ;}
  
   foreach (DataRow dr in dt.DataRows)
   {
   dr.set_Item("票据号",Convert.ToDouble(row.get_Item("票据号")) +jishu);
   jishu=jishu+1;
   }
  }else{
  MessageBox.Show("请在第一行输入起始票据号");
}

}

public static void Form_AfterOpen(FormEventArgs e)
{

if(Convert.ToBoolean(Data.Vars.get_Var("reg"))==false)
{
 ((dynamic)e.Form.Controls["Label12"]).Text="本软件尚未注册";
}else
{
((dynamic)e.Form.Controls["Label12"]).Text="本软件注册给:"+Data.DataTables["config"].Find("item='dwmc'").get_Item("value");

}
}

public static void Bin_Selectedtudent_Click(ControlEventArgs e)
{
Data.Forms["选择学生"].Open();
}

public static void _textbox2_Click(ControlEventArgs e)
{
Data.Forms["选择学生"].Open();
}

public static void TopicLink_Click(TopicLinkEventArgs e)
{

//计算月份
int lastday;
DateTime firstday,endday;
lastday=System.DateTime.DaysInMonth(System.DateTime.Today.Year ,System.DateTime.Today.Month );
firstday=new System.DateTime(System.DateTime.Today.Year,System.DateTime.Today.Month,1);
endday=new System.DateTime(System.DateTime.Today.Year,System.DateTime.Today.Month,lastday);
if("rtj"==e.Page.Name ){
    if (e.Link.Name=="fs_R")
    {
      Data.Forms["main_联查_FS"].Open();
    Data.Forms["main_联查_FS"].Text="非税票据开具当日流水统计信息:";
    Data.Tables["main_联查_FS_table1"].Filter="[日期]=#"+System.DateTime.Today.ToShortDateString()  +"#" ;}else if (e.Link.Name=="fszc_R")
    {
      Data.Forms["main_联查_FS"].Open();
    Data.Forms["main_联查_FS"].Text="非税票据开具当日正常开具流水信息:";
      Data.Tables["main_联查_FS_table1"].Filter="[日期]=#"+System.DateTime.Today.ToShortDateString()  +"# and 作废 = false" ;


    }else if (e.Link.Name=="fszf_R"){
      Data.Forms["main_联查_FS"].Open();
    Data.Forms["main_联查_FS"].Text="非税票据开具当日作废开具流水信息:";
     Data.Tables["main_联查_FS_table1"].Filter="[日期]=#"+System.DateTime.Today.ToShortDateString()  +"# and 作废 = true" ;

      }



     else if (e.Link.Name=="zjwl_R")
    {
      Data.Forms["main_联查_wl"].Open();
    Data.Forms["main_联查_wl"].Text="资金往来票据开具当日流水统计信息:";
    Data.Tables["main_联查_wl_table1"].Filter="[日期]=#"+System.DateTime.Today.ToShortDateString()  +"#" ;}else if (e.Link.Name=="wlzc_R")
    {
      Data.Forms["main_联查_WL"].Open();
    Data.Forms["main_联查_WL"].Text="资金往来票据开具当日正常开具流水信息:";
      Data.Tables["main_联查_WL_table1"].Filter="[日期]=#"+System.DateTime.Today.ToShortDateString()  +"# and 作废 = false" ;


    }else if (e.Link.Name=="wlzf_R"){
      Data.Forms["main_联查_WL"].Open();
    Data.Forms["main_联查_WL"].Text="资金往来票据开具当日作废开具流水信息:";
     Data.Tables["main_联查_WL_table1"].Filter="[日期]=#"+System.DateTime.Today.ToShortDateString()  +"# and 作废 = true" ;

      }

}
else if ("ytj"==e.Page.Name ){
 #region


    if (e.Link.Name=="fs_Y")
    {
      Data.Forms["main_联查_FS"].Open();
    Data.Forms["main_联查_FS"].Text="非税票据开具当月流水统计信息:";
    Data.Tables["main_联查_FS_table1"].Filter="[日期]>=#"+firstday.ToShortDateString()+"# and [日期]<=#"+endday.ToShortDateString()+"#" ;}else if (e.Link.Name=="fszc_Y")
    {
      Data.Forms["main_联查_FS"].Open();
    Data.Forms["main_联查_FS"].Text="非税票据开具当月正常开具流水信息:";
      Data.Tables["main_联查_FS_table1"].Filter="[日期]>=#"+firstday.ToShortDateString()+"# and [日期]<=#"+endday.ToShortDateString()+"# and 作废 = false" ;


    }else if (e.Link.Name=="fszf_Y"){
      Data.Forms["main_联查_FS"].Open();
    Data.Forms["main_联查_FS"].Text="非税票据开具当月作废开具流水信息:";
     Data.Tables["main_联查_FS_table1"].Filter="[日期]>=#"+firstday.ToShortDateString()+"# and [日期]<=#"+endday.ToShortDateString()+"# and 作废 = true" ;

      }



     else if (e.Link.Name=="zjwl_Y")
    {
      Data.Forms["main_联查_wl"].Open();
    Data.Forms["main_联查_wl"].Text="资金往来票据开具当月流水统计信息:";
    Data.Tables["main_联查_wl_table1"].Filter="[日期]>=#"+firstday.ToShortDateString()+"# and [日期]<=#"+endday.ToShortDateString()+"#" ;}else if (e.Link.Name=="wlzc_Y")
    {
      Data.Forms["main_联查_WL"].Open();
    Data.Forms["main_联查_WL"].Text="资金往来票据开具当月正常开具流水信息:";
      Data.Tables["main_联查_WL_table1"].Filter="[日期]>=#"+firstday.ToShortDateString()+"# and [日期]<=#"+endday.ToShortDateString()+"# and 作废 = false" ;


    }else if (e.Link.Name=="wlzf_Y"){
      Data.Forms["main_联查_WL"].Open();
    Data.Forms["main_联查_WL"].Text="资金往来票据开具当月作废开具流水信息:";
     Data.Tables["main_联查_WL_table1"].Filter="[日期]>=#"+firstday.ToShortDateString()+"# and [日期]<=#"+endday.ToShortDateString()+"# and 作废 = true" ;

      }
      

      #endregion
}
}

public static void 注册_Click(ControlEventArgs e)
{
if(Convert.ToString((object)((dynamic)e.Form.Controls["sid"]).Value)=="")
{
MessageBox.Show("请输入注册码",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
}else if (Convert.ToString((object)((dynamic)e.Form.Controls["tb_dwmc"]).Value)=="")
{

MessageBox.Show("单位名称为空,请输入单位名称后再保存,一经注册单位名称不允许修改",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);


}else{
      DataRow dr;
    dr=Data.DataTables["config"].Find("item = 'DWMC'");
    dr.set_Item("value",(object)((dynamic)e.Form.Controls["tb_dwmc"]).Value);
    
    dr=Data.DataTables["config"].Find("item = 'ZCM'");
    dr.set_Item("value",(object)((dynamic)e.Form.Controls["sid"]).Value);
    
    Data.DataTables["config"].Save();
    e.Form.Close();
    MessageBox.Show("请重新登陆本系统判断注册码是否有效",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
   Syscmd.Project.Exit(true);
}

}

#region



public static void 信息表3_Delete(ControlEventArgs e)
{

   if ( MessageBox.Show("确认删除当前行吗?",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes )
   {

  Row r;
  r=Data.Tables[e.Form.Name+"_table1"].Current;
   if (r!=null)
{
   r.Delete();
   }
   }else {
     e.Cancel=true;
   }

}

public static void 按连单打印_Click(ControlEventArgs e)
{
//删除单据
DataTable tab3=Data.DataTables["sj1"];

if(MessageBox.Show("将清空列表?","询问",MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
{
 tab3.DeleteFor("");
 tab3.Save();
 }
}

public static void 展开帐号2_Loaded(ControlEventArgs e)
{



DataRow Firstrow;
DataTable tab3=Data.DataTables["sj1"];
Firstrow=tab3.DataRows[0];

 

if (Firstrow!=null)
{
foreach(DataRow dr in tab3.DataRows)
{
dr.set_Item("备注",Firstrow.get_Item("备注"));
}
}



}

public static void 预览收据_Click(ControlEventArgs e)
{
Row r;
PrintDoc doc=new PrintDoc();
C1.C1Preview.RenderTable rt=new C1.C1Preview.RenderTable();
C1.C1Preview.RenderText title=new C1.C1Preview.RenderText();
C1.C1Preview.RenderText name=new C1.C1Preview.RenderText();
r=Data.Tables["sj1"].Current;
title.Text="学生收费收据";
title.Style.FontBold=true;
title.Style.FontSize=16f;
title.Style.TextAlignHorz=C1.C1Preview.AlignHorzEnum.Center;
title.Style.Spacing.Bottom=(C1.C1Preview.Unit)3;
doc.Body.Children.Add(title);
name.Text="学生姓名:"+r.get_Item("学生姓名");
name.Style.FontSize=12f;
name.Style.TextAlignHorz=C1.C1Preview.AlignHorzEnum.Left;
name.Style.Spacing.Bottom=(C1.C1Preview.Unit)0;
doc.Body.Children.Add(name);
rt.Rows.Count=4;
rt.Cols.Count=4;
rt.Height=(C1.C1Preview.Unit)25;
rt.Cols[0].Width=(C1.C1Preview.Unit)24;
rt.Cols[1].Width=(C1.C1Preview.Unit)24;
rt.Cols[2].Width=(C1.C1Preview.Unit)24;
rt.Cols[3].Width=(C1.C1Preview.Unit)30;
rt.Cols[4].Width=(C1.C1Preview.Unit)40;
rt.CellStyle.Spacing.All=(C1.C1Preview.Unit)1;
rt.Style.GridLines.All=new C1.C1Preview.LineDef();
rt.Style.TextAlignVert=C1.C1Preview.AlignVertEnum.Center;
rt.Style.TextAlignVert=C1.C1Preview.AlignVertEnum.Top;
rt.Cells[0,0].Text="收费项目";
rt.Cells[1,0].Text=Convert.ToString(r.get_Item("收费项目"));
rt.Cells[0,1].Text="数量";
rt.Cells[1,1].Text=Convert.ToString(r.get_Item("数量"));
rt.Cells[0,2].Text="单价";
rt.Cells[1,2].Text=Convert.ToString(r.get_Item("单价"));
rt.Cells[0,3].Text="金额";
rt.Cells[1,3].Text=Convert.ToString(r.get_Item("金额"));
rt.Cells[0,4].Text="备注";
rt.Cells[1,4].Text=Convert.ToString(r.get_Item("备注"));
doc.Body.Children.Add(rt);
doc.Preview();
}

public static void 收费票据_Close(ControlEventArgs e)
{
e.Form.Close();
}

public static void 统一收费项目_Click(ControlEventArgs e)
{
DataRow Firstrow;
DataTable tab3=Data.DataTables["sj1"];
Firstrow=tab3.DataRows[0];

if (Firstrow!=null)
{
foreach(DataRow dr in tab3.DataRows)
{
dr.set_Item("收费项目",Firstrow.get_Item("收费项目"));
}
}
}

public static void 保存打印参数_Click(ControlEventArgs e)
{
DataTable conf;
ComboBox cob;
foreach (DataRow dr in Data.DataTables["print_conf"].Select("F_num like '01%'"))
{
dr.set_Item("F_X",(object)((dynamic)e.Form.Controls[Convert.ToString(dr.get_Item("F_num"))+"X"]).Value);
dr.set_Item("F_Y",(object)((dynamic)e.Form.Controls[Convert.ToString(dr.get_Item("F_num"))+"Y"]).Value);
}
MessageBox.Show("打印参数更新成功!","提示",MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
cob=(ComboBox)e.Form.Controls["ComboBox1"];
conf=Data.DataTables["config"];
if (cob.Value!=null)
{
conf.Find("item='print1'").set_Item("value",cob.Value);
}
Data.DataTables["print_conf"].Save();
e.Form.Close();
}

public static void 打印收据_Click(ControlEventArgs e)
{
Foxtable.XLS.Book book=new Foxtable.XLS.Book(Data.ProjectPath+"Attachments\\交费收据.xls");
string file=Data.ProjectPath+"Reports\\交费收据.Xls";
book.Build();
book.Save(file);
Process exe=new Process();
exe.File=file;
exe.Verb="Print";
exe.Start();
}

public static void 增加收据行_Click(ControlEventArgs e)
{
Data.Tables["sj1"].AddNew();
}

public static void 收费票据_AfterClose(FormEventArgs e)
{
Data.DataTables["pj1"].Save();
}

public static void 续接票据号_Click(ControlEventArgs e)
{
if ((object)((dynamic)e.Form.Controls["TextBox3"]).Value==null)
{
MessageBox.Show("系统无法取得上次打印的最大票据号,打印完本次票据,最大票据号会自动记录");
}else if (Data.Tables["sj1"].Rows.Count!=0)
{
Data.Tables["sj1"].Rows[0].set_Item("票据号",Microsoft.VisualBasic.Conversion.Val((object)((dynamic)e.Form.Controls["TextBox3"]).Text)+1);
}else{
MessageBox.Show("将先增加要打印的内容再设置票据号");
}
}

public static void 打开收费票据_Click(ControlEventArgs e)
{
Data.Forms["收费票据"].Open();
}

public static void TreeView_23_NodeClick(TreeViewEventArgs e)
{

Table tab3=Data.Tables[e.Form.Name+"_Table1"];

if (((CustomTreeNodeProperty)e.Node).Name =="显示所有")
{
tab3.Filter="";

}else if (e.Node.Level ==0)
{
 
    tab3.Filter="年级 ='"+((CustomTreeNodeProperty)e.Node).Text+"'";


}
else if (e.Node.Level ==1)
{
 tab3.Filter="[班级] ='"+((CustomTreeNodeProperty)e.Node).Text+"' and [年级] ='"+((CustomTreeNodeProperty)e.Node.ParentNode).Text+"'";

}
}

public static void 删除收据行_Click(ControlEventArgs e)
{
Table tab3=Data.Tables["sj1"];
if (tab3.Current!=null && MessageBox.Show("删除当前行?","询问",MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
{
tab3.Current.Delete();
tab3.DataTable.Save();
}
}

public static void 导入学生_Click(ControlEventArgs e)
{
if (MessageBox.Show("是否已经将学生的信息复制到模板?选择<是>将进行导入操作,选择<否>将退出当前功能",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.YesNo,MessageBoxIcon.Question)==DialogResult.Yes)
{
Merger mg=new Merger();
mg.SourcePath=Data.ProjectPath+"Attachments\\交款人.xls";
mg.SourceTableName="jkrwh$";
mg.DataTableName="交款人";
mg.Format="excel";
mg.Merge();
//刷新树
TreeView Tree1=(TreeView)e.Form.Controls["TreeView1"];
Tree1.BuildTree("交款人","年级|班级","","年级,班级");
Tree1.Nodes.Insert("显示所有","显示所有","001.ico",0);
MessageBox.Show("数据导入完成!");
}else{
e.Cancel=true;
}
}

public static void GridView_Initialized(FormEventArgs e)
{
TabControl Tab=(TabControl)e.Form.Controls["TabControl1"];
((C1.Win.C1Command.C1DockingTab)Tab.BaseControl).VisualStyle= C1.Win.C1Command.VisualStyle.Office2010Blue;
TreeView Tree=(TreeView)e.Form.Controls["TreeView1"];
Tree.BuildTree("交款人","年级|班级","","年级,班级");
Tree.Nodes.Insert("显示所有","显示所有","001.ico",0);
 if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==false)
  {
 ((dynamic)e.Form.Controls["Button5"]).Enabled=false;
 ((dynamic)e.Form.Controls["Button7"]).Enabled=false;

   }
   
   //将最后1列自动延伸
  Data.Tables[e.Form.Name+"_table1"].ExtendLastCol =true;

}

public static void GridView_1_FormClosing(FormEventArgs e)
{
foreach (Row r in Data.Tables[e.Form.Name+"_table1"].Rows)
{
   if (r.DataRow.RowState!=DataRowState.Unchanged){
   MessageBox.Show("请先<保存>数据后再退出!",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
   e.Cancel=true;return ;}
}

}

public static void GridView_1_Close(ControlEventArgs e)
{
e.Form.Close();
}

public static void Form_TreeView_NodeClick(TreeViewEventArgs e)
{
if (e.Node.Level==0)
{
e.Cancel=true;
}else 
{
DataRow dr=e.Node.DataRow;
if (((CustomTreeNodeProperty)e.Node).Name =="收据打印模板设置")
{
 if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==true)
 {
Syscmd.Project.OpenExcelTemplate();
}else{
MessageBox.Show("未注册版本不能编辑模板","提示",MessageBoxButtons.OK,MessageBoxIcon.Exclamation);
}
}else if (((CustomTreeNodeProperty)e.Node).Name =="软件注册")
{
if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==true)
 {
e.Cancel=true;
}else{
Data.Forms[Convert.ToString(dr.get_Item("打开窗口"))].Open();
}
}else{

Data.Forms[Convert.ToString(dr.get_Item("打开窗口"))].Open();}
}
}

public static void Button8_Click(ControlEventArgs e)
{
Process exe;
exe=new Process();
exe.File=Data.ProjectPath+"Attachments\\交款人.xls";
exe.Start();
}

public static void 多个学生添加收据_Click(ControlEventArgs e)
{

int cot=0;
ListView li=(ListView)e.Form.Controls["ListView1"];
TreeView tr=(TreeView)e.Form.Controls["TreeView1"];

foreach(ListViewRow lvr in li.Rows)
{
if (lvr.Checked ==true){
cot=cot +1;}}

if (cot==0) {
MessageBox.Show("未选择交款人,请重新选择!",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
}else if (Convert.ToBoolean(Data.Vars.get_Var("reg"))==false && cot>3)
{
MessageBox.Show("软件未注册最多只能选择三个学生!","提示",MessageBoxButtons.OK,MessageBoxIcon.Exclamation);
}else if (cot>=100)
{
MessageBox.Show("为保证系统的稳定性,选择的人数不得超过100人!",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);

}else{

string temstr=null;
if (tr.SelectedNode.Level==0){
temstr="" ;
foreach(ListViewRow lvr in li.CheckedRows)
{
temstr=temstr+lvr["交款人"]+"," ;
}
MessageBox.Show("选择了"+cot+"个交款人:\r\n"+temstr,Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
}else if (tr.SelectedNode.Level==1)
{
temstr="" ;
foreach(ListViewRow lvr in li.CheckedRows)
{
temstr=temstr+lvr["交款人"]+"," ;
}
MessageBox.Show("选择了"+cot+"个交款人:\r\n"+temstr,Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
}
Data.Tables["pj1"].Rows[0].set_Item("姓名",temstr);
e.Form.Close();
}
}

public static void Form_DayinCs(FormEventArgs e)
{
DataRow dr;
foreach (DataRow row in Data.DataTables["print_conf"].Select("F_num like '01%'"))
{

((dynamic)e.Form.Controls[Convert.ToString(row.get_Item("F_num"))+"X"]).Value =row.get_Item("F_X");

((dynamic)e.Form.Controls[Convert.ToString(row.get_Item("F_num"))+"Y"]).Value=row.get_Item("F_Y");

}
 dr=Data.DataTables["config"].Find("item='print1'");
 if (dr!=null)
{
 ((dynamic)e.Form.Controls["ComboBox1"]).Value=dr.get_Item("value");
 }


}

public static void 退出_Click(ControlEventArgs e)
{
foreach (Row r in Data.Tables[e.Form.Name+"_table1"].Rows)
{
   if (r.DataRow.RowState!=DataRowState.Unchanged){
   MessageBox.Show("请先<保存>数据后再退出!",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
   return ;}
}
e.Form.Close();
}

public static void 生成收据_Click(ControlEventArgs e)
{
DataTable dt;
string ls=Convert.ToString((object)((dynamic)e.Form.Controls["TextBox1"]).Text);
dt=Data.DataTables["sj1"];
if(ls!=""){
 dt.DeleteFor("");
  //去掉结尾的逗号
  if(ls.EndsWith(","))
{
ls=ls.Trim(new Char[] {','});
}
         string[] words= ls.Split(new Char[] {','});
 if (MessageBox.Show("系统将生成:"+words.Length+"条学生信息","提示",MessageBoxButtons.YesNo,MessageBoxIcon.Asterisk)==DialogResult.Yes)
 {
  dt.AddNew(words.Length);
  for (int i=0;i<=dt.DataRows.Count-1;i++)
  {
   dt.DataRows[i].set_Item("学生姓名",words[i]);
  }
 }
}else{
MessageBox.Show("请选择学生后再执行此功能");
}
}

public static void 查找学生_Click(ControlEventArgs e)
{
Table tab3;
TextBox txt=(TextBox)e.Form.Controls["TextBox1"];
tab3=Data.Tables[e.Form.Name+"_table1"];
if (Convert.ToString(txt.Value)=="")
{
MessageBox.Show("请输入要查找的学生姓名",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
}else{
 int index=tab3.FindRow("缴款人 like '%"+Convert.ToString(txt.Value).Replace("'","''")+"%'",tab3.Position+1,true);
 if (index>=0)
 {
 tab3.Position=index;
 }else{
 MessageBox.Show("未找到匹配的结果",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
 }
}
}

public static void 表格_AfterLoad(FormEventArgs e)
{
((C1.Win.C1FlexGrid.C1FlexGridBase)Data.Tables[e.Form.Name+"_table1"].Grid).ExtendLastCol=true;
}

public static void TreeView_Xuesheng_Refresh(ControlEventArgs e)
{
TreeView tr=(TreeView)e.Form.Controls["TreeView1"];

tr.BuildTree("交款人","年级|班级","","年级,班级");
tr.Nodes.Insert("显示所有","显示所有","001.ico",0);
}

public static void 学生表4_New(ControlEventArgs e)
{
foreach(Row r in Data.Tables[e.Form.Name+"_table1"].Rows)
{
   if (r.get_IsNull("年级") || r.get_IsNull("班级"))
   {
    MessageBox.Show("请选择学生所属组",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Question);
   return ;}
   if (r.get_IsNull("缴款人"))
   {
     MessageBox.Show("请输入姓名",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Question);
     return ;}

}
Data.Tables[e.Form.Name+"_table1"].DataTable.Save();
MessageBox.Show("保存成功",Convert.ToString(Data.Vars.get_Var("rjmc")),MessageBoxButtons.OK,MessageBoxIcon.Asterisk);
}
#endregion
}
