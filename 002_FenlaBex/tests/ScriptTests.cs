/*
 * Checks the HTML that the served test page produces. The validator, keyboard, counter, keyword,
 * photo-picker and search helpers must leave their attributes and script blocks in the page, and
 * the tooltips must produce their onmouseover code and a single script include.
 */
using Xunit;

// site/Scripts.aspx calls the client-script helpers on its controls; WebHost serves it.
public class ScriptTests
{
    /// <summary>
    /// Being static, it is fetched once when the class is first used, and both tests read the same
    /// page text.
    /// </summary>
    private static readonly string Html = Fetch();

    private static string Fetch()
    {
        // The site is disposed as soon as the page is read, which stops the host and deletes its
        // folder.
        using (Site site = new Site(Site.RepoPath("002_FenlaBex/tests/site")))
            return site.Get("/Scripts.aspx");
    }

    [Fact]
    public void FormValidatorPutsItsScriptsAndAttributesOnThePage()
    {
        Assert.Contains("name=\"Mail\" id=\"Mail\" dataType=\"Email\" require=\"true\" msg=\"邮件地址不对\" onkeypress=\"return handleEnter(this, event);\"", Html);
        Assert.Contains("dataType=\"Range\" require=\"false\" msg=\"年龄不对\" operator=\"GreaterThan\" min=\"1\" max=\"120\"", Html);
        Assert.Contains("Validator v1.05", Html);
        Assert.Contains("Date : \"this.IsDate(value, getAttribute('format'))\"", Html);
        Assert.Contains("year =  (m[2] && m[2].length == 4) ? m[2]", Html);
        // Attributes set on server controls reach the page with quotes encoded as &#39;, while the
        // literal HTML of the next button keeps plain quotes.
        Assert.Contains("value=\"Save\" onclick=\"return Validator.Validate(document.getElementById(&#39;Form1&#39;),3);\" id=\"Save\" onkeypress=\"return handleEnter(this, event);\"", Html);
        Assert.Contains("name=\"Go\" id=\"Go\" onClick=\"return Validator.Validate(document.getElementById(&#39;Form2&#39;),2);\"", Html);
        Assert.Contains("function handleEnter (field, event)", Html);
        // The first helper's script block must come before anything else in the output.
        Assert.StartsWith("<SCRIPT LANGUAGE=\"JavaScript\">", Html);
        Assert.Contains("<a onclick=\"curEditName='Form1.Pass';showkeyboard('Form1.Pass')\" style={cursor:hand;}><font color=\"red\">使用软键盘</font></a>", Html);
        Assert.Contains("onKeyUp=\"textCounter(this,&#39;progressbar1Memo&#39;,200,&#39;progressbar2Memo&#39;)\"", Html);
        Assert.Contains("function textCounter(field,counter,maxlimit,linecounter)", Html);
        Assert.Contains("【<font color='green' onclick=\"addKeyList(document.getElementById('Key'),'散文')\" style=\"cursor:hand;\">散文</font>】", Html);
        Assert.Contains("window.open('Keys.aspx', 'AuthorList'", Html);
        Assert.Contains("function addKeyList(KeyList,obj)", Html);
        Assert.Contains("onclick='del(0)' value='删除全部'", Html);
        Assert.Contains("<input type='button' name='photoselect' value='选图' onclick='SelectPhotoListBox()'>", Html);
        Assert.Contains("onclick=\"SelectPhotoTextBox(document.getElementById('Photo'),'Photos.aspx','400','300','yes')\"", Html);
        Assert.Contains("function SelectDataGridItemClickColor(objThis)", Html);
        Assert.Contains("value=\"搜索\" id=\"Search\" onclick=\"javascript:location.href='Find.aspx?Key=' + escape(document.getElementById('Key').value) + '&Mail=' + escape(document.getElementById('Mail').value) + ''\" class=\"btn\" />", Html);
        Assert.Contains("onclick=\"Form1.method=&#39;GET&#39;;Form1.target=&#39;_blank&#39;;Form1.action=&#39;Find.aspx&#39;;", Html);
        Assert.Contains("__doPostBack('Save','')", Html);
        Assert.Contains("onKeyDown=\"ctlent()\"", Html);
        Assert.Contains("length=\"500\"", Html);
        Assert.Contains("function setMaxLength(object,length)", Html);
    }

    [Fact]
    public void ToolTipsSetTheMouseOverAndTheScriptOnce()
    {
        // A quote inside the tip text arrives backslash-escaped within escape(...). The whole
        // attribute value is then HTML-encoded.
        Assert.Contains("<span id=\"Tip1\" onmouseover=\"this.T_WIDTH=250;return escape(&#39;提示|\\&#39;一|\\&#39;&#39;)\">", Html);
        // Each option set on the tip becomes a this.T_ assignment, in this order, ahead of the
        // escape call.
        Assert.Contains("<span id=\"Tip2\" onmouseover=\"this.T_STATIC=true;this.T_STICKY=true;this.T_TEMP=5;this.T_ABOVE=true;this.T_BGCOLOR=&#39;#ff0&#39;;this.T_OPACITY=60;return escape(&#39;第二&#39;)\">", Html);
        Assert.Contains("<script language=\"JavaScript\" type=\"text/javascript\" src=\"js/tooltips.js\"></script>", Html);
        // The include is checked for tooltips.js, and the other script name must not appear.
        Assert.DoesNotContain("js/tips.js", Html);
    }
}
