/*
 * Generates client-side JavaScript and HTML for ASP.NET Web Forms pages and attaches it to the
 * server controls passed in: an attribute-driven form validator, Enter-to-next-field, an on-screen
 * keyboard, text counters and length limits, keyword pickers, picture-address pickers, row
 * highlighting, search buttons and Ctrl+Enter postback. Each public method writes attributes or
 * Literal markup onto its controls and registers a script under a fixed key, skipping the
 * registration when the page already reports that key. Overloads that share a key, such as the
 * addKeyListFather, AstrictTextArea and SelectPhotoTextBox families, leave the page with whichever
 * script variant was registered first. Many scripts reach the form as Form1 and controls by
 * UniqueID, so the page markup must use those names. The class has no fields; all state lives in
 * the page and in browser globals.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Text;

namespace FenlaBex
{
	/// <summary>
	/// Form 效验类.
	/// </summary>
	public class FormValidator
    {
        #region 服务器端验证方法
        /// <summary>
        /// Public entry for the validator. It emits the shared client script, then copies each
        /// argument onto the control as an HTML attribute that the client Validate routine reads
        /// with getAttribute. Every string argument must be non-null, because each is passed
        /// through ToString; pass an empty string to leave that attribute off. The dataType name
        /// selects the client rule, and msg is the text shown when that rule fails.
        /// </summary>
        public void Validator(Page Page, System.Web.UI.WebControls.WebControl WebControl, dataType dataType, bool require, string msg, string regexp, string format, string to, Operator Operator, string min, string max)
        {
             // Registering the script here means any control set up through this overload also
             // gets the Validator object on the page, even when no ValidatorButton call is made.
             Validator(Page);
            Validator(WebControl, "dataType", dataType.ToString());
            // bool.ToString gives True or False; lowering it matters because the client skips an
            // empty optional field only when this attribute equals exactly false.
            Validator(WebControl, "require", require.ToString().ToLower());
            Validator(WebControl, "msg", msg.ToString());
            // regexp is read only by the Custom rule, format only by Date, to by Repeat and
            // Compare, and min and max by Limit, LimitB, Range and Group; other rules ignore these
            // attributes even when set.
            Validator(WebControl, "regexp", regexp.ToString());
            Validator(WebControl, "format", format.ToString());
            Validator(WebControl, "to", to.ToString());
            // Operator.No means no operator attribute at all, so a Compare rule on that control
            // falls into the client compare default branch and tests equality, the same result as
            // Operator.Equal.
            if (Operator.ToString() != "No")
            {
                Validator(WebControl, "operator", Operator.ToString());
            }
            Validator(WebControl, "min", min.ToString());
            Validator(WebControl, "max", max.ToString());
        }

        /// <summary>
        /// Writes one attribute, but only for a non-empty value; an empty string leaves any
        /// attribute already on the control untouched instead of clearing it.
        /// </summary>
        private void Validator(System.Web.UI.WebControls.WebControl WebControl, string Properties, string PropertiesValue)
        {
            if (PropertiesValue != "")
            {
                WebControl.Attributes[Properties] = PropertiesValue;
            }
        }
        #endregion
        #region 验证函数
        /// <summary>
        /// Builds the whole client validator as one script text and registers it as a startup
        /// script. A startup script is rendered after the form's controls, which matters because
        /// the object literal reads document.forms[0] while it is being built.
        /// </summary>
        private void Validator(Page Page)
        {
            StringBuilder s = new StringBuilder();
            s.Append("<script>\n");
            s.Append("  /*************************************************\n");
            s.Append("\tValidator v1.05\n");
            s.Append("\tcode by 验证脚本作者(维护者修改)\n");
            s.Append("\tauthor@mail.example\n");
            s.Append("*************************************************/\n");
            // Defines one global object whose properties are the rules; Validate looks up each
            // control's dataType attribute as a property name on it. A rule is either a RegExp,
            // tested against the value, or a string of script that Validate evaluates.
            s.Append(" Validator = {\n");
            // Require needs only one character that is not a line break, so a value made of spaces
            // passes.
            s.Append("\tRequire : /.+/,\n");
            // Email: word characters, optionally joined by -, + or ., then @, a domain of word
            // parts joined by - or ., and at least one dotted suffix. For example a.b@c-d.com
            // passes, while ab@c fails for lack of a dot.
            s.Append("\tEmail : /^\\w+([-+.]\\w+)*@\\w+([-.]\\w+)*\\.\\w+([-.]\\w+)*$/,\n");
            // Phone: an optional prefix of two or three digits in brackets or three digits and a
            // hyphen, an optional area code of 0 plus two or three digits (bracketed or followed
            // by a hyphen), then seven or eight digits not starting with 0, and an optional
            // extension of a hyphen and up to four digits.
            s.Append("\tPhone : /^((\\(\\d{2,3}\\))|(\\d{3}\\-))?(\\(0\\d{2,3}\\)|0\\d{2,3}-)?[1-9]\\d{6,7}(\\-\\d{1,4})?$/,\n");
            // Mobile: the same optional prefix as Phone, then exactly 13 followed by nine more
            // digits, eleven digits in all.
            s.Append("\tMobile : /^((\\(\\d{2,3}\\))|(\\d{3}\\-))?13\\d{9}$/,\n");
            s.Append("\tUrl : /^http:\\/\\/[A-Za-z0-9]+\\.[A-Za-z0-9]+[\\/=\\?%\\-&_~`@[\\]\\':+!]*([^<>\\\"\\\"])*$/,\n");
            // String-valued rules such as this one are not tested as patterns; Validate passes
            // them to eval inside a with block over the element, so value and getAttribute refer
            // to the field being checked while this refers to the Validator object.
            s.Append("\tIdCard : \"this.IsIdCard(value)\",\n");
            // Currency accepts digits with an optional decimal part, so 12 and 12.50 pass while .5
            // and -3 fail. Number allows digits only, Zip exactly six digits with a non-zero
            // first, and QQ five to nine digits with a non-zero first.
            s.Append("\tCurrency : /^\\d+(\\.\\d+)?$/,\n");
            s.Append("\tNumber : /^\\d+$/,\n");
            s.Append("\tZip : /^[1-9]\\d{5}$/,\n");
            s.Append("\tQQ : /^[1-9]\\d{4,8}$/,\n");
            // Integer and Double differ from Number and Currency only by allowing one leading + or
            // - sign.
            s.Append("\tInteger : /^[-\\+]?\\d+$/,\n");
            s.Append("\tDouble : /^[-\\+]?\\d+(\\.\\d+)?$/,\n");
            s.Append("\tEnglish : /^[A-Za-z]+$/,\n");
            // Chinese accepts a value made only of characters from U+0391 through U+FFE5; the
            // check is a code-point range test.
            s.Append("\tChinese :  /^[\\u0391-\\uFFE5]+$/,\n");
            // Username: a letter first, then at least three word characters, case-insensitive;
            // a123 passes, abc is one character short.
            s.Append("\tUsername : /^[a-z]\\w{3,}$/i,\n");
            // UnSafe matches a value that is entirely uppercase letters, entirely lowercase,
            // entirely digits, entirely from the listed punctuation, at most five characters long,
            // or that contains any whitespace. For example abcdefg matches because it is all
            // lowercase, while abc12x does not.
            s.Append("\tUnSafe : /^(([A-Z]*|[a-z]*|\\d*|[-_\\~!@#\\$%\\^&\\*\\.\\(\\)\\[\\]\\{\\}<>\\?\\\\\\/\\'\\\"]*)|.{0,5})$|\\s/,\n");
            // IsSafe inverts UnSafe, so abc12x counts as safe. SafeString reaches it through eval,
            // since the default branch of Validate can only fail a value that a pattern does not
            // match.
            s.Append("\tIsSafe : function(str){return !this.UnSafe.test(str);},\n");
            s.Append("\tSafeString : \"this.IsSafe(value)\",\n");
            // Filter reads a comma-separated accept attribute, such as jpg, gif, and passes it to
            // DoFilter.
            s.Append("\tFilter : \"this.DoFilter(value, getAttribute('accept'))\",\n");
            // Limit checks value.length, counting each UTF-16 unit once, against the min and max
            // attributes, both inclusive; a missing min means 0 and a missing max means no upper
            // bound.
            s.Append("\tLimit : \"this.limit(value.length,getAttribute('min'),  getAttribute('max'))\",\n");
            // LimitB does the same with LenB, which counts each character above \xff as two, so
            // with max 4 the value ab plus two CJK characters measures 6 and fails.
            s.Append("\tLimitB : \"this.limit(this.LenB(value), getAttribute('min'), getAttribute('max'))\",\n");
            // Date takes the format attribute, ymd or dmy; a missing attribute becomes ymd inside
            // IsDate.
            s.Append("\tDate : \"this.IsDate(value, getAttribute('format'))\",\n");
            // Repeat compares against the first element whose name equals the to attribute, so to
            // must hold a name, not an id; a name with no match makes the lookup throw.
            s.Append("\tRepeat : \"value == document.getElementsByName(getAttribute('to'))[0].value\",\n");
            // Range uses value|0, which truncates to a 32-bit integer and turns non-numeric text
            // into 0, and both bounds are exclusive: with min 1 and max 10, 5 and 9.7 (read as 9)
            // pass, while 1 and 10 fail.
            s.Append("\tRange : \"getAttribute('min') < (value|0) && (value|0) < getAttribute('max')\",\n");
            // Compare hands the value, the operator attribute and the to attribute to compare;
            // here to is a literal to compare against, not a field name.
            s.Append("\tCompare : \"this.compare(value,getAttribute('operator'),getAttribute('to'))\",\n");
            s.Append("\tCustom : \"this.Exec(value, getAttribute('regexp'))\",\n");
            // Group counts checked elements that share this element's name, bounded by this
            // element's min and max attributes.
            s.Append("\tGroup : \"this.MustChecked(getAttribute('name'), getAttribute('min'), getAttribute('max'))\",\n");
            // ErrorItem and ErrorMessage are parallel arrays whose slot 0 is reserved, holding the
            // form and a header line respectively. Errors are appended from slot 1, so a length
            // above 1 means at least one rule failed.
            s.Append("\tErrorItem : [document.forms[0]],\n");
            s.Append("\tErrorMessage : [\"以下原因导致提交失败：\\t\\t\\t\\t\"],\n");
            // Checks every element of the form in order, records each failure through AddError,
            // reports according to mode, and returns false if anything failed. The buttons attach
            // it as return Validator.Validate(...), so a false result stops the click from
            // submitting.
            s.Append("\tValidate : function(theForm, mode){\n");
            // When no form is passed, or getElementById found none, the element that raised the
            // current event is used instead, taken from the global event object.
            s.Append("\t\tvar obj = theForm || event.srcElement;\n");
            s.Append("\t\tvar count = obj.elements.length;\n");
            // Truncating both arrays back to one entry clears errors from an earlier call while
            // keeping the header; slot 0 is then set to this form.
            s.Append("\t\tthis.ErrorMessage.length = 1;\n");
            s.Append("\t\tthis.ErrorItem.length = 1;\n");
            s.Append("\t\tthis.ErrorItem[0] = obj;\n");
            s.Append("\t\tfor(var i=0;i<count;i++){\n");
            // Inside with, bare names such as value and getAttribute resolve on the element first,
            // while this still refers to the Validator object because Validate is called as its
            // method; the evaluated rule strings depend on both.
            s.Append("\t\t\twith(obj.elements[i]){\n");
            s.Append("\t\t\t\tvar _dataType = getAttribute(\"dataType\");\n");
            // getAttribute returns null for a missing attribute and typeof null is object; an
            // unknown rule name gives undefined. Either way the element is skipped, so a misspelt
            // dataType turns its check off without any message.
            s.Append("\t\t\t\tif(typeof(_dataType) == \"object\" || typeof(this[_dataType]) == \"undefined\")  continue;\n");
            // Marks from the previous run are cleared for every element that has a rule, before it
            // is tested, so a field that now passes loses its red color or error span.
            s.Append("\t\t\t\tthis.ClearState(obj.elements[i]);\n");
            // Only require set to exactly false together with an empty value skips the rule; with
            // no require attribute an empty field is still tested.
            s.Append("\t\t\t\tif(getAttribute(\"require\") == \"false\" && value == \"\") continue;\n");
            s.Append("\t\t\t\tswitch(_dataType){\n");
            s.Append("\t\t\t\t\tcase \"IdCard\" :\n");
            s.Append("\t\t\t\t\tcase \"Date\" :\n");
            s.Append("\t\t\t\t\tcase \"Repeat\" :\n");
            s.Append("\t\t\t\t\tcase \"Range\" :\n");
            s.Append("\t\t\t\t\tcase \"Compare\" :\n");
            s.Append("\t\t\t\t\tcase \"Custom\" :\n");
            s.Append("\t\t\t\t\tcase \"Group\" : \n");
            s.Append("\t\t\t\t\tcase \"Limit\" :\n");
            s.Append("\t\t\t\t\tcase \"LimitB\" :\n");
            s.Append("\t\t\t\t\tcase \"SafeString\" :\n");
            s.Append("\t\t\t\t\tcase \"Filter\" :\n");
            // These rules are strings, so eval runs them in the current with scope and a falsy
            // result counts as a failure. A rule string that throws, such as Repeat naming a
            // missing field, propagates the exception out of Validate instead of returning.
            s.Append("\t\t\t\t\t\tif(!eval(this[_dataType]))\t{\n");
            s.Append("\t\t\t\t\t\t\tthis.AddError(i, getAttribute(\"msg\"));\n");
            s.Append("\t\t\t\t\t\t}\n");
            s.Append("\t\t\t\t\t\tbreak;\n");
            s.Append("\t\t\t\t\tdefault :\n");
            // Every other name is expected to hold a RegExp; none of the pattern rules carries the
            // g flag, so test keeps no position between fields.
            s.Append("\t\t\t\t\t\tif(!this[_dataType].test(value)){\n");
            s.Append("\t\t\t\t\t\t\tthis.AddError(i, getAttribute(\"msg\"));\n");
            s.Append("\t\t\t\t\t\t}\n");
            s.Append("\t\t\t\t\t\tbreak;\n");
            s.Append("\t\t\t\t}\n");
            s.Append("\t\t\t}\n");
            s.Append("\t\t}\n");
            // More entries than the header alone means at least one element failed.
            s.Append("\t\tif(this.ErrorMessage.length > 1){\n");
            // A missing or zero mode becomes 1: one alert listing every message, then focus on the
            // first failing element.
            s.Append("\t\t\tmode = mode || 1;\n");
            s.Append("\t\t\tvar errCount = this.ErrorItem.length;\n");
            s.Append("\t\t\tswitch(mode){\n");
            // Mode 2 colors every failing element red and, having no break, falls through into
            // mode 1 for the alert and focus.
            s.Append("\t\t\tcase 2 :\n");
            s.Append("\t\t\t\tfor(var i=1;i<errCount;i++)\n");
            s.Append("\t\t\t\t\tthis.ErrorItem[i].style.color = \"red\";\n");
            s.Append("\t\t\tcase 1 :\n");
            s.Append("\t\t\t\talert(this.ErrorMessage.join(\"\\n\"));\n");
            s.Append("\t\t\t\tthis.ErrorItem[1].focus();\n");
            s.Append("\t\t\t\tbreak;\n");
            // Mode 3 puts each message in a red span appended to the failing element's parent
            // instead of alerting; ClearState removes that span on the next run. A DOM error here
            // is alerted through the error's description property and the loop moves on.
            s.Append("\t\t\tcase 3 :\n");
            s.Append("\t\t\t\tfor(var i=1;i<errCount;i++){\n");
            s.Append("\t\t\t\ttry{\n");
            s.Append("\t\t\t\t\tvar span = document.createElement(\"SPAN\");\n");
            s.Append("\t\t\t\t\tspan.id = \"__ErrorMessagePanel\";\n");
            s.Append("\t\t\t\t\tspan.style.color = \"red\";\n");
            s.Append("\t\t\t\t\tthis.ErrorItem[i].parentNode.appendChild(span);\n");
            // The replace turns the numbered prefix into an asterisk, so 1:Bad date is shown as
            // *Bad date.
            s.Append("\t\t\t\t\tspan.innerHTML = this.ErrorMessage[i].replace(/\\d+:/,\"*\");\n");
            s.Append("\t\t\t\t\t}\n");
            s.Append("\t\t\t\t\tcatch(e){alert(e.description);}\n");
            s.Append("\t\t\t\t}\n");
            s.Append("\t\t\t\tthis.ErrorItem[1].focus();\n");
            s.Append("\t\t\t\tbreak;\n");
            // Any other mode value, such as 4, only alerts and moves no focus.
            s.Append("\t\t\tdefault :\n");
            s.Append("\t\t\t\talert(this.ErrorMessage.join(\"\\n\"));\n");
            s.Append("\t\t\t\tbreak;\n");
            s.Append("\t\t\t}\n");
            s.Append("\t\t\treturn false;\n");
            s.Append("\t\t}\n");
            s.Append("\t\treturn true;\n");
            s.Append("\t},\n");
            // getAttribute gives strings or null, so empty or missing bounds fall back to 0 and
            // Number.MAX_VALUE, and the <= comparisons convert string bounds to numbers. With min
            // 2 and max 5, lengths 2 through 5 pass.
            s.Append("\tlimit : function(len,min, max){\n");
            s.Append("\t\tmin = min || 0;\n");
            s.Append("\t\tmax = max || Number.MAX_VALUE;\n");
            s.Append("\t\treturn min <= len && len <= max;\n");
            s.Append("\t},\n");
            // Each character outside \x00-\xff is replaced by two asterisks before measuring, so
            // ab plus one CJK character measures 4.
            s.Append("\tLenB : function(str){\n");
            s.Append("\t\treturn str.replace(/[^\\x00-\\xff]/g,\"**\").length;\n");
            s.Append("\t},\n");
            // Undoes the marks left by modes 2 and 3: a red color is reset, and the parent's last
            // child is removed only if it carries the panel id. One call removes at most one
            // panel.
            s.Append("\tClearState : function(elem){\n");
            s.Append("\t\twith(elem){\n");
            s.Append("\t\t\tif(style.color == \"red\")\n");
            s.Append("\t\t\t\tstyle.color = \"\";\n");
            s.Append("\t\t\tvar lastNode = parentNode.childNodes[parentNode.childNodes.length-1];\n");
            s.Append("\t\t\tif(lastNode.id == \"__ErrorMessagePanel\")\n");
            s.Append("\t\t\t\tparentNode.removeChild(lastNode);\n");
            s.Append("\t\t}\n");
            s.Append("\t},\n");
            // Stores the element by its index in the form held in slot 0, and numbers the message
            // by the array length before the push: the first error becomes 1: plus its text, the
            // second 2:.
            s.Append("\tAddError : function(index, str){\n");
            s.Append("\t\tthis.ErrorItem[this.ErrorItem.length] = this.ErrorItem[0].elements[index];\n");
            s.Append("\t\tthis.ErrorMessage[this.ErrorMessage.length] = this.ErrorMessage.length + \":\" + str;\n");
            s.Append("\t},\n");
            // A fresh RegExp is built on each call, so the g flag cannot leave lastIndex behind
            // from a previous field. The pattern comes straight from the regexp attribute.
            s.Append("\tExec : function(op, reg){\n");
            s.Append("\t\treturn new RegExp(reg,\"g\").test(op);\n");
            s.Append("\t},\n");
            // The case labels are the member names of the server Operator enum; Equal and anything
            // unknown reach the default equality test. Both operands arrive as strings, so the
            // relational cases compare them as text.
            s.Append("\tcompare : function(op1,operator,op2){\n");
            s.Append("\t\tswitch (operator) {\n");
            s.Append("\t\t\tcase \"NotEqual\":\n");
            s.Append("\t\t\t\treturn (op1 != op2);\n");
            s.Append("\t\t\tcase \"GreaterThan\":\n");
            s.Append("\t\t\t\treturn (op1 > op2);\n");
            s.Append("\t\t\tcase \"GreaterThanEqual\":\n");
            s.Append("\t\t\t\treturn (op1 >= op2);\n");
            s.Append("\t\t\tcase \"LessThan\":\n");
            s.Append("\t\t\t\treturn (op1 < op2);\n");
            s.Append("\t\t\tcase \"LessThanEqual\":\n");
            s.Append("\t\t\t\treturn (op1 <= op2);\n");
            s.Append("\t\t\tdefault:\n");
            s.Append("\t\t\t\treturn (op1 == op2);            \n");
            s.Append("\t\t}\n");
            s.Append("\t},\n");
            // Counts checked elements among all elements with the given name. Missing bounds mean
            // at least one and at most all of them, so in a group of four with no attributes one
            // to four checked boxes pass.
            s.Append("\tMustChecked : function(name, min, max){\n");
            s.Append("\t\tvar groups = document.getElementsByName(name);\n");
            s.Append("\t\tvar hasChecked = 0;\n");
            s.Append("\t\tmin = min || 1;\n");
            s.Append("\t\tmax = max || groups.length;\n");
            s.Append("\t\tfor(var i=groups.length-1;i>=0;i--)\n");
            s.Append("\t\t\tif(groups[i].checked) hasChecked++;\n");
            s.Append("\t\treturn min <= hasChecked && hasChecked <= max;\n");
            s.Append("\t},\n");
            // Builds a pattern from the accept list: jpg, gif is split on commas with surrounding
            // spaces, joined as jpg|gif, and substituted for both EXT markers. The value must then
            // end in one of those extensions after some preceding text, matched
            // case-insensitively.
            s.Append("\tDoFilter : function(input, filter){\n");
            s.Append("return new RegExp(\"^.+\\.(?=EXT)(EXT)$\".replace(/EXT/g, filter.split(/\\s*,\\s*/).join(\"|\")), \"gi\").test(input);\n");
            s.Append("\t},\n");
            // Checks an identity number of 15 or 18 characters in four steps: overall shape, the
            // two-digit prefix against the area table, the embedded birth date, and for 18
            // characters the final check character.
            s.Append("\tIsIdCard : function(number){\n");
            s.Append("\t\tvar date, Ai;\n");
            s.Append("\t\tvar verify = \"10x98765432\";\n");
            s.Append("\t\tvar Wi = [7, 9, 10, 5, 8, 4, 2, 1, 6, 3, 7, 9, 10, 5, 8, 4, 2];\n");
            s.Append("\t\tvar area = ['','','','','','','','','','','','北京','天津','河北','山西','内蒙古','','','','','','辽宁','吉林','黑龙江','','','','','','','','上海','江苏','浙江','安微','福建','江西','山东','','','','河南','湖北','湖南','广东','广西','海南','','','','重庆','四川','贵州','云南','西藏','','','','','','','陕西','甘肃','青海','宁夏','新疆','','','','','','台湾','','','','','','','','','','香港','澳门','','','','','','','','','国外'];\n");
            // Group 1 is the first two digits and group 2 everything after the next four. For 15
            // digits, groups 4 to 6 hold a two-digit year, month and day; for 18 characters,
            // groups 9 to 11 hold a four-digit year, month and day, and the last character may be
            // a digit or x.
            s.Append("\t\tvar re = number.match(/^(\\d{2})\\d{4}(((\\d{2})(\\d{2})(\\d{2})(\\d{3}))|((\\d{4})(\\d{2})(\\d{2})(\\d{3}[x\\d])))$/i);\n");
            s.Append("\t\tif(re == null) return false;\n");
            // The prefix string indexes the area array directly, so 11 reads area[11]; a prefix
            // past the end of the array or landing on an empty entry is rejected.
            s.Append("\t\tif(re[1] >= area.length || area[re[1]] == \"\") return false;\n");
            // Group 2 is 12 characters long for the 18-character form (4+2+2+4) and 9 for the
            // 15-digit form (2+2+2+3), which is how the branch tells them apart.
            s.Append("\t\tif(re[2].length == 12){\n");
            s.Append("\t\t\tAi = number.substr(0, 17);\n");
            s.Append("\t\t\tdate = [re[9], re[10], re[11]].join(\"-\");\n");
            s.Append("\t\t}\n");
            s.Append("\t\telse{\n");
            // The 15-digit form is widened to 17 characters by inserting 19 after the six-digit
            // prefix, and its two-digit year is read as 19xx.
            s.Append("\t\t\tAi = number.substr(0, 6) + \"19\" + number.substr(6);\n");
            s.Append("\t\t\tdate = [\"19\" + re[4], re[5], re[6]].join(\"-\");\n");
            s.Append("\t\t}\n");
            // The date is joined with hyphens so it fits the ymd pattern; an impossible date such
            // as a 31st of February ends the check here.
            s.Append("\t\tif(!this.IsDate(date, \"ymd\")) return false;\n");
            s.Append("\t\tvar sum = 0;\n");
            // Weighted sum of the first 17 characters: charAt gives a one-character string and the
            // multiplication converts it to a number.
            s.Append("\t\tfor(var i = 0;i<=16;i++){\n");
            s.Append("\t\t\tsum += Ai.charAt(i) * Wi[i];\n");
            s.Append("\t\t}\n");
            // sum % 11 picks one character of verify; a sum of 189, for instance, gives 189 % 11 =
            // 2 and the character x.
            s.Append("\t\tAi +=  verify.charAt(sum%11);\n");
            // && binds tighter than ||, so any 15-character number that reached this line passes,
            // while an 18-character one must equal the 17 characters plus the computed check
            // character, compared exactly.
            s.Append("\t\treturn (number.length ==15 || number.length == 18 && number == Ai);\n");
            s.Append("\t},\n");
            // Parses op by the named layout, then lets the Date constructor judge it: an
            // out-of-range day or month rolls over into a different date, and the final comparison
            // catches the mismatch.
            s.Append("\tIsDate : function(op, formatString){\n");
            s.Append("\t\tformatString = formatString || \"ymd\";\n");
            s.Append("\t\tvar m, year, month, day;\n");
            s.Append("\t\tswitch(formatString){\n");
            s.Append("\t\t\tcase \"ymd\" :\n");
            // \4 back-references the first separator, so both separators must match: 2005-1-2 and
            // 05/01/02 pass, 2005-1/2 fails. Group 2 is a four-digit year, group 3 a two-digit
            // one, then month in group 5 and day in group 6.
            s.Append("\t\t\t\tm = op.match(new RegExp(\"^((\\\\d{4})|(\\\\d{2}))([-./])(\\\\d{1,2})\\\\4(\\\\d{1,2})$\"));\n");
            s.Append("\t\t\t\tif(m == null ) return false;\n");
            s.Append("\t\t\t\tday = m[6];\n");
            s.Append("\t\t\t\tmonth = m[5]*1;\n");
            // A two-digit year goes through GetFullYear: below 30 it falls in the 2000s, otherwise
            // in the 1900s. So "05" gives 2005 and "85" gives 1985. A group that did not match is
            // undefined in current browsers, so it is tested before its length is read.
            s.Append("\t\t\t\tyear =  (m[2] && m[2].length == 4) ? m[2] : GetFullYear(parseInt(m[3], 10));\n");
            s.Append("\t\t\t\tbreak;\n");
            s.Append("\t\t\tcase \"dmy\" :\n");
            // Same idea with the day first: day in group 1, separator in 2 (repeated by \2), month
            // in 3, and the year in 5 for four digits or 6 for two.
            s.Append("\t\t\t\tm = op.match(new RegExp(\"^(\\\\d{1,2})([-./])(\\\\d{1,2})\\\\2((\\\\d{4})|(\\\\d{2}))$\"));\n");
            s.Append("\t\t\t\tif(m == null ) return false;\n");
            s.Append("\t\t\t\tday = m[1];\n");
            s.Append("\t\t\t\tmonth = m[3]*1;\n");
            s.Append("\t\t\t\tyear = (m[5] && m[5].length == 4) ? m[5] : GetFullYear(parseInt(m[6], 10));\n");
            s.Append("\t\t\t\tbreak;\n");
            // Any format other than ymd or dmy leaves month undefined, and the next check then
            // returns false.
            s.Append("\t\t\tdefault :\n");
            s.Append("\t\t\t\tbreak;\n");
            s.Append("\t\t}\n");
            // A month of 0, or an undefined month, ends the check here.
            s.Append("\t\tif(!parseInt(month)) return false;\n");
            s.Append("\t\tmonth = month==0 ?12:month;\n");
            // For 2023-02-30 the constructor yields 2 March 2023; getMonth()+1 is then 3, not 2,
            // so the comparison below fails. For 2024-02-29 all three parts read back unchanged
            // and the date passes.
            s.Append("\t\tvar date = new Date(year, month-1, day);\n");
            s.Append("        return (typeof(date) == \"object\" && year == date.getFullYear() && month == (date.getMonth()+1) && day == date.getDate());\n");
            // A function declaration is hoisted to the top of IsDate, so the earlier lines can
            // call GetFullYear although it appears after the return; |0 turns the joined text back
            // into a number.
            s.Append("\t\tfunction GetFullYear(y){return ((y<30 ? \"20\" : \"19\") + y)|0;}\n");
            s.Append("\t}\n");
            s.Append(" }\n");
            s.Append("</script>\n");
            // The script text is built on every call, and the registration under the key Validator
            // is skipped when the page already reports that key.
            if (!Page.IsClientScriptBlockRegistered("Validator"))
            {
                Page.RegisterStartupScript("Validator", s.ToString());
            }
        }
        #endregion
        #region enum
        /// <summary>
        /// Member names are written out with ToString and matched as strings by the client compare
        /// function, so renaming a member changes what the client receives. No is handled on the
        /// server and never reaches the client.
        /// </summary>
        public enum Operator
        {
            NotEqual,
            GreaterThan,
            GreaterThanEqual,
            LessThan,
            LessThanEqual,
            Equal,
            No
        }
        #region enum
        /// <summary>
        /// Each name is written verbatim into the dataType attribute and looked up as a property of
        /// the client Validator object, so spelling and case must match a property there; a name
        /// with no matching property makes Validate skip the element.
        /// </summary>
        public enum dataType
        {
            Require,
            Chinese,
            English,
            Integer,
            Double,
            Email,
            Url,
            Phone,
            Mobile,
            Currency,
            Zip,
            IdCard,
            QQ,
            Date,
            SafeString,
            Repeat,
            Compare,
            Range,
            Limit,
            LimitB,
            Group,
            Custom,
            Filter,
            Username,
            UnSafe,
            IsSafe
        }
        #endregion
        #endregion

        #region 事件按钮加入
        //在需验证的按钮中加入 ---使用服务器验证
        public void ValidatorButton(Page Page, Button Button, int dataType)
        {
            // Attaches Validate to a Button with the form id fixed as Form1. The int is the client
            // report mode: 1, 2 and 3 pass through, and any other value, such as 0 or 4, is
            // replaced by 2.
            Validator(Page);
            if ((dataType == 1) || (dataType == 2) || (dataType == 3))
            {
                // The handler returns Validate's result; a false result cancels the click, so the
                // postback happens only when every rule passes.
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('Form1')," + dataType + ");";
            }
            else
            {
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('Form1'),2);";
            }
        }
        //在需验证的按钮中加入 ---使用服务器验证(2.0)
        public void ValidatorButton(Page Page, ImageButton Button, int dataType)
        {
            // Same wiring for an ImageButton, which also submits the form when clicked, so
            // returning false keeps it from posting.
            Validator(Page);
            if ((dataType == 1) || (dataType == 2) || (dataType == 3))
            {
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('Form1')," + dataType + ");";
            }
            else
            {
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('Form1'),2);";
            }
        }
        //在需验证的按钮中加入 ---使用服务器验证
        public void ValidatorButton(Page Page, Button Button, int dataType, string FormName)
        {
            // An empty FormName falls back to Form1; a null one concatenates as empty text, giving
            // getElementById(''), which finds nothing and sends Validate to its event.srcElement
            // fallback.
            if (FormName == "")
            {
                FormName = "Form1";
            }
            Validator(Page);
            if ((dataType == 1) || (dataType == 2) || (dataType == 3))
            {
                // The form id is placed inside single quotes in the handler without escaping, so
                // it must not contain a quote.
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('" + FormName + "')," + dataType + ");";
            }
            else
            {
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('" + FormName + "'),2);";
            }
        }

        //在需验证的按钮中加入 ---使用服务器验证(2.0)
        public void ValidatorButton(Page Page, ImageButton Button, int dataType, string FormName)
        {
            // Mirrors the Button overload for an ImageButton, with the same Form1 default and the
            // same mode clamping.
            if (FormName == "")
            {
                FormName = "Form1";
            }
            Validator(Page);
            if ((dataType == 1) || (dataType == 2) || (dataType == 3))
            {
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('" + FormName + "')," + dataType + ");";
            }
            else
            {
                Button.Attributes["onClick"] = "return Validator.Validate(document.getElementById('" + FormName + "'),2);";
            }
        }
        #endregion
        #region enter转成tab键函数
        /// <summary>
        /// Makes Enter in a single-line TextBox move focus to the next form element instead of
        /// submitting. The control is cast to TextBox so its TextMode can be read.
        /// </summary>
        public void handleEnter(Page Page, WebControl WebControl)
        {
            try
            {
                TextBox TextBox;
                // A control that is not a TextBox throws InvalidCastException here and lands in
                // the catch below.
                TextBox = (TextBox)WebControl;
                // Multiline boxes are left alone, so Enter still inserts a line break in them.
                if (TextBox.TextMode != TextBoxMode.MultiLine)
                {
                    TextBox.Attributes["onkeypress"] = "return handleEnter(this, event);";

                    StringBuilder sb = new StringBuilder();
                    sb.Append("<script type=\"text/javascript\">\n");
                    sb.Append("               \n");
                    sb.Append("function handleEnter (field, event) {\n");
                    // Reads the key from keyCode, then which, then charCode, taking the first
                    // non-zero one, since browsers fill different fields for keypress.
                    sb.Append("\t\tvar keyCode = event.keyCode ? event.keyCode : event.which ? event.which : event.charCode;\n");
                    sb.Append("\t\tif (keyCode == 13) {\n");
                    sb.Append("\t\t\tvar i;\n");
                    // Finds the field's index in its form's elements; a field not in the list
                    // leaves i equal to the length.
                    sb.Append("\t\t\tfor (i = 0; i < field.form.elements.length; i++)\n");
                    sb.Append("\t\t\t\tif (field == field.form.elements[i])\n");
                    sb.Append("\t\t\t\t\tbreak;\n");
                    // The index wraps: in a form of five elements, Enter in the last one (index 4)
                    // gives (4+1)%5 = 0 and focuses the first.
                    sb.Append("\t\t\ti = (i + 1) % field.form.elements.length;\n");
                    sb.Append("\t\t\tfield.form.elements[i].focus();\n");
                    // Returning false cancels the keypress, so Enter does not submit the form.
                    sb.Append("\t\t\treturn false;\n");
                    sb.Append("\t\t} \n");
                    sb.Append("\t\telse\n");
                    sb.Append("\t\treturn true;\n");
                    sb.Append("\t}      \n");
                    sb.Append("\n");
                    sb.Append("</script>\n");
                    // The handler attribute is set on every call, but the function text is
                    // registered once per page under handleEnter.
                    if (!Page.IsClientScriptBlockRegistered("handleEnter"))
                    {
                        Page.RegisterStartupScript("handleEnter", sb.ToString());

                    }
                }
            }
            catch
            {
                // The catch attaches the same handler to a non-TextBox control but registers no
                // script, so it works only if an earlier call with a single-line TextBox
                // registered handleEnter on the page.
                WebControl.Attributes["onkeypress"] = "return handleEnter(this, event);";
            }
        }
        #endregion
        #region 软键盘
        /// <summary>
        /// 软键盘
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBox">需加软键盘的表单控件</param>
        /// <param name="Literal">软键盘链接按钮</param>
        /// <param name="strcolor">软键盘链接按钮字体颜色</param>
        public void SoftKeyset(Page Page, TextBox TextBox, Literal Literal, string strcolor)
        {

            #region kb.js
            // sb1 holds the keyboard script: drag-and-follow helpers, the keyboard markup written
            // with document.write, and the functions its buttons call. It is written to the
            // response further down, not registered with the page.
            StringBuilder sb1 = new StringBuilder();

            sb1.Append("<SCRIPT LANGUAGE=\"JavaScript\">\n");
            sb1.Append("<!--\n");
            sb1.Append("//定义当前是否大写的状态\n");
            // 0 means lowercase and 1 uppercase; addValue reads it and setCapsLock toggles it.
            sb1.Append("var CapsLockValue=0;\n");

            sb1.Append("\n");
            sb1.Append("var check;\n");
            // Stores, per browser family, property names and expressions as strings; checkLocation
            // and evalMove evaluate them later, so the same code reads either window.innerWidth or
            // document.body.clientWidth.
            sb1.Append("function setVariables() {\n");
            sb1.Append("tablewidth=630;  // logo width, in pixels\n");
            sb1.Append("tableheight=20;  // logo height, in pixels\n");
            sb1.Append("if (navigator.appName == \"Netscape\") {\n");
            sb1.Append("horz=\".left\";\n");
            sb1.Append("vert=\".top\";\n");
            sb1.Append("docStyle=\"document.\";\n");
            sb1.Append("styleDoc=\"\";\n");
            sb1.Append("innerW=\"window.innerWidth\";\n");
            sb1.Append("innerH=\"window.innerHeight\";\n");
            sb1.Append("offsetX=\"window.pageXOffset\";\n");
            sb1.Append("offsetY=\"window.pageYOffset\";\n");
            sb1.Append("}\n");
            sb1.Append("else {\n");
            sb1.Append("horz=\".pixelLeft\";\n");
            sb1.Append("vert=\".pixelTop\";\n");
            sb1.Append("docStyle=\"\";\n");
            sb1.Append("styleDoc=\".style\";\n");
            sb1.Append("innerW=\"document.body.clientWidth\";\n");
            sb1.Append("innerH=\"document.body.clientHeight\";\n");
            sb1.Append("offsetX=\"document.body.scrollLeft\";\n");
            sb1.Append("offsetY=\"document.body.scrollTop\";\n");
            sb1.Append("   }\n");
            sb1.Append("}\n");
            // While check is true, computes the position from the window size and scroll offset
            // and moves the keyboard's top to the current scroll position; it then reschedules
            // itself with a zero timeout, so once called it keeps running.
            sb1.Append("function checkLocation() {\n");
            sb1.Append("if (check) {\n");
            sb1.Append("objectXY=\"softkeyboard\";\n");
            sb1.Append("var availableX=eval(innerW);\n");
            sb1.Append("var availableY=eval(innerH);\n");
            sb1.Append("var currentX=eval(offsetX);\n");
            sb1.Append("var currentY=eval(offsetY);\n");
            sb1.Append("x=availableX-tablewidth+currentX;\n");
            sb1.Append("//y=availableY-tableheight+currentY;\n");
            sb1.Append("y=currentY;\n");
            sb1.Append("\n");
            sb1.Append("evalMove();\n");
            sb1.Append("}\n");
            sb1.Append("setTimeout(\"checkLocation()\",0);\n");
            sb1.Append("}\n");
            // Assembles one assignment and evaluates it; in the non-Netscape branch with y of 120
            // it runs softkeyboard.style.pixelTop=120.
            sb1.Append("function evalMove() {\n");
            sb1.Append("//eval(docStyle + objectXY + styleDoc + horz + \"=\" + x);\n");
            sb1.Append("eval(docStyle + objectXY + styleDoc + vert + \"=\" + y);\n");
            sb1.Append("}\n");
            sb1.Append("\n");
            sb1.Append("\n");
            sb1.Append("\tself.onError=null;\n");
            sb1.Append("\tcurrentX = currentY = 0;  \n");
            sb1.Append("\twhichIt = null;           \n");
            sb1.Append("\tlastScrollX = 0; lastScrollY = 0;\n");
            // Browser family is detected by object presence: document.layers sets NS and
            // document.all sets IE. In a browser with neither, both are 0 and no drag handlers or
            // timer are installed.
            sb1.Append("\tNS = (document.layers) ? 1 : 0;\n");
            sb1.Append("\tIE = (document.all) ? 1: 0;\n");
            // Keeps the keyboard in view while the page scrolls by moving it a tenth of the
            // remaining scroll distance on each tick, recording how far it has moved in
            // lastScrollX and lastScrollY.
            sb1.Append("\tfunction heartBeat() {\n");
            sb1.Append("\t\tif(IE) { diffY = document.body.scrollTop; diffX = document.body.scrollLeft; }\n");
            sb1.Append("\t    if(NS) { diffY = self.pageYOffset; diffX = self.pageXOffset; }\n");
            sb1.Append("\t\tif(diffY != lastScrollY) {\n");
            // The step is rounded away from zero so it is never 0: a remaining distance of 25
            // gives 2.5 and moves 3 pixels, a distance of 5 gives 0.5 and still moves 1, and -5
            // moves -1. The keyboard therefore settles exactly on the new scroll position.
            sb1.Append("\t                percent = .1 * (diffY - lastScrollY);\n");
            sb1.Append("\t                if(percent > 0) percent = Math.ceil(percent);\n");
            sb1.Append("\t                else percent = Math.floor(percent);\n");
            sb1.Append("\t\t\t\t\tif(IE) document.all.softkeyboard.style.pixelTop += percent;\n");
            sb1.Append("\t\t\t\t\tif(NS) document.softkeyboard.top += percent; \n");
            sb1.Append("\t                lastScrollY = lastScrollY + percent;}\n");
            sb1.Append("\t\tif(diffX != lastScrollX) {\n");
            sb1.Append("\t\t\tpercent = .1 * (diffX - lastScrollX);\n");
            sb1.Append("\t\t\tif(percent > 0) percent = Math.ceil(percent);\n");
            sb1.Append("\t\t\telse percent = Math.floor(percent);\n");
            sb1.Append("\t\t\tif(IE) document.all.softkeyboard.style.pixelLeft += percent;\n");
            sb1.Append("\t\t\tif(NS) document.softkeyboard.left += percent;\n");
            sb1.Append("\t\t\tlastScrollX = lastScrollX + percent;\t}\t\t}\n");
            // NS path: true when the point lies strictly inside the keyboard layer's clip
            // rectangle.
            sb1.Append("\tfunction checkFocus(x,y) { \n");
            sb1.Append("\t        stalkerx = document.softkeyboard.pageX;\n");
            sb1.Append("\t        stalkery = document.softkeyboard.pageY;\n");
            sb1.Append("\t        stalkerwidth = document.softkeyboard.clip.width;\n");
            sb1.Append("\t        stalkerheight = document.softkeyboard.clip.height;\n");
            sb1.Append("\t        if( (x > stalkerx && x < (stalkerx+stalkerwidth)) && (y > stalkery && y < (stalkery+stalkerheight))) return true;\n");
            sb1.Append("\t        else return false;}\n");
            // Mouse-down handler: stops checkLocation from repositioning, then takes the keyboard
            // as the drag target only if the press was on it. In IE it climbs parent elements
            // until one has an id containing softkeyboard; reaching the top returns true so an
            // ordinary click is left alone.
            sb1.Append("\tfunction grabIt(e) {\n");
            sb1.Append("\t    check = false;\n");
            sb1.Append("\t\tif(IE) {\n");
            sb1.Append("\t\t\twhichIt = event.srcElement;\n");
            sb1.Append("\t\t\twhile (whichIt.id.indexOf(\"softkeyboard\") == -1) {\n");
            sb1.Append("\t\t\t\twhichIt = whichIt.parentElement;\n");
            sb1.Append("\t\t\t\tif (whichIt == null) { return true; } }\n");
            // Copying offsetLeft and offsetTop into the pixel style properties fixes the starting
            // position before moveIt starts adding deltas to them.
            sb1.Append("\t\t\twhichIt.style.pixelLeft = whichIt.offsetLeft;\n");
            sb1.Append("\t\t    whichIt.style.pixelTop = whichIt.offsetTop;\n");
            sb1.Append("\t\t\tcurrentX = (event.clientX + document.body.scrollLeft);\n");
            sb1.Append("\t   \t\tcurrentY = (event.clientY + document.body.scrollTop); \t\n");
            sb1.Append("\t\t} else { \n");
            sb1.Append("\t        window.captureEvents(Event.MOUSEMOVE);\n");
            sb1.Append("\t        if(checkFocus (e.pageX,e.pageY)) { \n");
            sb1.Append("\t                whichIt = document.softkeyboard;\n");
            sb1.Append("\t                StalkerTouchedX = e.pageX-document.softkeyboard.pageX;\n");
            sb1.Append("\t                StalkerTouchedY = e.pageY-document.softkeyboard.pageY;} }\n");
            sb1.Append("\t    return true;\t}\n");
            // Mouse-move handler: with a drag target set, adds the pointer's movement since the
            // last event to the keyboard's position, then keeps it inside the visible page.
            // Without a target it returns false at once.
            sb1.Append("\tfunction moveIt(e) {\n");
            sb1.Append("\t\tif (whichIt == null) { return false; }\n");
            sb1.Append("\t\tif(IE) {\n");
            sb1.Append("\t\t    newX = (event.clientX + document.body.scrollLeft);\n");
            sb1.Append("\t\t    newY = (event.clientY + document.body.scrollTop);\n");
            sb1.Append("\t\t    distanceX = (newX - currentX);    distanceY = (newY - currentY);\n");
            sb1.Append("\t\t    currentX = newX;    currentY = newY;\n");
            sb1.Append("\t\t    whichIt.style.pixelLeft += distanceX;\n");
            sb1.Append("\t\t    whichIt.style.pixelTop += distanceY;\n");
            // Clamps: the keyboard may not go above or left of the scrolled viewport, and it is
            // pulled back when its right or bottom edge passes the body's offset size less a 20-
            // or 5-pixel margin.
            sb1.Append("\t\t\tif(whichIt.style.pixelTop < document.body.scrollTop) whichIt.style.pixelTop = document.body.scrollTop;\n");
            sb1.Append("\t\t\tif(whichIt.style.pixelLeft < document.body.scrollLeft) whichIt.style.pixelLeft = document.body.scrollLeft;\n");
            sb1.Append("\t\t\tif(whichIt.style.pixelLeft > document.body.offsetWidth - document.body.scrollLeft - whichIt.style.pixelWidth - 20) whichIt.style.pixelLeft = document.body.offsetWidth - whichIt.style.pixelWidth - 20;\n");
            sb1.Append("\t\t\tif(whichIt.style.pixelTop > document.body.offsetHeight + document.body.scrollTop - whichIt.style.pixelHeight - 5) whichIt.style.pixelTop = document.body.offsetHeight + document.body.scrollTop - whichIt.style.pixelHeight - 5;\n");
            sb1.Append("\t\t\tevent.returnValue = false;\n");
            sb1.Append("\t\t} else { \n");
            sb1.Append("\t\t\twhichIt.moveTo(e.pageX-StalkerTouchedX,e.pageY-StalkerTouchedY);\n");
            sb1.Append("\t        if(whichIt.left < 0+self.pageXOffset) whichIt.left = 0+self.pageXOffset;\n");
            sb1.Append("\t        if(whichIt.top < 0+self.pageYOffset) whichIt.top = 0+self.pageYOffset;\n");
            sb1.Append("\t        if( (whichIt.left + whichIt.clip.width) >= (window.innerWidth+self.pageXOffset-17)) whichIt.left = ((window.innerWidth+self.pageXOffset)-whichIt.clip.width)-17;\n");
            sb1.Append("\t        if( (whichIt.top + whichIt.clip.height) >= (window.innerHeight+self.pageYOffset-17)) whichIt.top = ((window.innerHeight+self.pageYOffset)-whichIt.clip.height)-17;\n");
            sb1.Append("\t        return false;}\n");
            sb1.Append("\t    return false;\t}\n");
            // Mouse-up handler: clearing whichIt ends the drag, since moveIt does nothing without
            // a target.
            sb1.Append("\tfunction dropIt() {whichIt = null;\n");
            sb1.Append("\t    if(NS) window.releaseEvents (Event.MOUSEMOVE);\n");
            sb1.Append("\t    return true;\t}\n");
            // The NS branch calls captureEvents so that window-level mouse handlers receive the
            // events; the IE branch sets the same handlers on document.
            sb1.Append("\tif(NS) {window.captureEvents(Event.MOUSEUP|Event.MOUSEDOWN);\n");
            sb1.Append("\t\twindow.onmousedown = grabIt;\n");
            sb1.Append("\t \twindow.onmousemove = moveIt;\n");
            sb1.Append("\t\twindow.onmouseup = dropIt;\t}\n");
            sb1.Append("\tif(IE) {\n");
            sb1.Append("\t\tdocument.onmousedown = grabIt;\n");
            sb1.Append("\t \tdocument.onmousemove = moveIt;\n");
            sb1.Append("\t\tdocument.onmouseup = dropIt;\t}\n");
            // heartBeat runs on a 1 ms interval for the life of the page; the handle is kept in
            // the global action.
            sb1.Append("\tif(NS || IE) action = window.setInterval(\"heartBeat()\",1);\n");
            sb1.Append("\n");
            sb1.Append("\n");
            sb1.Append("\n");
            // The keyboard is written into the page while the script is parsed, as an absolutely
            // positioned DIV hidden with display:none. It must therefore run during page load;
            // showkeyboard only changes its display.
            sb1.Append("document.write ('    <DIV align=center id=\\\"softkeyboard\\\" name=\\\"softkeyboard\\\" style=\\\"position:absolute; left:300px; top:0px; width:517px; z-index:180;display:none\\\">');\n");
            sb1.Append("document.write ('  <table width=\\\"348\\\" border=\\\"0\\\" align=\\\"center\\\" cellpadding=\\\"3\\\" cellspacing=\\\"1\\\" bgcolor=\\\"#FF9900\\\">');\n");
            // A separate form named Calc holds the password input that collects keystrokes; the
            // other functions reach it as Calc.password, and its reset button restores that input
            // to empty.
            sb1.Append("document.write ('    <FORM name=Calc action=\\\"\\\" method=post autocomplete=\\\"off\\\">');\n");
            sb1.Append("document.write ('      <INPUT type=hidden value=ok name=action2>');\n");
            sb1.Append("document.write ('      <tr> ');\n");
            sb1.Append("document.write ('        <td align=\\\"left\\\" bgcolor=\\\"#FF9900\\\" align=\\\"center\\\"> <INPUT class=td1b type=password size=20 value=\\\"\\\" name=password> ');\n");
            // The finish button and the Enter key both call OverInput with the global curEditName,
            // so the target field must have been chosen through the link before finishing.
            sb1.Append("document.write ('          <INPUT class=button type=button value=输入完毕 name=\\\"Submit3\\\" onclick=\\\"OverInput(curEditName);\\\"> <INPUT class=button type=reset value=输错重来 name=\\\"Submit23\\\"> ');\n");
            sb1.Append("document.write ('          <input class=button type=button value=\\\"关闭\\\" name=\\\"Submit222\\\" onclick=\\\"closekeyboard(curEditName);\\\"> </td>');\n");
            sb1.Append("document.write ('      </tr>');\n");
            sb1.Append("document.write ('      <tr> ');\n");
            sb1.Append("document.write ('        <td align=\\\"center\\\" bgcolor=\\\"#FFFFFF\\\" align=\\\"center\\\"> <table align=\\\"center\\\" width=\\\"98%\\\" border=\\\"0\\\" cellspacing=\\\"0\\\" cellpadding=\\\"0\\\">');\n");
            sb1.Append("document.write ('            <tr align=\\\"left\\\" valign=\\\"middle\\\"> ');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'1\\');\\\" value=\\\" 1 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'2\\');\\\" value=\\\" 2 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'3\\');\\\" value=\\\" 3 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'4\\');\\\" value=\\\" 4 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'5\\');\\\" value=\\\" 5 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'6\\');\\\" value=\\\" 6 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'7\\');\\\" value=\\\" 7 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'8\\');\\\" value=\\\" 8 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'9\\');\\\" value=\\\" 9 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'0\\');\\\" value=\\\" 0 \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'-\\');\\\" value=\\\" - \\\"></td>');\n");
            sb1.Append("document.write ('              <td><input name=\\\"button10\\\" type=button value=\\\" BackSpace\\\" onclick=\\\"setpassvalue();\\\"> ');\n");
            sb1.Append("document.write ('              </td>');\n");
            sb1.Append("document.write ('              <td> </td>');\n");
            sb1.Append("document.write ('            </tr>');\n");
            sb1.Append("document.write ('            <tr align=\\\"left\\\" valign=\\\"middle\\\"> ');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'q\\');\\\" value=\\\" q \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'w\\');\\\" value=\\\" w \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'e\\');\\\" value=\\\" e \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'r\\');\\\" value=\\\" r \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'t\\');\\\" value=\\\" t \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'y\\');\\\" value=\\\" y \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'u\\');\\\" value=\\\" u \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'i\\');\\\" value=\\\" i \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'o\\');\\\" value=\\\" o \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'p\\');\\\" value=\\\" p \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button6\\\" type=button onClick=\\\"addValue(\\':\\');\\\" value=\\\" : \\\"></td>');\n");
            sb1.Append("document.write ('              <td><input name=\\\"button12\\\" type=button onclick=\\\"OverInput(curEditName);\\\" value=\\\"   Enter  \\\"> ');\n");
            sb1.Append("document.write ('              </td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                </td>');\n");
            sb1.Append("document.write ('            </tr>');\n");
            sb1.Append("document.write ('            <tr align=\\\"left\\\" valign=\\\"middle\\\"> ');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'a\\');\\\" value=\\\" a \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'s\\');\\\" value=\\\" s \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'d\\');\\\" value=\\\" d \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'f\\');\\\" value=\\\" f \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'g\\');\\\" value=\\\" g \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'h\\');\\\" value=\\\" h \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'j\\');\\\" value=\\\" j \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'k\\');\\\" value=\\\" k \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'l\\');\\\" value=\\\" l \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button8\\\" type=button onClick=\\\"addValue(\\'[\\');\\\" value=\\\" [ \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button9\\\" type=button onClick=\\\"addValue(\\']\\');\\\" value=\\\" ] \\\"></td>');\n");
            sb1.Append("document.write ('              <td colspan=\\\"2\\\"><input name=\\\"button9\\\" type=button onClick=\\\"setCapsLock();\\\" value=\\\"切换大/小写\\\"></td>');\n");
            sb1.Append("document.write ('            </tr>');\n");
            sb1.Append("document.write ('            <tr align=\\\"left\\\" valign=\\\"middle\\\"> ');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'z\\');\\\" value=\\\" z \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'x\\');\\\" value=\\\" x \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'c\\');\\\" value=\\\" c \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'v\\');\\\" value=\\\" v \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'b\\');\\\" value=\\\" b \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'n\\');\\\" value=\\\" n \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'m\\');\\\" value=\\\" m \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button3\\\" type=button onClick=\\\"addValue(\\'<\\');\\\" value=\\\" < \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button4\\\" type=button onClick=\\\"addValue(\\'>\\');\\\" value=\\\" > \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button5\\\" type=button onClick=\\\"addValue(\\'(\\');\\\" value=\\\" ( \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button7\\\" type=button onClick=\\\"addValue(\\')\\');\\\" value=\\\" ) \\\"></td>');\n");
            sb1.Append("document.write ('              <td colspan=\\\"2\\\"> ');\n");
            sb1.Append("document.write ('                <input name=\\\"showCapsLockValue\\\" type=reset  value=\\\"当前是小写 \\\"></td>');\n");
            sb1.Append("document.write ('            </tr>');\n");
            sb1.Append("document.write ('            <tr align=\\\"left\\\" valign=\\\"middle\\\"> ');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input name=\\\"button2\\\" type=button onClick=\\\"addValue(\\',\\');\\\" value=\\\" , \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'~\\');\\\" value=\\\" ~ \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'!\\');\\\" value=\\\" ! \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'@\\');\\\" value=\\\" @ \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'#\\');\\\" value=\\\" # \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'$\\');\\\" value=\\\" $ \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'%\\');\\\" value=\\\" % \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'^\\');\\\" value=\\\" ^ \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'*\\');\\\" value=\\\" * \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'|\\');\\\" value=\\\" | \\\"></td>');\n");
            sb1.Append("document.write ('              <td> ');\n");
            sb1.Append("document.write ('                <input type=button onclick=\\\"addValue(\\'?\\');\\\" value=\\\" ? \\\"></td>');\n");
            sb1.Append("document.write ('              <td colspan=\\\"2\\\"><input name=\\\"button\\\" type=button onClick=\\\"addValue(\\'=\\');\\\" value=\\\"    =     \\\"></td>');\n");
            sb1.Append("document.write ('            </tr>');\n");
            sb1.Append("document.write ('          </table></td>');\n");
            sb1.Append("document.write ('      </tr>');\n");
            sb1.Append("document.write ('    </FORM>');\n");
            sb1.Append("document.write ('  </table>');\n");
            sb1.Append("document.write ('</DIV>');\n");
            sb1.Append("\n");
            sb1.Append("//给输入的密码框添加新值\n");
            // Appends one character to the collecting field, uppercased when CapsLockValue is 1;
            // toUpperCase leaves digits and symbols unchanged.
            sb1.Append("\tfunction addValue(newValue)\n");
            sb1.Append("\t{\n");
            sb1.Append("\t\tif (CapsLockValue==0)\n");
            sb1.Append("\t\t{\n");
            sb1.Append("\t\t\tCalc.password.value += newValue;\n");
            sb1.Append("\t\t}\n");
            sb1.Append("\t\telse\n");
            sb1.Append("\t\t{\n");
            sb1.Append("\t\t\tCalc.password.value += newValue.toUpperCase();\n");
            sb1.Append("\t\t}\n");
            sb1.Append("\t}\n");
            sb1.Append("//实现BackSpace键的功能\n");
            // BackSpace keeps all but the last character; on an empty value substr(0,-1) yields an
            // empty string.
            sb1.Append("\tfunction setpassvalue()\n");
            sb1.Append("\t{\n");
            sb1.Append("\t\tvar longnum=Calc.password.value.length;\n");
            sb1.Append("\t\tvar num\n");
            sb1.Append("\t\tnum=Calc.password.value.substr(0,longnum-1);\n");
            sb1.Append("\t\tCalc.password.value=num;\n");
            sb1.Append("\t}\n");
            sb1.Append("//输入完毕\n");
            // theForm arrives as text, Form1 followed by a dot and the control's UniqueID; the
            // eval declares a local variable bound to the element that text names, then the
            // collected text is copied into it, the keyboard hidden and the collector emptied.
            sb1.Append("\tfunction OverInput(theForm)\n");
            sb1.Append("\t{\n");
            // If curEditName is still undefined, the evaluated text is var theForm=undefined; and
            // the assignment on the next line throws.
            sb1.Append("\t\teval(\"var theForm=\"+theForm+\";\");\n");
            sb1.Append("\t\t//m_pass.mempass.value=Calc.password.value;\n");
            sb1.Append("\t\ttheForm.value=Calc.password.value;\n");
            sb1.Append("\t\t\t//alert(theForm.value);\n");
            sb1.Append("\t\t//theForm.value=m_pass.mempass.value;\n");
            sb1.Append("\t\tsoftkeyboard.style.display=\"none\";\n");
            sb1.Append("\t\tCalc.password.value=\"\";\n");
            sb1.Append("\t}\n");
            sb1.Append("//关闭软键盘\n");
            // Hides the keyboard without touching the target field or the collected text, so
            // reopening it shows the same partial input.
            sb1.Append("\tfunction closekeyboard(theForm)\n");
            sb1.Append("\t{\n");
            sb1.Append("\t\t//eval(\"var theForm=\"+theForm+\";\");\n");
            sb1.Append("\t\t//theForm.value=\"\";\n");
            sb1.Append("\t\tsoftkeyboard.style.display=\"none\";\n");
            sb1.Append("\t\t//Calc.password.value=\"\";\n");
            sb1.Append("\n");
            sb1.Append("\t}\n");
            sb1.Append("//显示软键盘\n");
            // Takes no parameters; the argument passed from the link is ignored and only the DIV
            // is shown.
            sb1.Append("\tfunction showkeyboard()\n");
            sb1.Append("\t{\n");
            sb1.Append("\t\tsoftkeyboard.style.display=\"block\";\n");
            sb1.Append("\t}\n");
            sb1.Append("\n");
            sb1.Append("//设置是否大写的值\n");
            // Toggles CapsLockValue and rewrites the label of the showCapsLockValue input to show
            // the current case.
            sb1.Append("function setCapsLock()\n");
            sb1.Append("{\n");
            sb1.Append("\tif (CapsLockValue==0)\n");
            sb1.Append("\t{\n");
            sb1.Append("\t\tCapsLockValue=1\n");
            sb1.Append("\t\tCalc.showCapsLockValue.value=\"当前是大写 \";\n");
            sb1.Append("\t}\n");
            sb1.Append("\telse \n");
            sb1.Append("\t{\n");
            sb1.Append("\t\tCapsLockValue=0\n");
            sb1.Append("\t\tCalc.showCapsLockValue.value=\"当前是小写 \";\n");
            sb1.Append("\t}\n");
            sb1.Append("}\n");
            sb1.Append("//-->\n");
            sb1.Append("</SCRIPT>\n");

            #endregion
            #region tocurEdit.js
            // sb2 only declares the global curEditName, which the link below sets and OverInput
            // reads.
            StringBuilder sb2 = new StringBuilder();

            sb2.Append("<script>\n");
            sb2.Append("//定义当前需用软键盘的表单和控件的名称\n");
            sb2.Append("\tvar curEditName\n");
            sb2.Append("\t//curEditName=\"form1.Password\"\n");
            sb2.Append("</script>\n");
            #endregion
            // Both scripts hang on one key: sb2 is registered as a client script block and sb1 is
            // written straight to the HTTP response at the moment of the call, so later calls on
            // the same page add only their link. The response write needs HttpContext.Current,
            // that is, a request in progress.
            if (!Page.IsClientScriptBlockRegistered("SoftKeyset"))
            {
                Page.RegisterClientScriptBlock("SoftKeyset", sb2.ToString());
                System.Web.HttpContext.Current.Response.Write(sb1.ToString());
            }
            // An empty color falls back to #0000CC for the link text.
            if (strcolor == "")
            {
                strcolor = "#0000CC";
            }
            // The link records Form1 plus the TextBox's UniqueID in curEditName before showing the
            // keyboard, so the form must be reachable as Form1 and the control by its UniqueID for
            // OverInput to find it.
            Literal.Text = "<a onclick=\"curEditName='Form1." + TextBox.UniqueID + "';showkeyboard('Form1." + TextBox.UniqueID + "')\" style={cursor:hand;}><font color=\"" + strcolor + "\">使用软键盘</font></a>\n";

        }
        #endregion
        #region 字符计数器函数
        /// <summary>
        /// 字符计数器函数
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBox">需加字符计数器的表单控件</param>
        /// <param name="Literal">字数信息</param>
        /// <param name="StrLength">默认字符数</param>
        /// <param name="Type">进度条或字数输入（0：进度条，1：实例显示剩余字数）</param>
        public void AstrictTextArea(Page Page, TextBox TextBox, Literal Literal, int StrLength, int Type)
        {

            #region 进度条
            // Type 0 draws a bar whose width follows the share of the limit used; any other value
            // shows the remaining count in a read-only input. Both branches define a client
            // textCounter under the same key AstrictTextArea, so the first Type registered on a
            // page supplies the textCounter that every counter there calls.
            if (Type == 0)
            {

                StringBuilder sb1 = new StringBuilder();

                sb1.Append("<script type=\"text/JavaScript\">\n");
                sb1.Append("\n");
                sb1.Append("\n");
                sb1.Append("//more javascript from http://www.scripts.example\n");
                sb1.Append("\n");
                // Progress-bar counter: counter is the id of the bar, linecounter the id of the
                // text line beneath it, and maxlimit the limit in characters.
                sb1.Append("function textCounter(field,counter,maxlimit,linecounter) {\n");
                sb1.Append("\t// text width//\n");
                sb1.Append("\tvar fieldWidth =  parseInt(field.offsetWidth);\n");
                sb1.Append("\tvar charcnt = field.value.length;        \n");
                sb1.Append("\n");
                sb1.Append("\t// trim the extra text\n");
                // Typing past the limit cuts the value back to maxlimit characters; the bar is not
                // redrawn on that call but on the next key event.
                sb1.Append("\tif (charcnt > maxlimit) { \n");
                sb1.Append("\t\tfield.value = field.value.substring(0, maxlimit);\n");
                sb1.Append("\t}\n");
                sb1.Append("\n");
                sb1.Append("\telse { \n");
                sb1.Append("\t// progress bar percentage\n");
                // Share of the limit used, truncated to an integer: with a limit of 200 and 50
                // characters, 100 - (150*100)/200 = 25, so the bar covers a quarter of the field's
                // width.
                sb1.Append("\tvar percentage = parseInt(100 - (( maxlimit - charcnt) * 100)/maxlimit) ;\n");
                sb1.Append("\tdocument.getElementById(counter).style.width =  parseInt((fieldWidth*percentage)/100)+\"px\";\n");
                sb1.Append("\t//document.getElementById(counter).innerHTML=\"使用比: \"+percentage+\"% 已输入\"+charcnt+\"个字，总共可以输入\"+maxlimit+\"个字\"\n");
                sb1.Append("\tdocument.getElementById(linecounter).style.width =  parseInt(field.offsetWidth)+\"px\";\n");
                sb1.Append("\tdocument.getElementById(linecounter).innerHTML=\"使用比: \"+percentage+\"% 已输入 \"+charcnt+\" / \"+maxlimit+\" 个字\"\n");
                sb1.Append("\t// color correction on style from CCFFF -> CC0000\n");
                sb1.Append("\tsetcolor(document.getElementById(counter),percentage,\"background-color\");\n");
                sb1.Append("\t}\n");
                sb1.Append("}\n");
                sb1.Append("\n");
                sb1.Append("function setcolor(obj,percentage,prop){\n");
                // Red stays at 80% while green and blue fall with usage: 25% gives
                // rgb(80%,75%,75%), a full field rgb(80%,0%,0%).
                sb1.Append("\tobj.style[prop] = \"rgb(80%,\"+(100-percentage)+\"%,\"+(100-percentage)+\"%)\";\n");
                sb1.Append("}\n");
                sb1.Append("\n");
                sb1.Append("\t\t\t</script>\n");

                if (!Page.IsClientScriptBlockRegistered("AstrictTextArea"))
                {
                    Page.RegisterClientScriptBlock("AstrictTextArea", sb1.ToString());
                }

                // The same call is bound to keydown, keyup and focus, so the bar refreshes around
                // each keystroke and when the field is entered.
                TextBox.Attributes["onKeyDown"] = "textCounter(this,'progressbar1" + TextBox.UniqueID + "'," + StrLength.ToString() + ",'progressbar2" + TextBox.UniqueID + "')";
                TextBox.Attributes["onKeyUp"] = "textCounter(this,'progressbar1" + TextBox.UniqueID + "'," + StrLength.ToString() + ",'progressbar2" + TextBox.UniqueID + "')";
                TextBox.Attributes["onFocus"] = "textCounter(this,'progressbar1" + TextBox.UniqueID + "'," + StrLength.ToString() + ",'progressbar2" + TextBox.UniqueID + "')";


                StringBuilder sbh = new StringBuilder();
                // Both divs take their ids from the TextBox UniqueID, so several counters on one
                // page do not clash. The bar starts 1 px wide.
                sbh.Append("<div id=\"progressbar1" + TextBox.UniqueID + "\" style=\"PADDING-LEFT:5px;FONT-SIZE:12px;OVERFLOW:hidden;WIDTH:1px;COLOR:white;HEIGHT:14px;BACKGROUND-COLOR:navy\"></div>\n");
                sbh.Append("<div id=\"progressbar2" + TextBox.UniqueID + "\" style=\"PADDING-LEFT:5px;FONT-SIZE:12px;OVERFLOW:hidden;COLOR:white;HEIGHT:14px;BACKGROUND-COLOR:#99cc66\"></div>\n");
                // The inline call draws the starting state as the Literal renders; it relies on
                // textCounter being defined already, which the client script block provides
                // because it is emitted near the top of the form.
                sbh.Append("<script>textCounter(document.getElementById(\"" + TextBox.UniqueID + "\"),\"progressbar1" + TextBox.UniqueID + "\"," + StrLength.ToString() + ",\"progressbar2" + TextBox.UniqueID + "\")</script>\n");
                Literal.Text = sbh.ToString();
            }
            #endregion
            #region 剩余字数（Name="remLen"+控件ID）
            else
            {
                // Remaining-count variant: its script defines a three-argument textCounter that
                // takes the field and the count input as elements.
                StringBuilder sbh = new StringBuilder();
                sbh.Append("<script language=\"JavaScript\">\n");
                sbh.Append("<!-- Begin\n");
                sbh.Append("function textCounter(field, countfield, maxlimit) {\n");
                sbh.Append("if (field.value.length > maxlimit) \n");
                sbh.Append("field.value = field.value.substring(0,maxlimit);\n");
                sbh.Append("else \n");
                // The count is the limit minus the current length: a limit of 200 with 50
                // characters shows 150. Over the limit the value is cut and the count keeps its
                // previous number.
                sbh.Append("countfield.value = maxlimit - field.value.length;\n");
                sbh.Append("}\n");
                sbh.Append("// End -->\n");
                sbh.Append("\t\t</script>\n");

                if (!Page.IsClientScriptBlockRegistered("AstrictTextArea"))
                {
                    Page.RegisterClientScriptBlock("AstrictTextArea", sbh.ToString());
                }

                // Only keydown and keyup are bound in this variant, so the count shows the full
                // limit from the Literal's markup until a key is pressed.
                TextBox.Attributes["onKeyDown"] = "textCounter(document.getElementById(\"" + TextBox.UniqueID + "\"),document.getElementById(\"remLen" + TextBox.UniqueID + "\")," + StrLength.ToString() + ");";
                TextBox.Attributes["onKeyUp"] = "textCounter(document.getElementById(\"" + TextBox.UniqueID + "\"),document.getElementById(\"remLen" + TextBox.UniqueID + "\")," + StrLength.ToString() + ");";

                // The count input has size and maxlength 3, so it is laid out for limits up to
                // 999; its starting value is the full StrLength.
                Literal.Text = "共可输入" + StrLength.ToString() + "字，还剩 <input readonly type=\"text\" name=\"remLen" + TextBox.UniqueID + "\" size=\"3\" maxlength=\"3\" value=\"" + StrLength.ToString() + "\" class=\"editbox1\">字。\n";
            }
            #endregion
        }
        #endregion
        #region 关键字以列表10,列表20形式加入
        /// <summary>
        /// 关键字以列表10,列表20形式加入(源码打开)
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBoxText">需加关键字的表单控件</param>
        /// <param name="Literal">关键字类表信息</param>
        /// <param name="str">关键字列表</param>
        /// <param name="URL">可添加关键字的URL</param>
        /// <param name="strGD">更多关键字链接名</param>
        public void addKeyListFather(Page Page, TextBox TextBoxText, Literal Literal, string str, string URL, string strGD)
        {

            // Renders each keyword in str as a clickable item that adds it to TextBoxText, plus an
            // optional link that opens URL in a popup, and registers the add and delete helpers.
            // On the client, keywords in the box are separated by |.
            StringBuilder sbt = new StringBuilder();
            if (str != "")
            {
                char[] chrAb = new char[1];
                chrAb[0] = ',';
                // str is split on commas only and the items are not trimmed, so a, b yields a and
                // b with a leading space.
                string[] szkey = str.Split(chrAb);
                for (int i = 0; i < szkey.Length; i++)
                {
                    // Each keyword goes into a single-quoted script string and into the markup
                    // unescaped, so keywords must not contain a single quote. A keyword holding |
                    // adds several keywords in one click.
                    sbt.Append("【<font color='green' onclick=\"addKeyList(document.getElementById('" + TextBoxText.UniqueID.ToString() + "'),'" + szkey[i] + "')\" style=\"cursor:hand;\">" + szkey[i] + "</font>】\n");
                }
            }

            if (strGD == "")
            {
                strGD = "更多";
            }
            // The popup opens in a window named AuthorList, so repeated clicks reuse that window;
            // strGD, defaulted when empty, is the link text.
            if (URL != "")
            {
                sbt.Append("【<font color='green' onclick=\"window.open('" + URL + "', 'AuthorList', 'width=600,height=450,resizable=0,scrollbars=yes');\" style=\"cursor:hand;\">" + strGD + "</font>】\n");
            }

            Literal.Text = sbt.ToString();

            #region addKeyList(加入第一关键字事件)

            StringBuilder sbht = new StringBuilder();
            sbht.Append("<script language=\"javascript\">\n");
            sbht.Append("\n");
            sbht.Append("var oldKey=\"\";\n");
            // Adds each |-separated part of obj to KeyList, joining with | and skipping parts
            // already present. With KeyList holding a|b, adding b|c leaves a|b|c and alerts that b
            // was ignored.
            sbht.Append("function addKeyList(KeyList,obj)\n");
            sbht.Append("{\n");
            sbht.Append("    if(obj==\"\"){return false;}\n");
            sbht.Append("\n");
            sbht.Append("    var singleKey=obj.split(\"|\");\n");
            sbht.Append("    var ignoreKey=\"\";\n");
            sbht.Append("    for(i=0;i<singleKey.length;i++)\n");
            sbht.Append("    {\n");
            sbht.Append("        if(checkKeyKeyList(KeyList.value,singleKey[i]))\n");
            sbht.Append("        {\n");
            sbht.Append("            ignoreKey=ignoreKey+singleKey[i]+\" \"\n");
            sbht.Append("        }\n");
            sbht.Append("        else\n");
            sbht.Append("        {   if(KeyList.value==\"\")\n");
            sbht.Append("\t\t\t{\n");
            sbht.Append("\t\t\t\tKeyList.value=singleKey[i];\n");
            sbht.Append("\t\t\t}\n");
            sbht.Append("\t\t\telse\n");
            sbht.Append("\t\t\t{\n");
            sbht.Append("\t\t\t\tKeyList.value=KeyList.value+\"|\"+singleKey[i];\n");
            sbht.Append("\t\t\t}            \n");
            sbht.Append("        }\n");
            sbht.Append("    }\n");
            sbht.Append("    if(ignoreKey!=\"\")\n");
            sbht.Append("    {\n");
            sbht.Append("        alert(ignoreKey+\" 关键字已经存在，此操作已经忽略！\");\n");
            sbht.Append("    }\n");
            sbht.Append("}\n");
            sbht.Append("\n");
            // num 0, an empty list or a lone | clears the list; otherwise the last entry and the
            // separator before it are removed.
            sbht.Append("function delKeyList(KeyList,num)\n");
            sbht.Append("{\n");
            sbht.Append("    if (num==0 || KeyList.value==\"\" || KeyList.value==\"|\")\n");
            sbht.Append("    {\n");
            sbht.Append("       \n");
            sbht.Append("        KeyList.value=\"\";\n");
            sbht.Append("        return false;\n");
            sbht.Append("    }\n");
            sbht.Append("\n");
            sbht.Append("    var strDel=KeyList.value;\n");
            sbht.Append("    var s=strDel.split(\"|\");\n");
            // For a|b|c the last part c has length 1, so substring(0, 5-1-1) gives a|b. With a
            // single entry a the end index is -1, which substring treats as 0, so the list becomes
            // empty.
            sbht.Append("    KeyList.value=strDel.substring(0,strDel.length-s[s.length-1].length-1);\n");
            sbht.Append("}\n");
            sbht.Append("\n");
            // True when the whole list equals thisKey or any |-separated part does; the comparison
            // is exact and case-sensitive.
            sbht.Append("function checkKeyKeyList(Keylist,thisKey)\n");
            sbht.Append("{\n");
            sbht.Append("  if (Keylist==thisKey){\n");
            sbht.Append("        return true;\n");
            sbht.Append("  }\n");
            sbht.Append("  else{\n");
            sbht.Append("    var s=Keylist.split(\"|\");\n");
            sbht.Append("    for (j=0;j<s.length;j++){\n");
            sbht.Append("        if(s[j]==thisKey)\n");
            sbht.Append("            return true;\n");
            sbht.Append("    }\n");
            sbht.Append("    return false;\n");
            sbht.Append("  }\n");
            sbht.Append("}\n");
            sbht.Append("</script>\n");
            #endregion

            // All addKeyListFather overloads register under the key addKeyList, each with its own
            // script text, so on one page only the first variant registered is emitted and later
            // calls add only their Literal markup.
            if (!Page.IsClientScriptBlockRegistered("addKeyList"))
            {

                Page.RegisterStartupScript("addKeyList", sbht.ToString());

            }
        }
        /// <summary>
        /// 关键字以列表10,列表20形式加入(源码打开)(有自定义slipkey)
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBoxText">需加关键字的表单控件</param>
        /// <param name="Literal">关键字类表信息</param>
        /// <param name="str">关键字列表</param>
        /// <param name="URL">可添加关键字的URL</param>
        /// <param name="strGD">更多关键字链接名</param>
        /// <param name="slipkey">关键字分隔符</param>
        public void addKeyListFather(Page Page, TextBox TextBoxText, Literal Literal, string str, string URL, string strGD, string slipkey)
        {

            // Same as the first overload but with slipkey as the separator inside the script; the
            // server-side list in str is still split on commas.
            StringBuilder sbt = new StringBuilder();
            if (str != "")
            {
                char[] chrAb = new char[1];
                chrAb[0] = ',';
                string[] szkey = str.Split(chrAb);
                for (int i = 0; i < szkey.Length; i++)
                {
                    sbt.Append("【<font color='green' onclick=\"addKeyList(document.getElementById('" + TextBoxText.UniqueID.ToString() + "'),'" + szkey[i] + "')\" style=\"cursor:hand;\">" + szkey[i] + "</font>】\n");
                }
            }

            if (strGD == "")
            {
                strGD = "更多";
            }
            if (URL != "")
            {
                sbt.Append("【<font color='green' onclick=\"window.open('" + URL + "', 'AuthorList', 'width=600,height=450,resizable=0,scrollbars=yes');\" style=\"cursor:hand;\">" + strGD + "</font>】\n");
            }

            Literal.Text = sbt.ToString();


            #region addKeyList(加入第一关键字事件)

            StringBuilder sbht = new StringBuilder();
            sbht.Append("<script language=\"javascript\">\n");
            sbht.Append("\n");
            sbht.Append("var oldKey=\"\";\n");
            sbht.Append("function addKeyList(KeyList,obj)\n");
            sbht.Append("{\n");
            sbht.Append("    if(obj==\"\"){return false;}\n");
            sbht.Append("\n");
            // slipkey is pasted into double-quoted script strings and used by split as literal
            // text, so it must not contain a double quote or backslash.
            sbht.Append("    var singleKey=obj.split(\"" + slipkey + "\");\n");
            sbht.Append("    var ignoreKey=\"\";\n");
            sbht.Append("    for(i=0;i<singleKey.length;i++)\n");
            sbht.Append("    {\n");
            sbht.Append("        if(checkKeyKeyList(KeyList.value,singleKey[i]))\n");
            sbht.Append("        {\n");
            sbht.Append("            ignoreKey=ignoreKey+singleKey[i]+\" \"\n");
            sbht.Append("        }\n");
            sbht.Append("        else\n");
            sbht.Append("        {   if(KeyList.value==\"\")\n");
            sbht.Append("\t\t\t{\n");
            sbht.Append("\t\t\t\tKeyList.value=singleKey[i];\n");
            sbht.Append("\t\t\t}\n");
            sbht.Append("\t\t\telse\n");
            sbht.Append("\t\t\t{\n");
            sbht.Append("\t\t\t\tKeyList.value=KeyList.value+\"" + slipkey + "\"+singleKey[i];\n");
            sbht.Append("\t\t\t}            \n");
            sbht.Append("        }\n");
            sbht.Append("    }\n");
            sbht.Append("    if(ignoreKey!=\"\")\n");
            sbht.Append("    {\n");
            sbht.Append("        alert(ignoreKey+\" 关键字已经存在，此操作已经忽略！\");\n");
            sbht.Append("    }\n");
            sbht.Append("}\n");
            sbht.Append("\n");
            sbht.Append("function delKeyList(KeyList,num)\n");
            sbht.Append("{\n");
            sbht.Append("    if (num==0 || KeyList.value==\"\" || KeyList.value==\"" + slipkey + "\")\n");
            sbht.Append("    {\n");
            sbht.Append("       \n");
            sbht.Append("        KeyList.value=\"\";\n");
            sbht.Append("        return false;\n");
            sbht.Append("    }\n");
            sbht.Append("\n");
            sbht.Append("    var strDel=KeyList.value;\n");
            sbht.Append("    var s=strDel.split(\"" + slipkey + "\");\n");
            // The trailing -1 accounts for one separator character.
            sbht.Append("    KeyList.value=strDel.substring(0,strDel.length-s[s.length-1].length-1);\n");
            sbht.Append("}\n");
            sbht.Append("\n");
            sbht.Append("function checkKeyKeyList(Keylist,thisKey)\n");
            sbht.Append("{\n");
            sbht.Append("  if (Keylist==thisKey){\n");
            sbht.Append("        return true;\n");
            sbht.Append("  }\n");
            sbht.Append("  else{\n");
            sbht.Append("    var s=Keylist.split(\"" + slipkey + "\");\n");
            sbht.Append("    for (j=0;j<s.length;j++){\n");
            sbht.Append("        if(s[j]==thisKey)\n");
            sbht.Append("            return true;\n");
            sbht.Append("    }\n");
            sbht.Append("    return false;\n");
            sbht.Append("  }\n");
            sbht.Append("}\n");
            sbht.Append("</script>\n");
            #endregion

            if (!Page.IsClientScriptBlockRegistered("addKeyList"))
            {

                Page.RegisterStartupScript("addKeyList", sbht.ToString());

            }
        }
        /// <summary>
        /// 关键字以列表10,列表20形式加入(源码打开)(有自定义value value为逗号分开,但其中不能有逗号)
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBoxText">需加关键字的表单Text控件</param>
        /// <param name="TextBoxValue">需加关键字的表单Value控件</param>
        /// <param name="Literal">关键字类表信息</param>	
        /// <param name="str">关键字列表</param>
        /// <param name="strValue">关键字Value列表</param>
        /// <param name="URL">可添加关键字的URL</param>
        /// <param name="strGD">更多关键字链接名</param>
        public void addKeyListFather(Page Page, TextBox TextBoxText, TextBox TextBoxValue, Literal Literal, string str, string strValue, string URL, string strGD)
        {
            // Both boxes become read-only so the user changes them only through the keyword items,
            // which keeps the text list and the value list in the same order.
            TextBoxText.ReadOnly = true;
            TextBoxValue.ReadOnly = true;

            StringBuilder sbt = new StringBuilder();
            if (str != "")
            {
                char[] chrAb = new char[1];
                chrAb[0] = ',';
                // Leading and trailing commas are trimmed and items are paired by position, so
                // strValue needs at least as many items as str or the indexing below throws
                // IndexOutOfRangeException. With str Red,Blue and strValue 1,2, clicking Blue adds
                // Blue to the text box and 2 to the value box.
                string[] szkey = str.Trim(',').Split(chrAb);
                string[] szKeyValue = strValue.Trim(',').Split(chrAb);
                for (int i = 0; i < szkey.Length; i++)
                {
                    sbt.Append("【<font color='green' onclick=\"addKeyList(document.getElementById('" + TextBoxText.UniqueID.ToString() + "'),'" + szkey[i] + "',document.getElementById('" + TextBoxValue.UniqueID.ToString() + "'),'" + szKeyValue[i] + "')\" style=\"cursor:hand;\">" + szkey[i] + "</font>】\n");
                }
            }

            if (strGD == "")
            {
                strGD = "更多";
            }
            if (URL != "")
            {
                sbt.Append("【<font color='green' onclick=\"window.open('" + URL + "', 'AuthorList', 'width=600,height=450,resizable=0,scrollbars=yes');\" style=\"cursor:hand;\">" + strGD + "</font>】\n");
            }

            Literal.Text = sbt.ToString();

            #region addKeyList(加入第一关键字事件)

            StringBuilder sbht = new StringBuilder();
            sbht.Append("<script language=\"javascript\">\n");
            sbht.Append("\n");
            sbht.Append("var oldKey=\"\";\n");
            // Adds text and value in parallel using index i of each split; a part already present
            // is skipped together with its value, keeping both lists aligned.
            sbht.Append("function addKeyList(KeyList,obj,KeyListValue,objValue)\n");
            sbht.Append("{\n");
            sbht.Append("    if(obj==\"\"){return false;}\n");
            sbht.Append("\n");
            sbht.Append("    var singleKey=obj.split(\"|\");\n");
            sbht.Append("    var singleKeyValue=objValue.split(\"|\");\n");
            sbht.Append("    var ignoreKey=\"\";\n");
            sbht.Append("    for(i=0;i<singleKey.length;i++)\n");
            sbht.Append("    {\n");
            sbht.Append("        if(checkKeyKeyList(KeyList.value,singleKey[i]))\n");
            sbht.Append("        {\n");
            sbht.Append("            ignoreKey=ignoreKey+singleKey[i]+\" \"\n");
            sbht.Append("        }\n");
            sbht.Append("        else\n");
            sbht.Append("        {   if(KeyList.value==\"\")\n");
            sbht.Append("\t\t\t{\n");
            sbht.Append("\t\t\t\tKeyList.value=singleKey[i];\n");
            sbht.Append("\t\t\t\tKeyListValue.value=singleKeyValue[i];\n");
            sbht.Append("\t\t\t}\n");
            sbht.Append("\t\t\telse\n");
            sbht.Append("\t\t\t{\n");
            sbht.Append("\t\t\t\tKeyList.value=KeyList.value+\"|\"+singleKey[i];\n");
            sbht.Append("\t\t\t\tKeyListValue.value=KeyListValue.value+\"|\"+singleKeyValue[i];\n");
            sbht.Append("\t\t\t}            \n");
            sbht.Append("        }\n");
            sbht.Append("    }\n");
            sbht.Append("    if(ignoreKey!=\"\")\n");
            sbht.Append("    {\n");
            sbht.Append("        alert(ignoreKey+\" 关键字已经存在，此操作已经忽略！\");\n");
            sbht.Append("    }\n");
            sbht.Append("}\n");
            sbht.Append("\n");
            // In this variant delKeyList edits only the one box passed to it.
            sbht.Append("function delKeyList(KeyList,num)\n");
            sbht.Append("{\n");
            sbht.Append("    if (num==0 || KeyList.value==\"\" || KeyList.value==\"|\")\n");
            sbht.Append("    {\n");
            sbht.Append("       \n");
            sbht.Append("        KeyList.value=\"\";\n");
            sbht.Append("        return false;\n");
            sbht.Append("    }\n");
            sbht.Append("\n");
            sbht.Append("    var strDel=KeyList.value;\n");
            sbht.Append("    var s=strDel.split(\"|\");\n");
            sbht.Append("    KeyList.value=strDel.substring(0,strDel.length-s[s.length-1].length-1);\n");
            sbht.Append("}\n");
            sbht.Append("\n");
            sbht.Append("function checkKeyKeyList(Keylist,thisKey)\n");
            sbht.Append("{\n");
            sbht.Append("  if (Keylist==thisKey){\n");
            sbht.Append("        return true;\n");
            sbht.Append("  }\n");
            sbht.Append("  else{\n");
            sbht.Append("    var s=Keylist.split(\"|\");\n");
            sbht.Append("    for (j=0;j<s.length;j++){\n");
            sbht.Append("        if(s[j]==thisKey)\n");
            sbht.Append("            return true;\n");
            sbht.Append("    }\n");
            sbht.Append("    return false;\n");
            sbht.Append("  }\n");
            sbht.Append("}\n");
            sbht.Append("</script>\n");
            #endregion

            if (!Page.IsClientScriptBlockRegistered("addKeyList"))
            {

                Page.RegisterStartupScript("addKeyList", sbht.ToString());

            }
        }
        /// <summary>
        /// 关键字【加入、删除】的子页面使用(不可以打开源码模式下开发子页面)
        /// Keyword:加入子页面后的Text控件
        /// KeyList:本类中使用的表单控件ID属性
        /// myform:FormID
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBoxText">需加关键字的表单Text控件</param>
        /// <param name="Literal">关键字类表信息</param>
        /// <param name="openerTextBox">加入到父窗口的表单控件</param>
        public void addKeyListSon(Page Page, TextBox TextBoxText, Literal Literal, string openerTextBox)
        {
            // Child-page variant: the Literal gets delete-last and delete-all buttons, and the
            // script edits a text box in the window that opened this page, through opener,
            // mirroring the result in TextBoxText.
            Literal.Text = "<input type='button' name='del1' onclick='del(1)' value='删除最后'> <input type='button' name='del2' onclick='del(0)' value='删除全部'>\n";
            StringBuilder sb = new StringBuilder();
            sb.Append("<script language=\"javascript\">\n");
            // Runs once as the startup script loads, copying the opener's current list into the
            // local box. The words Keyword, KeyList and myform in this text are placeholders
            // replaced further down.
            sb.Append("document.getElementById('KeyList').value=opener.myform.Keyword.value;\n");
            sb.Append("var oldKey=\"\";\n");
            sb.Append("function add(obj)\n");
            sb.Append("{\n");
            sb.Append("    if(obj==\"\"){return false;}\n");
            // When the opener's box is empty, obj is stored whole without splitting or duplicate
            // checks, so a first click on a|a stores a|a.
            sb.Append("    if(opener.myform.Keyword.value==\"\")\n");
            sb.Append("    {\n");
            sb.Append("        opener.myform.Keyword.value=obj;\n");
            sb.Append("        document.getElementById('KeyList').value=opener.myform.Keyword.value;\n");
            sb.Append("        return false;\n");
            sb.Append("    }\n");
            sb.Append("    var singleKey=obj.split(\"|\");\n");
            sb.Append("    var ignoreKey=\"\";\n");
            sb.Append("    for(i=0;i<singleKey.length;i++)\n");
            sb.Append("    {\n");
            sb.Append("        if(checkKey(opener.myform.Keyword.value,singleKey[i]))\n");
            sb.Append("        {\n");
            sb.Append("            ignoreKey=ignoreKey+singleKey[i]+\" \"\n");
            sb.Append("        }\n");
            sb.Append("        else\n");
            sb.Append("        {\n");
            // Only new parts are appended with a | separator, and the local box is refreshed after
            // each one.
            sb.Append("            opener.myform.Keyword.value=opener.myform.Keyword.value+\"|\"+singleKey[i];\n");
            sb.Append("            document.getElementById('KeyList').value=opener.myform.Keyword.value;\n");
            sb.Append("        }\n");
            sb.Append("    }\n");
            sb.Append("    if(ignoreKey!=\"\")\n");
            sb.Append("    {\n");
            sb.Append("        alert(ignoreKey+\" 关键字已经存在，此操作已经忽略！\");\n");
            sb.Append("    }\n");
            sb.Append("}\n");
            sb.Append("\n");
            // del(0) clears both boxes; del(1) removes the last entry of the opener's list the
            // same way delKeyList does, then copies the result into the local box.
            sb.Append("function del(num)\n");
            sb.Append("{\n");
            sb.Append("    if (num==0 || opener.myform.Keyword.value==\"\" || opener.myform.Keyword.value==\"|\")\n");
            sb.Append("    {\n");
            sb.Append("        opener.myform.Keyword.value=\"\";\n");
            sb.Append("        document.getElementById('KeyList').value=\"\";\n");
            sb.Append("        return false;\n");
            sb.Append("    }\n");
            sb.Append("\n");
            sb.Append("    var strDel=opener.myform.Keyword.value;\n");
            sb.Append("    var s=strDel.split(\"|\");\n");
            sb.Append("    opener.myform.Keyword.value=strDel.substring(0,strDel.length-s[s.length-1].length-1);\n");
            sb.Append("    document.getElementById('KeyList').value=opener.myform.Keyword.value;\n");
            sb.Append("}\n");
            sb.Append("\n");
            sb.Append("function checkKey(Keylist,thisKey)\n");
            sb.Append("{\n");
            sb.Append("  if (Keylist==thisKey){\n");
            sb.Append("        return true;\n");
            sb.Append("  }\n");
            sb.Append("  else{\n");
            sb.Append("    var s=Keylist.split(\"|\");\n");
            sb.Append("    for (j=0;j<s.length;j++){\n");
            sb.Append("        if(s[j]==thisKey)\n");
            sb.Append("            return true;\n");
            sb.Append("    }\n");
            sb.Append("    return false;\n");
            sb.Append("  }\n");
            sb.Append("}\n");
            sb.Append("</script>\n");

            // StringBuilder.Replace swaps every occurrence in the script text. The checkKey
            // parameter is spelt Keylist with a lower-case l, so the KeyList replacement leaves it
            // alone. Keyword is replaced first, so an openerTextBox value containing KeyList or
            // myform would be rewritten by the later calls.
            sb.Replace("Keyword", openerTextBox.ToString());
            sb.Replace("KeyList", TextBoxText.UniqueID.ToString());
            sb.Replace("myform", "Form1");
            if (!Page.IsClientScriptBlockRegistered("addKeyList"))
            {

                Page.RegisterStartupScript("addKeyList", sb.ToString());

            }
        }
        /// <summary>
        /// 关键字【删除、加入】的子页面使用(可以打开源码模式下开发子页面)
        /// KeyList:本类中使用的表单控件ID属性
        /// myform:FormID
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBoxText">需加关键字的表单Text控件</param>
        /// <param name="Literal">关键字类表信息</param>
        /// <param name="openerTextBoxText">加入到父窗口的表单控件</param>
        /// <param name="openerTextBoxValue">加入到父窗口的表单控件</param>
        public void addKeyListSon(Page Page, TextBox TextBoxText, Literal Literal, string openerTextBoxText, string openerTextBoxValue)
        {
            // Two-list child variant: opener field names are inserted directly, and add and del
            // keep the opener's text list and value list in step.
            Literal.Text = "<input type='button' name='del1' onclick='del(1)' value='删除最后'> <input type='button' name='del2' onclick='del(0)' value='删除全部'>\n";

            StringBuilder sb = new StringBuilder();
            sb.Append("<script language=\"javascript\">\n");
            // After the replacement below the opener's form is addressed as opener.Form1, so the
            // parent page's form must be named Form1.
            sb.Append("document.getElementById('KeyList').value=opener.myform." + openerTextBoxText.ToString() + ".value;\n");
            sb.Append("var oldKey=\"\";\n");
            sb.Append("function add(obj,objValue)\n");
            sb.Append("{\n");
            sb.Append("    if(obj==\"\"){return false;}\n");
            sb.Append("    if(opener.myform." + openerTextBoxText.ToString() + ".value==\"\")\n");
            sb.Append("    {\n");
            sb.Append("        opener.myform." + openerTextBoxText.ToString() + ".value=obj;\n");
            sb.Append("        opener.myform." + openerTextBoxValue.ToString() + ".value=objValue;\n");
            sb.Append("        document.getElementById('KeyList').value=opener.myform." + openerTextBoxText.ToString() + ".value;\n");
            sb.Append("        return false;\n");
            sb.Append("    }\n");
            sb.Append("    var singleKey=obj.split(\"|\");\n");
            sb.Append("    var singleKeyValue=objValue.split(\"|\");\n");
            sb.Append("    var ignoreKey=\"\";\n");
            sb.Append("    for(i=0;i<singleKey.length;i++)\n");
            sb.Append("    {\n");
            sb.Append("        if(checkKey(opener.myform." + openerTextBoxText.ToString() + ".value,singleKey[i]))\n");
            sb.Append("        {\n");
            sb.Append("            ignoreKey=ignoreKey+singleKey[i]+\" \"\n");
            sb.Append("        }\n");
            sb.Append("        else\n");
            sb.Append("        {\n");
            sb.Append("            opener.myform." + openerTextBoxText.ToString() + ".value=opener.myform." + openerTextBoxText.ToString() + ".value+\"|\"+singleKey[i];\n");
            sb.Append("            opener.myform." + openerTextBoxValue.ToString() + ".value=opener.myform." + openerTextBoxValue.ToString() + ".value+\"|\"+singleKeyValue[i];\n");
            sb.Append("            document.getElementById('KeyList').value=opener.myform." + openerTextBoxText.ToString() + ".value;\n");
            sb.Append("        }\n");
            sb.Append("    }\n");
            sb.Append("    if(ignoreKey!=\"\")\n");
            sb.Append("    {\n");
            sb.Append("        alert(ignoreKey+\" 关键字已经存在，此操作已经忽略！\");\n");
            sb.Append("    }\n");
            sb.Append("}\n");
            sb.Append("\n");
            // del(1) trims the last entry of the opener's text list and, separately, of its value
            // list, each by the length of its own last part.
            sb.Append("function del(num)\n");
            sb.Append("{\n");
            sb.Append("    if (num==0 || opener.myform." + openerTextBoxText.ToString() + ".value==\"\" || opener.myform." + openerTextBoxText.ToString() + ".value==\"|\")\n");
            sb.Append("    {\n");
            sb.Append("        opener.myform." + openerTextBoxText.ToString() + ".value=\"\";\n");
            sb.Append("        opener.myform." + openerTextBoxValue.ToString() + ".value=\"\";\n");
            sb.Append("        document.getElementById('KeyList').value=\"\";\n");
            sb.Append("        return false;\n");
            sb.Append("    }\n");
            sb.Append("\n");
            sb.Append("    var strDel=opener.myform." + openerTextBoxText.ToString() + ".value;\n");
            sb.Append("    var s=strDel.split(\"|\");\n");
            sb.Append("    opener.myform." + openerTextBoxText.ToString() + ".value=strDel.substring(0,strDel.length-s[s.length-1].length-1);\n");
            sb.Append("    document.getElementById('KeyList').value=opener.myform." + openerTextBoxText.ToString() + ".value;\n");
            sb.Append("    strDel=opener.myform." + openerTextBoxValue.ToString() + ".value;\n");
            sb.Append("    s=strDel.split(\"|\");\n");
            sb.Append("    opener.myform." + openerTextBoxValue.ToString() + ".value=strDel.substring(0,strDel.length-s[s.length-1].length-1);\n");
            sb.Append("    document.getElementById('KeyList').value=opener.myform." + openerTextBoxText.ToString() + ".value;\n");
            sb.Append("}\n");
            sb.Append("\n");
            sb.Append("function checkKey(Keylist,thisKey)\n");
            sb.Append("{\n");
            sb.Append("  if (Keylist==thisKey){\n");
            sb.Append("        return true;\n");
            sb.Append("  }\n");
            sb.Append("  else{\n");
            sb.Append("    var s=Keylist.split(\"|\");\n");
            sb.Append("    for (j=0;j<s.length;j++){\n");
            sb.Append("        if(s[j]==thisKey)\n");
            sb.Append("            return true;\n");
            sb.Append("    }\n");
            sb.Append("    return false;\n");
            sb.Append("  }\n");
            sb.Append("}\n");
            sb.Append("</script>\n");

            // Only KeyList and myform are replaced here; the opener field names are already in the
            // text, so a name containing either word is rewritten as well.
            sb.Replace("KeyList", TextBoxText.UniqueID.ToString());
            sb.Replace("myform", "Form1");
            if (!Page.IsClientScriptBlockRegistered("addKeyList"))
            {

                Page.RegisterStartupScript("addKeyList", sb.ToString());

            }
        }
        #endregion
        #region 照片地址弹出窗口
        /// <summary>
        /// Adds buttons that manage a ListBox of picture addresses in the browser: choosing from a
        /// modal dialog at URL, adding or editing an address by prompt, and deleting the selected
        /// one. Options are created and removed only on the client.
        /// </summary>
        public void PhotoUrlListBox(Page Page, ListBox ListBox, Literal Literal, string URL, string ButtonName)
        {
            if (ButtonName == "")
            {
                ButtonName = "从已上传图片中选择";
            }

            Literal.Text = "<input type='button' name='photoselect' value='" + ButtonName + "' onclick='SelectPhotoListBox()'><br><br>                    <input type='button' name='addurl' value='添加外部地址' onclick='AddUrl();'><br>                    <input type='button' name='modifyurl' value='修改当前地址' onclick='return ModifyUrl();'><br>                    <input type='button' name='delurl' value='删除当前地址' onclick='DelUrl();'>\n";

            StringBuilder sb = new StringBuilder();
            sb.Append("<script language = 'JavaScript'>\n");
            sb.Append("function SelectPhotoListBox(){\n");
            // showModalDialog returns what the dialog page sets as its return value, expected as a
            // string of the form address|other; a dialog closed without a value fails the
            // arr!=null test and adds nothing.
            sb.Append("  var arr=showModalDialog('" + URL + "', '', 'dialogWidth:820px; dialogHeight:600px; help: no; scroll: yes; status: no');\n");
            sb.Append("  if(arr!=null){\n");
            sb.Append("    var ss=arr.split('|');\n");
            sb.Append("    var strPhotoUrl=ss[0];\n");
            // The option text is a label numbered from the option count plus one, a |, and the
            // address: with two options present the new one is numbered 3. The option value is the
            // address alone.
            sb.Append("    var url='图片地址'+(document.Form1." + ListBox.UniqueID.ToString() + ".length+1)+'|'+strPhotoUrl;\n");
            sb.Append("    document.Form1." + ListBox.UniqueID.ToString() + ".options[document.Form1." + ListBox.UniqueID.ToString() + ".length]=new Option(url,ss[0]);\n");
            sb.Append("  }\n");
            sb.Append("}\n");
            sb.Append("function AddUrl(){\n");
            sb.Append("  var thisurl='图片地址'+(document.Form1." + ListBox.UniqueID.ToString() + ".length+1)+'|http://'; \n");
            sb.Append("  var url=prompt('请输入图片地址名称和链接，中间用“|”隔开：',thisurl);\n");
            sb.Append("  if(url!=null&&url!=''){document.Form1." + ListBox.UniqueID.ToString() + ".options[document.Form1." + ListBox.UniqueID.ToString() + ".length]=new Option(url,url);}\n");
            sb.Append("}\n");
            sb.Append("function ModifyUrl(){\n");
            sb.Append("  if(document.Form1." + ListBox.UniqueID.ToString() + ".length==0) return false;\n");
            sb.Append("  var thisurl=document.Form1." + ListBox.UniqueID.ToString() + ".value; \n");
            sb.Append("  if (thisurl=='') {alert('请先选择一个图片地址，再点修改按钮！');return false;}\n");
            sb.Append("  var url=prompt('请输入图片地址名称和链接，中间用“|”隔开：',thisurl);\n");
            // A new Option replaces the selected one only when the input is non-empty and differs
            // from the current value; its text and value are both the entered string.
            sb.Append("  if(url!=thisurl&&url!=null&&url!=''){document.Form1." + ListBox.UniqueID.ToString() + ".options[document.Form1." + ListBox.UniqueID.ToString() + ".selectedIndex]=new Option(url,url);}\n");
            sb.Append("}\n");
            sb.Append("function DelUrl(){\n");
            sb.Append("  if(document.Form1." + ListBox.UniqueID.ToString() + ".length==0) return false;\n");
            sb.Append("  var thisurl=document.Form1." + ListBox.UniqueID.ToString() + ".value; \n");
            sb.Append("  if (thisurl=='') {alert('请先选择一个图片地址，再点删除按钮！');return false;}\n");
            // Assigning null to an options slot removes that option from the list.
            sb.Append("  document.Form1." + ListBox.UniqueID.ToString() + ".options[document.Form1." + ListBox.UniqueID.ToString() + ".selectedIndex]=null;\n");
            sb.Append("}\n");
            sb.Append("</script>\n");
            // These replacements rename the local variable strPhotoUrl in both places it occurs,
            // so the script stays consistent; nothing else in the text contains either word.
            sb.Replace("PhotoUrl", ListBox.UniqueID.ToString());
            sb.Replace("PhotoThumb", ListBox.UniqueID.ToString());

            // The script is built around one ListBox's UniqueID and registered once under
            // PhotoUrlListBox, so only the first ListBox passed on a page is wired to these
            // functions.
            if (!Page.IsClientScriptBlockRegistered("PhotoUrlListBox"))
            {
                Page.RegisterStartupScript("PhotoUrlListBox", sb.ToString());
            }
        }
        #endregion
        #region 照片地址弹出窗口
        /// <summary>
        /// Adds a button that opens URL in a modal dialog and writes the dialog's result into the
        /// TextBox: the part before the first | as the value and the part after it as the tooltip.
        /// </summary>
        public void SelectPhotoTextBox(Page Page, TextBox TextBox, Literal Literal, string URL, string ButtonName, string dialogWidth, string dialogHeight, bool scroll, string ClassName)
        {
            if (ButtonName == "")
            {
                ButtonName = "从已上传图片中选择";

            }
            if (dialogWidth == "")
            {
                dialogWidth = "820";
            }
            if (dialogHeight == "")
            {
                dialogHeight = "600";
            }
            // The scroll flag becomes the yes or no text that a showModalDialog feature string
            // uses.
            string strscroll = "no";
            if (scroll == true)
            {
                strscroll = "yes";
            }

            // All dialog settings travel as arguments in the button's onclick, so one registered
            // function serves every TextBox set up through this overload.
            Literal.Text = "<input type='button' name='Button2'  class='" + ClassName + "'  value='" + ButtonName + "' onclick=\"SelectPhotoTextBox(document.getElementById('" + TextBox.UniqueID.ToString() + "'),'" + URL + "','" + dialogWidth + "','" + dialogHeight + "','" + strscroll + "')\">\n";


            StringBuilder sb = new StringBuilder();
            sb.Append("<script language = 'JavaScript'>\n");
            sb.Append("function SelectPhotoTextBox(obj,URL,dialogWidth,dialogHeight,scroll){\n");
            sb.Append("  var arr=showModalDialog('' + URL + '', '', 'dialogWidth:' + dialogWidth + 'px; dialogHeight:' + dialogHeight + 'px; help: no; scroll: ' + scroll + '; status: no');\n");
            sb.Append("  if(arr!=null){\n");
            sb.Append("    var ss=arr.split('|');\n");
            sb.Append("    var strTextBox1=ss[0];\n");
            // With a result of pic.jpg|Sunset the box gets value pic.jpg and title Sunset; a
            // result without | sets the title from an undefined second part.
            sb.Append("    obj.value=ss[0];  \n");
            sb.Append("    obj.title=ss[1];  }\n");
            sb.Append("}\n");
            sb.Append("</script>\n");

            // Shares the key SelectPhotoTextBox with the two-box overload, whose function has the
            // same name; whichever is registered first on a page is the one every button calls.
            if (!Page.IsClientScriptBlockRegistered("SelectPhotoTextBox"))
            {
                Page.RegisterStartupScript("SelectPhotoTextBox", sb.ToString());
            }
        }
        /// <summary>
        /// 照片地址弹出窗口选择插入网站的类目和文章管理随意两个表单控件
        /// </summary>
        /// <param name="Page">WebForm的Page属性</param>
        /// <param name="TextBoxText">显示图片文件名表单控件</param>
        /// <param name="TextBoxValue">显示图片源文件名的表单控件</param>
        /// <param name="Literal">字面值控件</param>
        /// <param name="URL">图片管理web页面的URL</param>
        /// <param name="ButtonName">按钮标识文字</param>
        /// <param name="dialogWidth">图片管理web窗口的宽度</param>
        /// <param name="dialogHeight">图片管理web窗口的高度</param>
        /// <param name="scroll">图片管理web窗口是否需要滚动条</param>
        /// <param name="ClassName">选择图片按钮的样式名</param>
        public void SelectPhotoTextBox(Page Page, TextBox TextBoxText, TextBox TextBoxValue, Literal Literal, string URL, string ButtonName, string dialogWidth, string dialogHeight, bool scroll, string ClassName)
        {
            // Two-box variant: the button and dialog settings match the one-box overload, and the
            // result is also written, swapped, into TextBoxValue.
            if (ButtonName == "")
            {
                ButtonName = "从已上传图片中选择";

            }
            if (dialogWidth == "")
            {
                dialogWidth = "820";
            }
            if (dialogHeight == "")
            {
                dialogHeight = "600";
            }
            string strscroll = "no";
            if (scroll == true)
            {
                strscroll = "yes";
            }

            Literal.Text = "<input type='button' name='Button2'  class='" + ClassName + "'  value='" + ButtonName + "' onclick=\"SelectPhotoTextBox(document.getElementById('" + TextBoxText.UniqueID.ToString() + "'),'" + URL + "','" + dialogWidth + "','" + dialogHeight + "','" + strscroll + "')\">\n";


            StringBuilder sb = new StringBuilder();
            sb.Append("<script language = 'JavaScript'>\n");
            sb.Append("function SelectPhotoTextBox(obj,URL,dialogWidth,dialogHeight,scroll){\n");
            sb.Append("  var arr=showModalDialog('' + URL + '', '', 'dialogWidth:' + dialogWidth + 'px; dialogHeight:' + dialogHeight + 'px; help: no; scroll: ' + scroll + '; status: no');\n");
            sb.Append("  if(arr!=null){\n");
            sb.Append("    var ss=arr.split('|');\n");
            sb.Append("    var strTextBox1=ss[0];\n");
            sb.Append("    obj.value=ss[0];  \n");
            sb.Append("    obj.title=ss[1];  \n");
            // TextBoxValue's id is built into the function body rather than passed in, so this
            // registration serves one pair of boxes. With pic.jpg|Sunset the text box shows
            // pic.jpg titled Sunset and the value box shows Sunset titled pic.jpg.
            sb.Append("    document.getElementById('" + TextBoxValue.UniqueID.ToString() + "').value=ss[1]; \n");
            sb.Append("    document.getElementById('" + TextBoxValue.UniqueID.ToString() + "').title=ss[0]; \n");
            sb.Append("    }\n");
            sb.Append("}\n");
            sb.Append("</script>\n");

            if (!Page.IsClientScriptBlockRegistered("SelectPhotoTextBox"))
            {
                Page.RegisterStartupScript("SelectPhotoTextBox", sb.ToString());
            }
        }
        #endregion

        #region 选择DataGridItem的颜色（单双行不一样）,点击后的颜色
        /// <summary>
        /// 选择DataGridItem的颜色（单双行不一样）,点击后的颜色
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="BackSingleItemGroundColor">单行的颜色</param>
        /// <param name="BackDoubleItemGroundColor">双行的颜色</param>
        /// <param name="ClickEndColor">点击后的颜色</param>
        public void SelectDataGridItemClickColor(Page Page, string BackSingleItemGroundColor, string BackDoubleItemGroundColor, string ClickEndColor)
        {
            // Registers SelectDataGridItemClickColor(objThis) for row click handlers: it repaints
            // every row named SelectTR in alternating colors, then paints the clicked row. The
            // colors are fixed into the script text when it is registered.
            StringBuilder sb = new StringBuilder();
            sb.Append("<script language = 'JavaScript'>\n");
            sb.Append("function SelectDataGridItemClickColor(objThis)\n");
            // The indentation inside this script uses U+3000 ideographic spaces, which JavaScript
            // accepts as whitespace.
            sb.Append("\u3000{\n");
            sb.Append(" \u3000\u3000var objTrs = document.getElementsByTagName(\"TR\");\n");
            sb.Append("\u3000\u3000 var j = 0;\n");
            // Rows are visited in pairs (i, i+1) over every TR in the document, so the alternation
            // starts at the page's first table row, not the grid's. With five rows the pairs are
            // (0,1) and (2,3), and row 4 is never reset.
            sb.Append(" \u3000\u3000for(var i = 0; i < objTrs.length - 1; i = i + 2 )\n");
            sb.Append("\u3000\u3000{\n");
            sb.Append(" \u3000\u3000\u3000j = i + 1;\n");
            sb.Append(" \u3000\u3000\u3000if(objTrs[i].name == \"SelectTR\" )\n");
            // An empty argument keeps the default color; the single-row color is written exactly
            // as given, so it may be a color name or include its own #.
            if (BackSingleItemGroundColor == "")
            {
                sb.Append(" \u3000\u3000\u3000\u3000objTrs[i].style.backgroundColor = \"Beige\";\n");
            }
            else
            {
                sb.Append(" \u3000\u3000\u3000\u3000objTrs[i].style.backgroundColor = \"" + BackSingleItemGroundColor + "\";\n");
            }
            sb.Append(" \u3000\u3000\u3000if ( objTrs[j].name == \"SelectTR\" )\n");
            // The double-row color gets # prepended, so it is passed as bare hex digits such as
            // eeeeee; ClickEndColor below is handled the same way.
            if (BackDoubleItemGroundColor == "")
            {
                sb.Append("  \u3000\u3000\u3000\u3000objTrs[j].style.backgroundColor = \"#ffffff\";\n");
            }
            else
            {
                sb.Append("  \u3000\u3000\u3000\u3000objTrs[j].style.backgroundColor = \"#" + BackDoubleItemGroundColor + "\";\n");
            }
            sb.Append("\u3000\u3000}\n");
            if (ClickEndColor == "")
            {
                sb.Append(" \u3000\u3000objThis.style.backgroundColor = \"#c6ff00\";\n");
            }
            else
            {
                sb.Append(" \u3000\u3000objThis.style.backgroundColor = \"#" + ClickEndColor + "\";\n");
            }
            sb.Append("\u3000}\n");
            sb.Append("</script>\n");
            // Registered once per page under its own key, so the colors from the first call apply
            // to every grid on that page.
            if (!Page.IsClientScriptBlockRegistered("SelectDataGridItemClickColor"))
            {
                Page.RegisterStartupScript("SelectDataGridItemClickColor", sb.ToString());
            }

        }
        #endregion
        #region 执行搜索按钮的事件（在此按钮的OnClick()事件中正确写入js语言）
        /// <summary>
        /// 执行搜索按钮的事件（在此按钮的OnClick()事件中正确写入js语言）
        /// </summary>
        /// <param name="Literal">字面值标签</param>
        /// <param name="ButtonName">按钮名称</param>
        /// <param name="URL">相对路径或绝对路径(带http://)</param>
        /// <param name="strParameter">接收参数(如：ID,...)是MyTextBox的Name值;参数类型都是TextBox</param>
        /// <param name="strclass">按钮样式</param>
        public void SearchButtonFormSubmit(Literal Literal, string ButtonName, string URL, string strParameter, string strclass)
        {
            // Builds a plain button whose click navigates to URL with a query string read from
            // other inputs on the page; no postback is involved.
            if (ButtonName == "")
            {
                ButtonName = "搜索";
            }
            string s = "";
            // The Literal's ClientID is reused as the button's name and id.
            s += "<input type=\"button\" name=\"" + Literal.ClientID + "\" value=\"" + ButtonName + "\" id=\"" + Literal.ClientID + "\" onclick=\"javascript:location.href='" + URL.ToString() + "";
            if (strParameter != "")
            {
                char[] chrAb = new char[1];
                chrAb[0] = ',';
                // Each comma-separated name in strParameter is both the query key and the id read
                // with getElementById, and its value is passed through escape.
                string[] szstrParameter = strParameter.Trim(',').Split(chrAb);
                s += "?";
                for (int i = 0; i < szstrParameter.Length; i++)
                {
                    // Each item ends in + '& so the next can follow; for URL s.aspx and parameters
                    // ID,Name the handler ends up as location.href='s.aspx?ID=' + escape(ID value)
                    // + '&Name=' + escape(Name value) + '' once the trim below has run.
                    s += "" + szstrParameter[i] + "=' + escape(document.getElementById('" + szstrParameter[i] + "').value) + '&";
                }
            }
            // Trim removes the dangling & left by the last item; when strParameter is empty it
            // instead strips any & at the end of URL itself.
            s = s.Trim('&');
            s += "'\" ";

            if (strclass != "")
            {
                s += "class=\"" + strclass + "\"";
            }
            s += " />";
            Literal.Text = s;
        }
        /// <summary>
        /// Member names are written out with ToString, giving GET or POST as the form's method.
        /// </summary>
        public enum Method
        {
            GET = 1,
            POST = 2
        }
        /// <summary>
        /// 执行搜索按钮的事件
        /// </summary>
        /// <param name="Button"></param>
        /// <param name="Method">请求方法</param>
        /// <param name="FormName">FormName</param>
        /// <param name="target">本地窗口_self;新窗口_blank</param>
        /// <param name="URL">相对路径或绝对路径(带http://)</param>
        public void SearchButtonFormSubmit(Button Button, Method Method, string FormName, string target, string URL)
        {
            // Makes a server Button send the page's form as a plain request to URL in the named
            // target window, instead of posting back to the page.
            string s = "";
            if (FormName == "")
            {
                FormName = "Form1";
            }
            // FormName is used directly as a script identifier, so it must name a form the browser
            // exposes under that name; an empty value falls back to Form1.
            s = FormName + ".method='" + Method.ToString() + "';";
            s += FormName + ".target='" + target.ToString() + "';";
            s += FormName + ".action='" + URL.ToString() + "';";
            // The ASP.NET hidden fields are emptied and then renamed, so the request to URL
            // carries neither view state nor postback event data under their usual names.
            s += "document.getElementById('__VIEWSTATE').value='';";
            s += "document.getElementById('__EVENTARGUMENT').value='';";
            s += "document.getElementById('__EVENTTARGET').value='';";
            s += "document.getElementById('__VIEWSTATE').name='LanroLin';";
            s += "document.getElementById('__EVENTARGUMENT').name='LanroLin';";
            s += "document.getElementById('__EVENTTARGET').name='LanroLin';";
            // The handler does not return false, so the click goes on to submit the form with the
            // changed method, target and action.
            Button.Attributes.Add("onclick", s);

        }
        #endregion
        #region 在表单TextBox实现Ctrl+Enter提交功能
        /// <summary>
        /// 在表单TextBox实现Ctrl+Enter提交功能
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBox"></param>
        /// <param name="Button">List</param>
        public void Ctrl_Enter(Page Page, TextBox TextBox, Button Button)
        {
            // The script is registered once under "Ctrl_Enter" with the first button's UniqueID
            // built in. Every TextBox wired this way on a page therefore posts back through that
            // first button.
            TextBox.Attributes.Add("onKeyDown", "ctlent()");

            // The handler reads the global event object, so it relies on a browser that provides
            // window.event. Ctrl+Enter calls __doPostBack with the button's UniqueID as the event
            // target, which posts the page back as if that button raised the event.
            StringBuilder sb = new StringBuilder();
            sb.Append("<script language=\"JavaScript\">\n");
            sb.Append("function ctlent()\n");
            sb.Append("{\n");
            sb.Append("\tif(event.ctrlKey && event.keyCode == 13)\n");
            sb.Append("\t{\t\n");
            sb.Append("\t\t__doPostBack('" + Button.UniqueID + "','')\n");
            sb.Append("\t}\t\t\n");
            sb.Append("}\n");
            sb.Append("</script>\n");
            if (!Page.IsClientScriptBlockRegistered("Ctrl_Enter"))
            {
                Page.RegisterStartupScript("Ctrl_Enter", sb.ToString());
            }
        }
        #endregion
        #region 方法说明
        /// <summary>
        /// 限制文本长度(敬请注意!限制的是字符串长度,1中文字符=2字符串长度!)
        /// </summary>
        /// <param name="Page"></param>
        /// <param name="TextBox"></param>
        /// <param name="Max">最大长度</param>
        public void MaxLength(Page Page, TextBox TextBox, int Max)
        {
            // Stores the limit in a custom length attribute that the shared script reads from the
            // element; the limit counts each character above \xff as two.
            TextBox.Attributes.Add("length", Max.ToString());
            // The script is built and registered once per page; every later call only adds the
            // attribute to its TextBox.
            if (!Page.IsClientScriptBlockRegistered("MaxLength"))
            {
                StringBuilder sb = new StringBuilder();
                sb.Append("<script language=\"javascript\"> \n");
                sb.Append("<!-- \n");
                sb.Append("\n");
                // Adds len() to every string on the page: the length with each character outside
                // \x00-\xff counted twice.
                sb.Append("String.prototype.len=function(){ \n");
                sb.Append("return this.replace(/[^\\x00-\\xff]/g,\"**\").length; \n");
                sb.Append("} \n");
                sb.Append("\n");
                sb.Append("//Set maxlength for multiline TextBox \n");
                // Rebuilds the value as the longest prefix whose len() fits the limit. With a
                // limit of 5, ab followed by two CJK characters and x gives prefixes measuring 1,
                // 2, 4 and 6; the loop stops at 6 and the last character is dropped, leaving ab
                // plus one CJK character.
                sb.Append("function setMaxLength(object,length) \n");
                sb.Append("{\n");
                sb.Append("\t\n");
                sb.Append("\tvar result = true; \n");
                sb.Append("\tvar controlid = document.selection.createRange().parentElement().id; \n");
                sb.Append("\tvar controlValue = document.selection.createRange().text; \n");
                sb.Append("\tvar tempString=object.value;\n");
                sb.Append("\t\n");
                sb.Append("\tvar tt=\"\"; \n");
                // The loop runs at most length times and extends tt by one character while it is
                // still under the limit, so tt ends at the limit, one double-width character over
                // it, or as the whole value.
                sb.Append("\tfor(var i=0;i<length;i++) \n");
                sb.Append("\t\t{ \n");
                sb.Append("\t\t\tif(tt.len()<length) \n");
                sb.Append("\t\t\t\ttt=tempString.substr(0,i+1); \n");
                sb.Append("\t\t\telse \n");
                sb.Append("\t\t\t\tbreak; \n");
                sb.Append("\t\t} \n");
                // A final double-width character that pushed tt one over the limit is removed
                // here.
                sb.Append("\tif(tt.len()>length)\n");
                sb.Append("\t\ttt=tt.substr(0,tt.length-1);\n");
                sb.Append("\tobject.value=tt;\n");
                sb.Append("\t\n");
                sb.Append("\t\n");
                sb.Append("} \n");
                sb.Append("\n");
                sb.Append("//Check maxlength for multiline TextBox when paste \n");
                // Paste handler: works out the length the field would have after the paste,
                // counting any selected text as replaced, and when that is over the limit trims
                // the clipboard text to what fits or cancels the paste.
                sb.Append("function limitPaste(object,length) \n");
                sb.Append("{ \n");
                sb.Append("\t\tvar tempLength = 0; \n");
                // Selected text is counted only when the selection lies inside this field.
                sb.Append("\t\tif(document.selection) \n");
                sb.Append("\t\t{ \n");
                sb.Append("\t\t\tif(document.selection.createRange().parentElement().id == object.id) \n");
                sb.Append("\t\t\t{ \n");
                sb.Append("\t\t\t\ttempLength = document.selection.createRange().text.len(); \n");
                sb.Append("\t\t\t} \n");
                sb.Append("\t\t} \n");
                sb.Append("\t\tvar tempValue = window.clipboardData.getData(\"Text\"); \n");
                // Projected length is current plus clipboard minus the replaced selection; with a
                // limit of 10, a current length of 8, nothing selected and abcd on the clipboard,
                // that is 12, two over.
                sb.Append("\t\ttempLength = object.value.len() + tempValue.len() - tempLength; \n");
                sb.Append("\n");
                sb.Append("\t\tif (tempLength > length) \n");
                sb.Append("\t\t{ \n");
                sb.Append("\t\t\ttempLength -= length; \n");
                sb.Append("\t\t\tvar tt=\"\"; \n");
                // The clipboard text may keep its len() minus the excess; in the example 4 - 2 =
                // 2, so tt grows to ab and the loop ends.
                sb.Append("\t\t\tfor(var i=0;i<tempValue.len()-tempLength;i++) \n");
                sb.Append("\t\t\t\t{ \n");
                sb.Append("\t\t\t\t\tif(tt.len()<(tempValue.len()-tempLength)) \n");
                sb.Append("\t\t\t\t\t\ttt=tempValue.substr(0,i+1); \n");
                sb.Append("\t\t\t\t\telse \n");
                sb.Append("\t\t\t\t\t\tbreak; \n");
                sb.Append("\t\t\t\t} \n");
                // When nothing fits the paste is cancelled; otherwise the trimmed text is written
                // back to the clipboard before the paste goes ahead, so the clipboard is left
                // holding the shortened text.
                sb.Append("\t\t\tif(tt.len()<=0)\n");
                sb.Append("\t\t\t{\t\n");
                sb.Append("\t\t\t\twindow.event.returnValue=false;\n");
                sb.Append("\t\t\t\t\n");
                sb.Append("\t\t\t}\n");
                sb.Append("\t\t\telse\n");
                sb.Append("\t\t\t{\n");
                sb.Append("\t\t\t\ttempValue=tt; \n");
                sb.Append("\t\t\t\twindow.clipboardData.setData(\"Text\", tempValue); \n");
                sb.Append("\t\t\t\twindow.event.returnValue = true; \n");
                sb.Append("\t\t\t}\n");
                sb.Append("\t\t} \n");
                sb.Append("\t\n");
                sb.Append("\n");
                sb.Append("} \n");
                sb.Append("\n");
                // keyup and paste are caught once at the document element and routed by
                // event.srcElement; only text inputs and textareas with a length value are
                // limited.
                sb.Append("function PressLength()\n");
                sb.Append("{\n");
                sb.Append("\t\n");
                sb.Append("\tif(event.srcElement.type==\"text\" || event.srcElement.type==\"textarea\" )\n");
                sb.Append("\t{\n");
                sb.Append("\t\tif(event.srcElement.length!=null)\n");
                sb.Append("\t\t\tsetMaxLength(event.srcElement,event.srcElement.length);\n");
                sb.Append("\t\t\n");
                sb.Append("\t}\n");
                sb.Append("}\n");
                sb.Append("\n");
                sb.Append("function LimitLength()\n");
                sb.Append("{\n");
                sb.Append("\n");
                sb.Append("\tif(event.srcElement.type==\"text\" || event.srcElement.type==\"textarea\" )\n");
                sb.Append("\t{\n");
                sb.Append("\t\tif(event.srcElement.length!=null)\n");
                sb.Append("\t\t\tlimitPaste(event.srcElement,event.srcElement.length);\n");
                sb.Append("\t}\n");
                sb.Append("}\n");
                // attachEvent, document.selection and window.clipboardData are used directly, so
                // the script depends on a browser that provides all three.
                sb.Append("document.documentElement.attachEvent('onkeyup', PressLength); \n");
                sb.Append("document.documentElement.attachEvent('onpaste', LimitLength);\n");
                sb.Append("\n");
                sb.Append("//--> \n");
                sb.Append("\t\t</script>\n");
                Page.RegisterStartupScript("MaxLength", sb.ToString());
            }
        }
        #endregion
    }
}
