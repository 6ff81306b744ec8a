' Builds client-side JavaScript for ASP.NET Web Forms pages and wires it to controls. It offers a
' text length limiter with either a progress bar or a remaining-count box, an Enter key that moves
' focus to the next form element, and a scrolling button caption. Each method composes a script
' string and registers it on the Page under a fixed key, so repeated calls for several controls
' share one block. It then sets event attributes on the control that call the script's functions.
' Generated element ids embed the TextBox's UniqueID so several limited boxes on one page keep
' separate counters.
Imports System.Text
Public Class FormValidator

    ''' <summary>
    ''' Caps the TextBox at StrLength characters on the client and writes the counter markup into
    ''' Literal. Type 0 selects a coloured progress bar plus a text line, and any other value
    ''' selects a read-only remaining-count box. Text beyond the limit is cut with substring on each
    ''' key event.
    ''' </summary>
    Public Sub AstrictTextArea(ByVal Page As System.Web.UI.Page, ByVal TextBox As System.Web.UI.WebControls.TextBox, ByVal Literal As System.Web.UI.WebControls.Literal, ByVal StrLength As Integer, ByVal Type As Integer)
        ' Both modes register under the same key "AstrictTextArea". Whichever mode registers first
        ' supplies textCounter for the whole page, and the two versions take different arguments.
        If Type = 0 Then
            Dim strScript As StringBuilder = New StringBuilder
            strScript.Append("<script type=""text/JavaScript"">" & vbCrLf)
            strScript.Append("" & vbCrLf)
            strScript.Append("" & vbCrLf)
            strScript.Append("//more javascript from http://www.scripts.example" & vbCrLf)
            strScript.Append("" & vbCrLf)
            strScript.Append("function textCounter(field,counter,maxlimit,linecounter) {" & vbCrLf)
            strScript.Append("	// text width//" & vbCrLf)
            strScript.Append("	var fieldWidth =  parseInt(field.offsetWidth);" & vbCrLf)
            strScript.Append("	var charcnt = field.value.length;        " & vbCrLf)
            strScript.Append("" & vbCrLf)
            strScript.Append("	// trim the extra text" & vbCrLf)
            strScript.Append("	if (charcnt > maxlimit) { " & vbCrLf)
            strScript.Append("		field.value = field.value.substring(0, maxlimit);" & vbCrLf)
            strScript.Append("	}" & vbCrLf)
            strScript.Append("" & vbCrLf)
            strScript.Append("	else { " & vbCrLf)
            strScript.Append("	// progress bar percentage" & vbCrLf)
            ' Percentage of the limit used. For example, with maxlimit 200 and 50 characters
            ' typed, 100 - (150*100)/200 gives 25, so the bar is set to a quarter of the field's
            ' pixel width.
            strScript.Append("	var percentage = parseInt(100 - (( maxlimit - charcnt) * 100)/maxlimit) ;" & vbCrLf)
            strScript.Append("	document.getElementById(counter).style.width =  parseInt((fieldWidth*percentage)/100)+""px"";" & vbCrLf)
            strScript.Append("	//document.getElementById(counter).innerHTML=""使用比: ""+percentage+""% 已输入""+charcnt+""个字，总共可以输入""+maxlimit+""个字""" & vbCrLf)
            strScript.Append("	document.getElementById(linecounter).style.width =  parseInt(field.offsetWidth)+""px"";" & vbCrLf)
            strScript.Append("	document.getElementById(linecounter).innerHTML=""使用比: ""+percentage+""% 已输入 ""+charcnt+"" / ""+maxlimit+"" 个字""" & vbCrLf)
            strScript.Append("	// color correction on style from CCFFF -> CC0000" & vbCrLf)
            strScript.Append("	setcolor(document.getElementById(counter),percentage,""background-color"");" & vbCrLf)
            strScript.Append("	}" & vbCrLf)
            strScript.Append("}" & vbCrLf)
            strScript.Append("" & vbCrLf)
            strScript.Append("function setcolor(obj,percentage,prop){" & vbCrLf)
            ' Green and blue fall as usage rises. At 25% the colour is rgb(80%,75%,75%), and at
            ' 100% it is rgb(80%,0%,0%).
            strScript.Append("	obj.style[prop] = ""rgb(80%,""+(100-percentage)+""%,""+(100-percentage)+""%)"";" & vbCrLf)
            strScript.Append("}" & vbCrLf)
            strScript.Append("" & vbCrLf)
            strScript.Append("			</script>" & vbCrLf)
            ' The check keeps a second limited box on the same page from adding a duplicate script
            ' block.
            If Page.IsClientScriptBlockRegistered("AstrictTextArea") = False Then
                Page.RegisterClientScriptBlock("AstrictTextArea", strScript.ToString)
            End If

            ' The same call is bound to key down, key up and focus so the bar updates while typing
            ' and when the box is entered.
            TextBox.Attributes("onKeyDown") = "textCounter(this,'progressbar1" & TextBox.UniqueID & "'," & StrLength.ToString() & ",'progressbar2" & TextBox.UniqueID & "')"
            TextBox.Attributes("onKeyUp") = "textCounter(this,'progressbar1" & TextBox.UniqueID & "'," & StrLength.ToString() & ",'progressbar2" & TextBox.UniqueID & "')"
            TextBox.Attributes("onFocus") = "textCounter(this,'progressbar1" & TextBox.UniqueID & "'," & StrLength.ToString() & ",'progressbar2" & TextBox.UniqueID & "')"

            ' The first div is the bar whose width the script changes. The second div holds the
            ' usage text.
            Dim str As New StringBuilder
            str.Append("<div id=""progressbar1" & TextBox.UniqueID & """ style=""PADDING-LEFT:5px;FONT-SIZE:12px;OVERFLOW:hidden;WIDTH:1px;COLOR:white;HEIGHT:14px;BACKGROUND-COLOR:navy""></div>" & vbCrLf)
            str.Append("<div id=""progressbar2" & TextBox.UniqueID & """ style=""PADDING-LEFT:5px;FONT-SIZE:12px;OVERFLOW:hidden;COLOR:white;HEIGHT:14px;BACKGROUND-COLOR:#99cc66""></div>" & vbCrLf)
            ' The inline call runs as soon as the markup loads, so the bar reflects any text
            ' already in the box before the user types. It uses ClientID, while the div ids use
            ' UniqueID.
            str.Append("<script>textCounter(document.getElementById(""" & TextBox.ClientID & """),""progressbar1" & TextBox.UniqueID & """," & StrLength.ToString() & ",""progressbar2" & TextBox.UniqueID & """)</script>" & vbCrLf)
            Literal.Text = str.ToString
        Else

            ' Simpler mode: a read-only input shows how many characters remain.
            Dim strScript As StringBuilder = New StringBuilder
            strScript.Append("		<script language=""JavaScript"">" & vbCrLf)
            strScript.Append("<!-- Begin" & vbCrLf)
            strScript.Append("function textCounter(field, countfield, maxlimit) {" & vbCrLf)
            strScript.Append("if (field.value.length > maxlimit) " & vbCrLf)
            strScript.Append("field.value = field.value.substring(0,maxlimit);" & vbCrLf)
            strScript.Append("else " & vbCrLf)
            ' Remaining characters are the limit minus the current length. For example, a limit of
            ' 100 with 30 characters shows 70.
            strScript.Append("countfield.value = maxlimit - field.value.length;" & vbCrLf)
            strScript.Append("}" & vbCrLf)
            strScript.Append("// End -->" & vbCrLf)
            strScript.Append("		</script>" & vbCrLf)
            If Page.IsClientScriptBlockRegistered("AstrictTextArea") = False Then
                Page.RegisterClientScriptBlock("AstrictTextArea", strScript.ToString)
            End If

            TextBox.Attributes("onKeyDown") = "textCounter(document.getElementById(""" & TextBox.ClientID & """),document.getElementById(""remLen" & TextBox.UniqueID & """)," & StrLength.ToString() & ");"
            TextBox.Attributes("onKeyUp") = "textCounter(document.getElementById(""" & TextBox.ClientID & """),document.getElementById(""remLen" & TextBox.UniqueID & """)," & StrLength.ToString() & ");"

            ' The input starts at StrLength, the count for an empty box. Its id matches the one
            ' looked up in the key handlers above.
            Literal.Text = "共可输入" & StrLength.ToString() & "字，还剩 <input readonly type=""text"" name=""remLen" & TextBox.UniqueID & """ id=""remLen" & TextBox.UniqueID & """ size=""3"" maxlength=""3"" value=""" & StrLength.ToString() & """ class=""editbox1"">字。"

        End If
    End Sub

    ''' <summary>
    ''' Makes Enter in a single-line TextBox move focus to the next element of its form instead of
    ''' submitting it.
    ''' </summary>
    Public Sub handleEnter(ByVal Page As System.Web.UI.Page, ByVal WebControl As System.Web.UI.WebControls.WebControl)
        Try
            ' The implicit conversion throws when the control is not a TextBox, which sends
            ' control to the Catch block.
            Dim TextBox As System.Web.UI.WebControls.TextBox = WebControl

            ' Multi-line boxes are skipped so Enter still inserts a new line there.
            If TextBox.TextMode <> System.Web.UI.WebControls.TextBoxMode.MultiLine Then
                TextBox.Attributes("onkeypress") = "return handleEnter(this, event);"
                Dim jsScript As StringBuilder = New StringBuilder
                jsScript.Append("<script type=""text/javascript"">" & vbCrLf)
                jsScript.Append("               " & vbCrLf)
                jsScript.Append("function handleEnter (field, event) {" & vbCrLf)
                jsScript.Append("		var keyCode = event.keyCode ? event.keyCode : event.which ? event.which : event.charCode;" & vbCrLf)
                jsScript.Append("		if (keyCode == 13) {" & vbCrLf)
                jsScript.Append("			var i;" & vbCrLf)
                jsScript.Append("			for (i = 0; i < field.form.elements.length; i++)" & vbCrLf)
                jsScript.Append("				if (field == field.form.elements[i])" & vbCrLf)
                jsScript.Append("					break;" & vbCrLf)
                ' The modulo wraps focus around the form. For example, with five elements and the
                ' field at index 4, (4+1) % 5 gives 0, so focus goes to the first element.
                jsScript.Append("			i = (i + 1) % field.form.elements.length;" & vbCrLf)
                jsScript.Append("			field.form.elements[i].focus();" & vbCrLf)
                jsScript.Append("			return false;" & vbCrLf)
                jsScript.Append("		} " & vbCrLf)
                jsScript.Append("		else" & vbCrLf)
                jsScript.Append("		return true;" & vbCrLf)
                jsScript.Append("	}      " & vbCrLf)
                jsScript.Append("" & vbCrLf)
                jsScript.Append("</script>" & vbCrLf)

                If Page.IsClientScriptBlockRegistered("handleEnter") = False Then
                    Page.RegisterClientScriptBlock("handleEnter", jsScript.ToString)
                End If


            End If
        Catch
            ' Only the attribute is set on this path, and no script is registered for a control
            ' that is not a TextBox.
            WebControl.Attributes("onkeypress") = "return handleEnter(this, event);"
        End Try

    End Sub

    ''' <summary>
    ''' Registers a script that writes a button into the page and rotates Str through its caption as
    ''' a scrolling marquee.
    ''' </summary>
    Public Sub ButtonText(ByVal Str As String, ByVal Button As System.Web.UI.WebControls.Button, ByVal Page As System.Web.UI.Page)
        Dim strJs As StringBuilder = New StringBuilder
        strJs.Append("<script type=""text/javascript"">" & vbCrLf)
        strJs.Append("<!--" & vbCrLf)
        strJs.Append("//more javascript from http://www.scripts.example" & vbCrLf)
        strJs.Append("var author=""user4821"";" & vbCrLf)
        ' Str goes into a JavaScript string literal without escaping, so a double quote or line
        ' break in it ends the literal.
        strJs.Append("var DS_ScrollText=""" & Str & """;" & vbCrLf)
        ' The timer delay is (5-1)*35, which is 140 ms between scroll steps.
        strJs.Append("var DS_Speed=(5-(1))*35; // Change the last number to change the speed of the scroll" & vbCrLf)
        strJs.Append("document.write(""<form name=\""ds_form\""><input type=\""button\"" name=\""ds_scrollb\"" value=\""\"" onClick=\""javascript:window.location.href='http://javascript.internet.com/tutorials/'\"" style=\""background-color:#000098;font-size:12;color:#ffffff;font-family:monospace\"">"");" & vbCrLf)
        strJs.Append("var DS_ScrollCounter=0;" & vbCrLf)
        strJs.Append("var DS_I=0;" & vbCrLf)
        strJs.Append("while(DS_I++<4)" & vbCrLf)
        ' Four leading spaces are added so there is a gap between the end of the text and its next
        ' pass.
        strJs.Append("DS_ScrollText="" ""+DS_ScrollText;" & vbCrLf)
        strJs.Append("function DS_ButtonScroll(){" & vbCrLf)
        strJs.Append("document.getElementsByName(""ds_scrollb"")[0].value=DS_ScrollText.substring(DS_ScrollCounter,DS_ScrollText.length)+DS_ScrollText.substring(0,DS_ScrollCounter);;" & vbCrLf)
        strJs.Append("DS_ScrollCounter++;" & vbCrLf)
        ' The counter wraps at the text length. Each step shows the text rotated left by one
        ' character, repeating indefinitely via setTimeout.
        strJs.Append("DS_ScrollCounter%=(DS_ScrollText.length);" & vbCrLf)
        strJs.Append("setTimeout(""DS_ButtonScroll()"",DS_Speed);" & vbCrLf)
        strJs.Append("}" & vbCrLf)
        strJs.Append("DS_ButtonScroll();" & vbCrLf)
        strJs.Append("// -->" & vbCrLf)
        strJs.Append("</script>" & vbCrLf)
        ' Registration happens without checking the key first. A second call with the same key
        ' leaves only one block on the page.
        Page.RegisterClientScriptBlock("ButtonText", strJs.ToString)
    End Sub

End Class
