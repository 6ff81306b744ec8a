Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports TalveRex

Public Class FormTests
    ' Puts TalveRex's client-script helpers on the controls of a page, as its Load does.
    Public Shared Function Helpers(ByVal page As TestPage) As String
        ' The scripts refer to controls by the names asserted below, so these IDs and the Part
        ' container decide every expected string.
        Dim bar As New TextBox(), box As New TextBox(), name As New TextBox(), save As New Button()
        Dim barText As New Literal(), boxText As New Literal()
        bar.ID = "Bar"
        box.ID = "Box"
        name.ID = "Name"
        save.ID = "Save"
        ' The counted boxes sit in a naming container, as on a master page's content page.
        Dim part As New UserControl()
        part.ID = "Part"
        For Each control As Control In New Control() {bar, barText, box, boxText}
            part.Controls.Add(control)
        Next
        For Each control As Control In New Control() {part, name, save}
            page.Form.Controls.Add(control)
        Next
        Dim validator As New FormValidator()
        ' The last argument picks the counter: 0 gives the textCounter progress bars and 1 gives
        ' the remaining-length box, as the two expectations show.
        validator.AstrictTextArea(page, bar, barText, 100, 0)
        validator.AstrictTextArea(page, box, boxText, 50, 1)
        ' handleEnter puts the same onkeypress on a text box and on a button alike.
        validator.handleEnter(page, name)
        validator.handleEnter(page, save)
        ' The scroll text goes into a page script as a literal string, together with code that
        ' writes it into the ds_scrollb field.
        validator.ButtonText("欢迎光临", save, page)
        ' The arguments 10 and 20 appear as top=10px and left=20px, followed by width 400 and
        ' height 300.
        FromFormat.OpenPopUp(save, "Help.aspx", "help", 10, 20, 400, 300)
        ' Returning Nothing makes TestPage render the whole page, which the tests then search.
        Return Nothing
    End Function

    ''' <summary>
    ''' Joins three renderings with "|", and the test splits on that character, so the label and the
    ''' fragment must not contain it.
    ''' </summary>
    Public Shared Function Rendered() As String
        Dim label As New Label()
        label.Text = "标签"
        Dim part As New UserControl()
        part.Controls.Add(New LiteralControl("<b>片段</b>"))
        ' RenderPage takes a path and renders that page as a request would, including the scripts
        ' the helpers put on it.
        Return Render.RenderControl(label) & "|" & Render.RenderControl(part) & "|" & Render.RenderPage("FormTests.Helpers.page")
    End Function

    <Fact>
    Public Sub FormValidatorPutsItsScriptsAndAttributesOnThePage()
        Using site As New Site()
            Dim page = site.Run("FormTests.Helpers.page")
            ' Element names use the UniqueID Part$Bar while id uses the ClientID Part_Bar; the
            ' counter names are built from the UniqueID.
            Assert.Contains("name=""Part$Bar"" id=""Part_Bar"" onKeyDown=""textCounter(this,&#39;progressbar1Part$Bar&#39;,100,&#39;progressbar2Part$Bar&#39;)""", page)
            ' An inline call to textCounter follows the box, so the counter is drawn once when the
            ' page loads.
            Assert.Contains("<script>textCounter(document.getElementById(""Part_Bar""),""progressbar1Part$Bar"",100,""progressbar2Part$Bar"")</script>", page)
            Assert.Contains("function textCounter(field,counter,maxlimit,linecounter) {", page)
            ' Only the four-argument textCounter may be emitted, not the three-argument one.
            Assert.DoesNotContain("function textCounter(field, countfield, maxlimit)", page)
            ' The quotes inside the attribute are encoded as &quot; because the script sits inside
            ' a double-quoted attribute.
            Assert.Contains("name=""Part$Box"" id=""Part_Box"" onKeyDown=""textCounter(document.getElementById(&quot;Part_Box&quot;),document.getElementById(&quot;remLenPart$Box&quot;),50);""", page)
            Assert.Contains("共可输入50字，还剩 <input readonly type=""text"" name=""remLenPart$Box"" id=""remLenPart$Box"" size=""3"" maxlength=""3"" value=""50"" class=""editbox1"">字。", page)
            Assert.Contains("name=""Name"" id=""Name"" onkeypress=""return handleEnter(this, event);""", page)
            Assert.Contains("id=""Save"" onkeypress=""return handleEnter(this, event);""", page)
            Assert.Contains("function handleEnter (field, event) {", page)
            Assert.Contains("var DS_ScrollText=""欢迎光临"";", page)
            Assert.Contains("document.getElementsByName(""ds_scrollb"")[0].value=", page)
        End Using
    End Sub

    <Fact>
    Public Sub OpenPopUpOpensTheWindowAndCancelsTheClick()
        Using site As New Site()
            ' &#39; is the encoded apostrophe, and value is empty because the button has no text;
            ' the closing return false keeps the click from posting the form after the window
            ' opens.
            Assert.Contains("name=""Save"" value="""" onclick=""window.open(&#39;Help.aspx&#39;,&#39;help&#39;,&#39;left=20px,top=10px,width=400px,height=300px,left=&#39;+((screen.width -400) / 2)+&#39;,&#39;);return false;""", site.Run("FormTests.Helpers.page"))
        End Using
    End Sub

    <Fact>
    Public Sub RenderGivesTheHtmlOfControlsAndPages()
        Using site As New Site()
            Dim rendered = site.Run("FormTests.Rendered").Split("|"c)
            ' A Label renders as a span, and a user control renders only its children.
            Assert.Equal("<span>标签</span>", rendered(0))
            Assert.Equal("<b>片段</b>", rendered(1))
            ' The page's form posts back to its own path.
            Assert.StartsWith("<form method=""post"" action=""/FormTests.Helpers.page""", rendered(2))
            Assert.Contains("var DS_ScrollText=""欢迎光临"";", rendered(2))
        End Using
    End Sub
End Class
