<%@ Page Language="C#" %>
<%@ Import Namespace="FenlaBex" %>
<%@ Import Namespace="FenlaBex.JavaScript" %>
<script runat="server">
// Calls the client-script helpers of FenlaBex as a page of a site does.
void Page_Load(object sender, EventArgs e)
{
    FormValidator v = new FormValidator();
    v.Validator(this, Mail, FormValidator.dataType.Email, true, "邮件地址不对", "", "", "", FormValidator.Operator.No, "", "");
    v.Validator(this, Age, FormValidator.dataType.Range, false, "年龄不对", "", "", "", FormValidator.Operator.GreaterThan, "1", "120");
    v.ValidatorButton(this, Save, 3);
    v.ValidatorButton(this, Go, 7, "Form2");
    v.handleEnter(this, Mail);
    v.handleEnter(this, Save);
    v.SoftKeyset(this, Pass, SoftKey, "red");
    v.AstrictTextArea(this, Memo, Counter, 200, 0);
    v.addKeyListFather(this, Key, KeyList, "小说,散文", "Keys.aspx", "");
    v.addKeyListSon(this, Key, KeySon, "Key");
    v.PhotoUrlListBox(this, Photos, PhotoList, "Photos.aspx", "选图");
    v.SelectPhotoTextBox(this, Photo, PhotoText, "Photos.aspx", "选择", "400", "300", true, "btn");
    v.SelectDataGridItemClickColor(this, "#ffffff", "#eeeeee", "#cccccc");
    v.SearchButtonFormSubmit(Search, "", "Find.aspx", "Key,Mail", "btn");
    v.SearchButtonFormSubmit(Find, FormValidator.Method.GET, "", "_blank", "Find.aspx");
    v.Ctrl_Enter(this, Memo, Save);
    v.MaxLength(this, Memo, 500);

    ToolTip t = new ToolTip();
    t.Title = "提示\"一\"";
    t.T_Width = 250;
    t.Tooltips(this, Tip1);
    t.Tooltips(this, Tip2, "第二", "js/tips.js", 300, true, true, 5, true, "#ff0", 60);
}
</script>
<html><body><form id="Form1" runat="server">
<asp:TextBox id="Mail" runat="server"/><asp:TextBox id="Age" runat="server"/><asp:TextBox id="Pass" runat="server"/>
<asp:TextBox id="Memo" TextMode="MultiLine" runat="server"/><asp:TextBox id="Key" runat="server"/><asp:TextBox id="Photo" runat="server"/>
<asp:ListBox id="Photos" runat="server"/><asp:Button id="Save" Text="Save" runat="server"/><asp:ImageButton id="Go" runat="server"/>
<asp:Button id="Find" Text="Find" runat="server"/><asp:Label id="Tip1" Text="tip" runat="server"/><asp:Label id="Tip2" Text="tip" runat="server"/>
<asp:Literal id="SoftKey" runat="server"/><asp:Literal id="Counter" runat="server"/><asp:Literal id="KeyList" runat="server"/>
<asp:Literal id="KeySon" runat="server"/><asp:Literal id="PhotoList" runat="server"/><asp:Literal id="PhotoText" runat="server"/>
<asp:Literal id="Search" runat="server"/>
</form></body></html>
