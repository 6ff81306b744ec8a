/*
 * Turns a set of tooltip settings into an inline onmouseover handler on an ASP.NET WebControl, and
 * has the page load a tooltip script file. ToolTip keeps each setting in a private field that
 * starts at a default value. Each Tooltips overload walks a fixed list of settings. For each
 * setting whose value differs from the default, it appends a JavaScript assignment of the form
 * this.T_NAME=value;. It then ends the handler with a return of the escaped tooltip text. String
 * values and the text pass through JsString so they stay intact inside single-quoted JavaScript
 * literals. The first three overloads read style settings from the instance fields; the longer
 * overloads take settings as arguments and ignore the fields. Every overload registers its script
 * tag under the same page key, "Tooltips".
 */
using System;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace FenlaBex.JavaScript
{
    /// <summary>
    /// 提示提示信息类
    /// </summary>
    public class ToolTip
    {
        /// <summary>
        /// Leaves every setting at its field default. Set the properties before calling one of the
        /// first three Tooltips overloads, because those are the only ones that read them.
        /// </summary>
        public ToolTip()
        {
        }

        #region 属性

        /// <summary>
        /// Holds the body text, exposed through the Title property. Only the two-argument Tooltips
        /// overload reads it; the others take the text as an argument. With the default empty
        /// string, that overload emits return escape('').
        /// </summary>
        private string _ToolTip = "";
        /// <summary>
        /// 提示提示信息
        /// </summary>
        public string Title {
            get { return _ToolTip; }
            set { _ToolTip = value; }
        }

        /// <summary>
        /// Script path read only by the two-argument overload. When it is empty, that overload
        /// writes "js/tooltips.js" back through the property, so after the first call this field is
        /// no longer empty on this instance.
        /// </summary>
        private string _ToolTipsJs = "";
        /// <summary>
        /// 提示提示信息javascript文件
        /// </summary>
        public string ToolTipsJs {
            get { return _ToolTipsJs; }
            set { _ToolTipsJs = value; }
        }

        /// <summary>
        /// Emitted as this.T_WIDTH only when it is not 300. For example, 250 gives
        /// "this.T_WIDTH=250;", while 300 emits nothing. An explicit 300 and the untouched default
        /// therefore produce the same handler.
        /// </summary>
        private Int32 _T_WIDTH = 300;
        /// <summary>
        /// 显示工具提示框的宽度
        /// </summary>
        public int T_Width {
            get { return _T_WIDTH; }
            set { _T_WIDTH = value; }
        }

        /// <summary>
        /// Boolean settings like this one produce a statement only when true
        /// ("this.T_STATIC=true;"). False never writes anything, so the handler can't turn such a
        /// flag off.
        /// </summary>
        private Boolean _T_STATIC = false;
        /// <summary>
        /// 工具提示框是否不随鼠标移动
        /// </summary>
        public bool T_Static {
            get { return _T_STATIC; }
            set { _T_STATIC = value; }
        }

        /// <summary>
        /// Same rule as the other flags: a statement only when true.
        /// </summary>
        private Boolean _T_STICKY = false;
        /// <summary>
        /// 是否支持文字选取
        /// </summary>
        public bool T_Sticky {
            get { return _T_STICKY; }
            set { _T_STICKY = value; }
        }

        /// <summary>
        /// Emitted only when it is nonzero; 0 is the no-output value.
        /// </summary>
        private Int32 _T_TEMP = 0;
        /// <summary>
        /// 显示时间
        /// </summary>
        public int T_Temp {
            get { return _T_TEMP; }
            set { _T_TEMP = value; }
        }

        /// <summary>
        /// Only true emits "this.T_ABOVE=true;".
        /// </summary>
        private Boolean _T_ABOVE = false;
        /// <summary>
        /// 工具提示框是否在当前元素上方显示
        /// </summary>
        public bool T_ABove {
            get { return _T_ABOVE; }
            set { _T_ABOVE = value; }
        }

        /// <summary>
        /// String settings default to "" and are emitted only when they are not exactly "". A null
        /// also differs from "", and it produces an empty literal: JsString returns null, and
        /// concatenation treats null as empty, giving "this.T_BGCOLOR='';".
        /// </summary>
        private String _T_BGCOLOR = "";
        /// <summary>
        /// 背景颜色
        /// </summary>
        public string T_Bgcolor {
            get { return _T_BGCOLOR; }
            set { _T_BGCOLOR = value; }
        }

        /// <summary>
        /// 80 is the no-output value. The int is passed through unchanged, with no clamping to the
        /// 0-100 range in the doc comment. For example, 150 emits "this.T_OPACITY=150;".
        /// </summary>
        private Int32 _T_OPACITY = 80;
        /// <summary>
        /// 不透明度 0-100
        /// </summary>
        public int T_Opacity {
            get { return _T_OPACITY; }
            set { _T_OPACITY = value; }
        }

        /// <summary>
        /// Emitted quoted and escaped, like every string setting.
        /// </summary>
        private String _T_BGIMG = "";
        /// <summary>
        /// 背景图片
        /// </summary>
        public string T_Bgimg {
            get { return _T_BGIMG; }
            set { _T_BGIMG = value; }
        }

        /// <summary>
        /// 0 emits nothing. Any other int is written unquoted, as a number.
        /// </summary>
        private Int32 _T_BORDERWIDTH = 0;
        /// <summary>
        /// 边框宽度
        /// </summary>
        public int T_Borderwidth {
            get { return _T_BORDERWIDTH; }
            set { _T_BORDERWIDTH = value; }
        }

        /// <summary>
        /// Reached through the property T_Borderolor. Emitted as T_BORDERCOLOR when it is not "".
        /// </summary>
        private String _T_BORDERCOLOR = "";
        /// <summary>
        /// 边框颜色
        /// </summary>
        public string T_Borderolor {
            get { return _T_BORDERCOLOR; }
            set { _T_BORDERCOLOR = value; }
        }

        /// <summary>
        /// Emitted only when it is nonzero.
        /// </summary>
        private Int32 _T_DELAY = 0;
        /// <summary>
        /// 延时
        /// </summary>
        public int T_Delay {
            get { return _T_DELAY; }
            set { _T_DELAY = value; }
        }

        /// <summary>
        /// Free text passed through JsString. This class doesn't check it against any fixed set of
        /// values.
        /// </summary>
        private String _T_FIX = "";
        /// <summary>
        /// 以"左下","右下型式固定工具提示的位置" 
        /// </summary>
        public string T_Fix {
            get { return _T_FIX; }
            set { _T_FIX = value; }
        }

        private String _T_FONTCOLOR = "";
        /// <summary>
        /// 文字颜色
        /// </summary>
        public string T_FontColor {
            get { return _T_FONTCOLOR; }
            set { _T_FONTCOLOR = value; }
        }

        /// <summary>
        /// Reached through the property T_FongFace. Emitted as T_FONTFACE.
        /// </summary>
        private String _T_FONTFACE = "";
        /// <summary>
        /// 文字字体
        /// </summary>
        public string T_FongFace {
            get { return _T_FONTFACE; }
            set { _T_FONTFACE = value; }
        }

        /// <summary>
        /// Kept as a string, not an int, so it is emitted quoted, e.g. "this.T_FONTSIZE='12px';".
        /// </summary>
        private String _T_FONTSIZE = "";
        /// <summary>
        /// 文字大小
        /// </summary>
        public string T_FontSize {
            get { return _T_FONTSIZE; }
            set { _T_FONTSIZE = value; }
        }

        private String _T_FONTWEIGHT = "";
        /// <summary>
        /// 文字样式，以"normal"和"bold"过数字的字体表示
        /// </summary>
        public string T_FontWeight {
            get { return _T_FONTWEIGHT; }
            set { _T_FONTWEIGHT = value; }
        }

        /// <summary>
        /// Emitted only when true.
        /// </summary>
        private Boolean _T_LEFT = false;
        /// <summary>
        /// 是否显示在左边
        /// </summary>
        public bool T_Left {
            get { return _T_LEFT; }
            set { _T_LEFT = value; }
        }

        /// <summary>
        /// 32 is the no-output value for both offsets. The X and Y offsets are checked separately,
        /// so only the one that changed is written.
        /// </summary>
        private Int32 _T_OFFSETX = 32;
        /// <summary>
        /// 工具提示x坐标偏差
        /// </summary>
        public int T_OffsetX {
            get { return _T_OFFSETX; }
            set { _T_OFFSETX = value; }
        }

        private Int32 _T_OFFSETY = 32;
        /// <summary>
        /// 工具提示y坐标偏差
        /// </summary>
        public int T_OffsetY {
            get { return _T_OFFSETY; }
            set { _T_OFFSETY = value; }
        }

        /// <summary>
        /// 5 is the no-output value.
        /// </summary>
        private Int32 _T_PADDING = 5;
        /// <summary>
        /// 追加剩余空间
        /// </summary>
        public int T_Padding {
            get { return _T_PADDING; }
            set { _T_PADDING = value; }
        }

        private String _T_SHADOWCOLOR = "";
        /// <summary>
        /// 阴影颜色
        /// </summary>
        public string T_ShadowColor {
            get { return _T_SHADOWCOLOR; }
            set { _T_SHADOWCOLOR = value; }
        }

        /// <summary>
        /// 8 is the no-output value.
        /// </summary>
        private Int32 _T_SHADOWWIDTH = 8;
        /// <summary>
        /// 阴影宽度
        /// </summary>
        public int T_ShadowWidth {
            get { return _T_SHADOWWIDTH; }
            set { _T_SHADOWWIDTH = value; }
        }

        private String _T_TEXTALIGN = "";
        /// <summary>
        /// 文字的排列
        /// </summary>
        public string T_TextAlign {
            get { return _T_TEXTALIGN; }
            set { _T_TEXTALIGN = value; }
        }

        /// <summary>
        /// Separate from Title. Title (_ToolTip) is the body text that the handler returns, while
        /// this value is emitted as the assignment this.T_TITLE=....
        /// </summary>
        private String _T_TITLE = "";
        /// <summary>
        /// 标题内容
        /// </summary>
        public string T_Title {
            get { return _T_TITLE; }
            set { _T_TITLE = value; }
        }

        private String _T_TITLECOLOR = "";
        /// <summary>
        /// 标题的颜色
        /// </summary>
        public string T_TitleColor {
            get { return _T_TITLECOLOR; }
            set { _T_TITLECOLOR = value; }
        }
        #endregion

        #region JavaScript提示工具（Tooltips） 函数
        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件的ID</param>
        public void Tooltips(Page Page, WebControl WebControl) {
            #region 属性
            // Attr collects the handler body. Each check below appends one statement when a field
            // differs from its default, in the fixed order every overload uses. For example, with
            // T_Width=250 and T_Sticky=true the body starts
            // "this.T_WIDTH=250;this.T_STICKY=true;". In an inline HTML event handler, this refers
            // to the element that received the event.
            StringBuilder Attr = new StringBuilder();
            if (_T_WIDTH != 300) {
                Attr.Append("this.T_WIDTH=" + _T_WIDTH.ToString() + ";");
            }
            if (_T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (_T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            if (_T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + _T_TEMP.ToString() + ";");
            }
            if (_T_ABOVE) {
                Attr.Append("this.T_ABOVE=true;");
            }
            if (_T_BGCOLOR != "") {
                // Quoted values go through JsString, so a quote or backslash can't end the
                // single-quoted literal early. For example, an image path a'b.png becomes
                // 'a\'b.png'.
                Attr.Append("this.T_BGCOLOR='" + JsString(_T_BGCOLOR) + "';");
            }
            if (_T_OPACITY != 80) {
                Attr.Append("this.T_OPACITY=" + _T_OPACITY.ToString() + ";");
            }
            if (_T_BGIMG != "") {
                Attr.Append("this.T_BGIMG='" + JsString(_T_BGIMG) + "';");
            }
            if (_T_BORDERWIDTH != 0) {
                Attr.Append("this.T_BORDERWIDTH=" + _T_BORDERWIDTH.ToString() + ";");
            }
            if (_T_BORDERCOLOR != "") {
                Attr.Append("this.T_BORDERCOLOR='" + JsString(_T_BORDERCOLOR) + "';");
            }
            if (_T_DELAY != 0) {
                Attr.Append("this.T_DELAY=" + _T_DELAY.ToString() + ";");
            }
            if (_T_FIX != "") {
                Attr.Append("this.T_FIX='" + JsString(_T_FIX) + "';");
            }
            if (_T_FONTCOLOR != "") {
                Attr.Append("this.T_FONTCOLOR='" + JsString(_T_FONTCOLOR) + "';");
            }
            if (_T_FONTFACE != "") {
                Attr.Append("this.T_FONTFACE='" + JsString(_T_FONTFACE) + "';");
            }
            if (_T_FONTSIZE != "") {
                Attr.Append("this.T_FONTSIZE='" + JsString(_T_FONTSIZE) + "';");
            }
            if (_T_FONTWEIGHT != "") {
                Attr.Append("this.T_FONTWEIGHT='" + JsString(_T_FONTWEIGHT) + "';");
            }
            if (_T_LEFT) {
                Attr.Append("this.T_LEFT=true;");
            }
            if (_T_OFFSETX != 32) {
                Attr.Append("this.T_OFFSETX=" + _T_OFFSETX.ToString() + ";");
            }
            if (_T_OFFSETY != 32) {
                Attr.Append("this.T_OFFSETY=" + _T_OFFSETY.ToString() + ";");
            }
            if (_T_PADDING != 5) {
                Attr.Append("this.T_PADDING=" + _T_PADDING.ToString() + ";");
            }
            if (_T_SHADOWCOLOR != "") {
                Attr.Append("this.T_SHADOWCOLOR='" + JsString(_T_SHADOWCOLOR) + "';");
            }
            if (_T_SHADOWWIDTH != 8) {
                Attr.Append("this.T_SHADOWWIDTH=" + _T_SHADOWWIDTH.ToString() + ";");
            }
            if (_T_TEXTALIGN != "") {
                Attr.Append("this.T_TEXTALIGN='" + JsString(_T_TEXTALIGN) + "';");
            }
            if (_T_TITLE != "") {
                Attr.Append("this.T_TITLE='" + JsString(_T_TITLE) + "';");
            }
            if (_T_TITLECOLOR != "") {
                Attr.Append("this.T_TITLECOLOR='" + JsString(_T_TITLECOLOR) + "';");
            }
            #endregion

            // The return must come last, because it ends the handler and any statement after it
            // would not run. Double quotes in the text become |' before escaping, and JsString
            // then turns that quote into \'. For example, Say "hi" becomes Say |'hi|', which is
            // emitted as return escape('Say |\'hi|\''). The JavaScript escape() function then
            // percent-encodes the string before returning it.
            Attr.Append("return escape('" + JsString(_ToolTip.Replace("\"", "|'")) + "')");
            // The handler is stored as an attribute and rendered with the control's markup.
            // Calling an overload again on the same control replaces the earlier onmouseover value
            // rather than adding a second handler.
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            // Falls back to a relative path, which the browser resolves against the page URL.
            // Writing through the property stores the fallback on the instance.
            if(_ToolTipsJs=="")
            {
                ToolTipsJs = "js/tooltips.js";
            }

            // All overloads share the key "Tooltips", so only one tag is kept per page. The path
            // from whichever overload registers first is the one the page gets.
            if (!Page.IsClientScriptBlockRegistered("Tooltips"))
            {
                // A startup script is rendered near the end of the form, after the controls'
                // markup. The path is inserted into the src attribute exactly as stored.
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + _ToolTipsJs + "\"></script>");
            }
        }

        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        public void Tooltips(Page Page, WebControl WebControl,string ToolTip) {

            #region 属性
            // Reads every style setting from the instance fields, like the two-argument overload,
            // but takes the text from the ToolTip argument instead of Title.
            StringBuilder Attr = new StringBuilder();
            if (_T_WIDTH != 300) {
                Attr.Append("this.T_WIDTH=" + _T_WIDTH.ToString() + ";");
            }
            if (_T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (_T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            if (_T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + _T_TEMP.ToString() + ";");
            }
            if (_T_ABOVE) {
                Attr.Append("this.T_ABOVE=true;");
            }
            if (_T_BGCOLOR != "") {
                Attr.Append("this.T_BGCOLOR='" + JsString(_T_BGCOLOR) + "';");
            }
            if (_T_OPACITY != 80) {
                Attr.Append("this.T_OPACITY=" + _T_OPACITY.ToString() + ";");
            }
            if (_T_BGIMG != "") {
                Attr.Append("this.T_BGIMG='" + JsString(_T_BGIMG) + "';");
            }
            if (_T_BORDERWIDTH != 0) {
                Attr.Append("this.T_BORDERWIDTH=" + _T_BORDERWIDTH.ToString() + ";");
            }
            if (_T_BORDERCOLOR != "") {
                Attr.Append("this.T_BORDERCOLOR='" + JsString(_T_BORDERCOLOR) + "';");
            }
            if (_T_DELAY != 0) {
                Attr.Append("this.T_DELAY=" + _T_DELAY.ToString() + ";");
            }
            if (_T_FIX != "") {
                Attr.Append("this.T_FIX='" + JsString(_T_FIX) + "';");
            }
            if (_T_FONTCOLOR != "") {
                Attr.Append("this.T_FONTCOLOR='" + JsString(_T_FONTCOLOR) + "';");
            }
            if (_T_FONTFACE != "") {
                Attr.Append("this.T_FONTFACE='" + JsString(_T_FONTFACE) + "';");
            }
            if (_T_FONTSIZE != "") {
                Attr.Append("this.T_FONTSIZE='" + JsString(_T_FONTSIZE) + "';");
            }
            if (_T_FONTWEIGHT != "") {
                Attr.Append("this.T_FONTWEIGHT='" + JsString(_T_FONTWEIGHT) + "';");
            }
            if (_T_LEFT) {
                Attr.Append("this.T_LEFT=true;");
            }
            if (_T_OFFSETX != 32) {
                Attr.Append("this.T_OFFSETX=" + _T_OFFSETX.ToString() + ";");
            }
            if (_T_OFFSETY != 32) {
                Attr.Append("this.T_OFFSETY=" + _T_OFFSETY.ToString() + ";");
            }
            if (_T_PADDING != 5) {
                Attr.Append("this.T_PADDING=" + _T_PADDING.ToString() + ";");
            }
            if (_T_SHADOWCOLOR != "") {
                Attr.Append("this.T_SHADOWCOLOR='" + JsString(_T_SHADOWCOLOR) + "';");
            }
            if (_T_SHADOWWIDTH != 8) {
                Attr.Append("this.T_SHADOWWIDTH=" + _T_SHADOWWIDTH.ToString() + ";");
            }
            if (_T_TEXTALIGN != "") {
                Attr.Append("this.T_TEXTALIGN='" + JsString(_T_TEXTALIGN) + "';");
            }
            if (_T_TITLE != "") {
                Attr.Append("this.T_TITLE='" + JsString(_T_TITLE) + "';");
            }
            if (_T_TITLECOLOR != "") {
                Attr.Append("this.T_TITLECOLOR='" + JsString(_T_TITLECOLOR) + "';");
            }
            #endregion

            // ToolTip must not be null. Replace is called on it directly and would throw
            // NullReferenceException before the attribute is set.
            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            // Attached to the control in the same way as the two-argument overload, replacing any
            // earlier onmouseover value.
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            if (!Page.IsClientScriptBlockRegistered("Tooltips")) {
                // This overload always registers js/tooltips.js and never reads _ToolTipsJs. A
                // path set through the ToolTipsJs property has no effect here.
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"js/tooltips.js\"></script>");
            }
        }


        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip,string ToolTipsJs) {
            #region 属性
            // Style settings come from the instance fields; the text and the script path come from
            // the arguments.
            StringBuilder Attr = new StringBuilder();
            if (_T_WIDTH != 300) {
                Attr.Append("this.T_WIDTH=" + _T_WIDTH.ToString() + ";");
            }
            if (_T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (_T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            if (_T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + _T_TEMP.ToString() + ";");
            }
            if (_T_ABOVE) {
                Attr.Append("this.T_ABOVE=true;");
            }
            if (_T_BGCOLOR != "") {
                Attr.Append("this.T_BGCOLOR='" + JsString(_T_BGCOLOR) + "';");
            }
            if (_T_OPACITY != 80) {
                Attr.Append("this.T_OPACITY=" + _T_OPACITY.ToString() + ";");
            }
            if (_T_BGIMG != "") {
                Attr.Append("this.T_BGIMG='" + JsString(_T_BGIMG) + "';");
            }
            if (_T_BORDERWIDTH != 0) {
                Attr.Append("this.T_BORDERWIDTH=" + _T_BORDERWIDTH.ToString() + ";");
            }
            if (_T_BORDERCOLOR != "") {
                Attr.Append("this.T_BORDERCOLOR='" + JsString(_T_BORDERCOLOR) + "';");
            }
            if (_T_DELAY != 0) {
                Attr.Append("this.T_DELAY=" + _T_DELAY.ToString() + ";");
            }
            if (_T_FIX != "") {
                Attr.Append("this.T_FIX='" + JsString(_T_FIX) + "';");
            }
            if (_T_FONTCOLOR != "") {
                Attr.Append("this.T_FONTCOLOR='" + JsString(_T_FONTCOLOR) + "';");
            }
            if (_T_FONTFACE != "") {
                Attr.Append("this.T_FONTFACE='" + JsString(_T_FONTFACE) + "';");
            }
            if (_T_FONTSIZE != "") {
                Attr.Append("this.T_FONTSIZE='" + JsString(_T_FONTSIZE) + "';");
            }
            if (_T_FONTWEIGHT != "") {
                Attr.Append("this.T_FONTWEIGHT='" + JsString(_T_FONTWEIGHT) + "';");
            }
            if (_T_LEFT) {
                Attr.Append("this.T_LEFT=true;");
            }
            if (_T_OFFSETX != 32) {
                Attr.Append("this.T_OFFSETX=" + _T_OFFSETX.ToString() + ";");
            }
            if (_T_OFFSETY != 32) {
                Attr.Append("this.T_OFFSETY=" + _T_OFFSETY.ToString() + ";");
            }
            if (_T_PADDING != 5) {
                Attr.Append("this.T_PADDING=" + _T_PADDING.ToString() + ";");
            }
            if (_T_SHADOWCOLOR != "") {
                Attr.Append("this.T_SHADOWCOLOR='" + JsString(_T_SHADOWCOLOR) + "';");
            }
            if (_T_SHADOWWIDTH != 8) {
                Attr.Append("this.T_SHADOWWIDTH=" + _T_SHADOWWIDTH.ToString() + ";");
            }
            if (_T_TEXTALIGN != "") {
                Attr.Append("this.T_TEXTALIGN='" + JsString(_T_TEXTALIGN) + "';");
            }
            if (_T_TITLE != "") {
                Attr.Append("this.T_TITLE='" + JsString(_T_TITLE) + "';");
            }
            if (_T_TITLECOLOR != "") {
                Attr.Append("this.T_TITLECOLOR='" + JsString(_T_TITLECOLOR) + "';");
            }
            #endregion

            // The same double-quote substitution and escaping as the other overloads. A null
            // ToolTip throws here.
            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            // The parameter ToolTipsJs hides the property of the same name, so this assignment
            // changes only the local copy. The instance's ToolTipsJs stays as it was, unlike in
            // the two-argument overload.
            if (ToolTipsJs == "")
            {
                ToolTipsJs = "js/tooltips.js";
            }

            if (!Page.IsClientScriptBlockRegistered("Tooltips"))
            {
                // Only the first registration under "Tooltips" on a page counts, so this path is
                // used only if no earlier overload registered.
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }


        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        /// <param name="T_WIDTH">显示工具提示框的宽度</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip, string ToolTipsJs, int T_WIDTH){
            #region 属性
            // From this overload on, no instance field is read. Only the settings passed as
            // arguments can produce statements, and every other setting is left out of the
            // handler, whatever the properties hold.
            StringBuilder Attr = new StringBuilder();
            // Compares the argument T_WIDTH, which hides nothing but shares the setting's name;
            // _T_WIDTH is not consulted.
            if (T_WIDTH != 300) {
                Attr.Append("this.T_WIDTH=" + T_WIDTH.ToString() + ";");
            }
            #endregion

            // The text rule is the same as everywhere else: " becomes |', then JsString escapes
            // the result.
            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            // An empty argument falls back to js/tooltips.js. A null argument is not "", so it
            // goes through unchanged and becomes an empty src.
            if (ToolTipsJs == "") {
                ToolTipsJs = "js/tooltips.js";
            }

            // The same shared key, so a second control on the same page doesn't add another script
            // tag.
            if (!Page.IsClientScriptBlockRegistered("Tooltips")) {
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }


        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        /// <param name="T_WIDTH">显示工具提示框的宽度</param>
        /// <param name="T_STATIC">工具提示框是否不随鼠标移动</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip, string ToolTipsJs, int T_WIDTH, bool T_STATIC)
        {
            #region 属性
            // This overload is the width-only one plus the static flag. Each longer overload
            // repeats the previous one and adds the next setting in the fixed order.
            StringBuilder Attr = new StringBuilder();
            if (T_WIDTH != 300)
            {
                Attr.Append("this.T_WIDTH=" + T_WIDTH.ToString() + ";");
            }
            // Only true emits a statement. Passing false is the same as leaving the flag out.
            if (T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            #endregion

            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            if (ToolTipsJs == "") {
                ToolTipsJs = "js/tooltips.js";
            }

            if (!Page.IsClientScriptBlockRegistered("Tooltips")) {
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }



        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        /// <param name="T_WIDTH">显示工具提示框的宽度</param>
        /// <param name="T_STATIC">工具提示框是否不随鼠标移动</param>
        /// <param name="T_STICKY">是否支持文字选取</param>
        /// <param name="T_TEMP">显示时间</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip, string ToolTipsJs, int T_WIDTH, bool T_STATIC,bool T_STICKY,int T_TEMP){
            #region 属性
            // Adds the sticky flag and the display-time value to the previous overload.
            StringBuilder Attr = new StringBuilder();
            if (T_WIDTH != 300)
            {
                Attr.Append("this.T_WIDTH=" + T_WIDTH.ToString() + ";");
            }
            if (T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            // 0 means no statement, the same as the field-based overloads.
            if (T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + T_TEMP.ToString() + ";");
            }
            #endregion

            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            if (ToolTipsJs == "") {
                ToolTipsJs = "js/tooltips.js";
            }

            if (!Page.IsClientScriptBlockRegistered("Tooltips")) {
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }



        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        /// <param name="T_WIDTH">显示工具提示框的宽度</param>
        /// <param name="T_STATIC">工具提示框是否不随鼠标移动</param>
        /// <param name="T_STICKY">是否支持文字选取</param>
        /// <param name="T_TEMP">显示时间</param>
        /// <param name="T_ABOVE">工具提示框是否在当前元素上方显示</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip, string ToolTipsJs, int T_WIDTH, bool T_STATIC, bool T_STICKY, int T_TEMP,Boolean T_ABOVE){
            #region 属性
            // Adds the above flag to the previous overload.
            StringBuilder Attr = new StringBuilder();
            if (T_WIDTH != 300)
            {
                Attr.Append("this.T_WIDTH=" + T_WIDTH.ToString() + ";");
            }
            if (T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            if (T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + T_TEMP.ToString() + ";");
            }
            // Emitted after T_TEMP, matching the order used by the field-based overloads.
            if (T_ABOVE) {
                Attr.Append("this.T_ABOVE=true;");
            }
            #endregion

            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            if (ToolTipsJs == "") {
                ToolTipsJs = "js/tooltips.js";
            }

            if (!Page.IsClientScriptBlockRegistered("Tooltips")) {
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }



        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        /// <param name="T_WIDTH">显示工具提示框的宽度</param>
        /// <param name="T_STATIC">工具提示框是否不随鼠标移动</param>
        /// <param name="T_STICKY">是否支持文字选取</param>
        /// <param name="T_TEMP">显示时间</param>
        /// <param name="T_ABOVE">工具提示框是否在当前元素上方显示</param>
        /// <param name="T_BGCOLOR">背景颜色色</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip, string ToolTipsJs, int T_WIDTH, bool T_STATIC, bool T_STICKY, int T_TEMP, Boolean T_ABOVE,string T_BGCOLOR)
        {
            #region 属性
            // Adds the background color, the first quoted string argument, to the previous
            // overload.
            StringBuilder Attr = new StringBuilder();
            if (T_WIDTH != 300) {
                Attr.Append("this.T_WIDTH=" + T_WIDTH.ToString() + ";");
            }
            if (T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            if (T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + T_TEMP.ToString() + ";");
            }
            if (T_ABOVE) {
                Attr.Append("this.T_ABOVE=true;");
            }
            // A null color differs from "" and emits "this.T_BGCOLOR='';", so pass "" to leave it
            // out.
            if (T_BGCOLOR != "") {
                Attr.Append("this.T_BGCOLOR='" + JsString(T_BGCOLOR) + "';");
            }
            #endregion

            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            if (ToolTipsJs == "")
            {
                ToolTipsJs = "js/tooltips.js";
            }

            if (!Page.IsClientScriptBlockRegistered("Tooltips"))
            {
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }


        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        /// <param name="T_WIDTH">显示工具提示框的宽度</param>
        /// <param name="T_STATIC">工具提示框是否不随鼠标移动</param>
        /// <param name="T_STICKY">是否支持文字选取</param>
        /// <param name="T_TEMP">显示时间</param>
        /// <param name="T_ABOVE">工具提示框是否在当前元素上方显示</param>
        /// <param name="T_BGCOLOR">背景颜色色</param>
        /// <param name="T_OPACITY">不透明度 0-100</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip, string ToolTipsJs, int T_WIDTH, bool T_STATIC, bool T_STICKY, int T_TEMP, Boolean T_ABOVE, string T_BGCOLOR, int T_OPACITY){
            #region 属性
            // Adds opacity to the previous overload.
            StringBuilder Attr = new StringBuilder();
            if (T_WIDTH != 300) {
                Attr.Append("this.T_WIDTH=" + T_WIDTH.ToString() + ";");
            }
            if (T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            if (T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + T_TEMP.ToString() + ";");
            }
            if (T_ABOVE) {
                Attr.Append("this.T_ABOVE=true;");
            }
            if (T_BGCOLOR != "") {
                Attr.Append("this.T_BGCOLOR='" + JsString(T_BGCOLOR) + "';");
            }
            // Any value other than 80 is written as-is. For example, 0 gives "this.T_OPACITY=0;".
            if (T_OPACITY != 80) {
                Attr.Append("this.T_OPACITY=" + T_OPACITY.ToString() + ";");
            }
            #endregion

            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            if (ToolTipsJs == "")
            {
                ToolTipsJs = "js/tooltips.js";
            }

            if (!Page.IsClientScriptBlockRegistered("Tooltips")) {
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }



        /// <summary>
        /// JavaScript提示工具（Tooltips）
        /// </summary>
        /// <param name="Page">当前页面</param>
        /// <param name="WebControl">控件</param>
        /// <param name="ToolTip">提示信息</param>
        /// <param name="ToolTipsJs">Tooltips核心文件目录</param>
        /// <param name="T_WIDTH">显示工具提示框的宽度</param>
        /// <param name="T_STATIC">工具提示框是否不随鼠标移动</param>
        /// <param name="T_STICKY">是否支持文字选取</param>
        /// <param name="T_TEMP">显示时间</param>
        /// <param name="T_ABOVE">工具提示框是否在当前元素上方显示</param>
        /// <param name="T_BGCOLOR">背景颜色色</param>
        /// <param name="T_OPACITY">不透明度 0-100</param>
        /// <param name="T_BGIMG">背景图片</param>
        /// <param name="T_BORDERWIDTH">边框宽度</param>
        /// <param name="T_BORDERCOLOR">边框颜色</param>
        /// <param name="T_DELAY">延时</param>
        /// <param name="T_FIX">以"左下","右下型式固定工具提示的位置"</param>
        /// <param name="T_FONTCOLOR">文字颜色</param>
        /// <param name="T_FONTFACE">文字字体</param>
        /// <param name="T_FONTSIZE">文字大小</param>
        /// <param name="T_FONTWEIGHT">文字样式，以"normal"和"bold"过数字的字体表示</param>
        /// <param name="T_LEFT">是否显示在左边</param>
        /// <param name="T_OFFSETX">工具提示x坐标偏差</param>
        /// <param name="T_OFFSETY">工具提示y坐标偏差</param>
        /// <param name="T_PADDING">追加剩余空间</param>
        /// <param name="T_SHADOWCOLOR">阴影颜色</param>
        /// <param name="T_SHADOWWIDTH">阴影宽度</param>
        /// <param name="T_TEXTALIGN">文字的排列</param>
        /// <param name="T_TITLE">标题内容</param>
        /// <param name="T_TITLECOLOR">标题的颜色</param>
        public void Tooltips(Page Page, WebControl WebControl, string ToolTip, string ToolTipsJs, int T_WIDTH, bool T_STATIC, bool T_STICKY, int T_TEMP, Boolean T_ABOVE, string T_BGCOLOR, int T_OPACITY,string T_BGIMG,int T_BORDERWIDTH,string T_BORDERCOLOR,int T_DELAY,string T_FIX,string T_FONTCOLOR,string T_FONTFACE,string T_FONTSIZE,string T_FONTWEIGHT,bool T_LEFT,int T_OFFSETX,int T_OFFSETY,int T_PADDING,string T_SHADOWCOLOR,int T_SHADOWWIDTH,string T_TEXTALIGN,string T_TITLE,string T_TITLECOLOR){
            #region 属性
            // Takes every setting as an argument, in the same order as the emitted statements. A
            // caller who wants only some of them must pass the no-output values for the rest: 300
            // for width, 80 for opacity, 32 for each offset, 5 for padding, 8 for shadow width, 0
            // for the other ints, false for the flags and "" for the strings.
            StringBuilder Attr = new StringBuilder();
            if (T_WIDTH != 300) {
                Attr.Append("this.T_WIDTH=" + T_WIDTH.ToString() + ";");
            }
            if (T_STATIC) {
                Attr.Append("this.T_STATIC=true;");
            }
            if (T_STICKY) {
                Attr.Append("this.T_STICKY=true;");
            }
            if (T_TEMP != 0) {
                Attr.Append("this.T_TEMP=" + T_TEMP.ToString() + ";");
            }
            if (T_ABOVE) {
                Attr.Append("this.T_ABOVE=true;");
            }
            if (T_BGCOLOR != "") {
                Attr.Append("this.T_BGCOLOR='" + JsString(T_BGCOLOR) + "';");
            }
            if (T_OPACITY != 80) {
                Attr.Append("this.T_OPACITY=" + T_OPACITY.ToString() + ";");
            }
            // Each string argument from here on follows the same rule: "" emits nothing, and
            // anything else is quoted and passed through JsString.
            if (T_BGIMG != "") {
                Attr.Append("this.T_BGIMG='" + JsString(T_BGIMG) + "';");
            }
            if (T_BORDERWIDTH != 0) {
                Attr.Append("this.T_BORDERWIDTH=" + T_BORDERWIDTH.ToString() + ";");
            }
            if (T_BORDERCOLOR != "") {
                Attr.Append("this.T_BORDERCOLOR='" + JsString(T_BORDERCOLOR) + "';");
            }
            if (T_DELAY != 0) {
                Attr.Append("this.T_DELAY=" + T_DELAY.ToString() + ";");
            }
            if (T_FIX != "") {
                Attr.Append("this.T_FIX='" + JsString(T_FIX) + "';");
            }
            if (T_FONTCOLOR != "") {
                Attr.Append("this.T_FONTCOLOR='" + JsString(T_FONTCOLOR) + "';");
            }
            if (T_FONTFACE != "") {
                Attr.Append("this.T_FONTFACE='" + JsString(T_FONTFACE) + "';");
            }
            if (T_FONTSIZE != "") {
                Attr.Append("this.T_FONTSIZE='" + JsString(T_FONTSIZE) + "';");
            }
            if (T_FONTWEIGHT != "") {
                Attr.Append("this.T_FONTWEIGHT='" + JsString(T_FONTWEIGHT) + "';");
            }
            if (T_LEFT) {
                Attr.Append("this.T_LEFT=true;");
            }
            // The X and Y offsets are compared against 32 separately, as in the field-based
            // overloads.
            if (T_OFFSETX != 32) {
                Attr.Append("this.T_OFFSETX=" + T_OFFSETX.ToString() + ";");
            }
            if (T_OFFSETY != 32) {
                Attr.Append("this.T_OFFSETY=" + T_OFFSETY.ToString() + ";");
            }
            if (T_PADDING != 5) {
                Attr.Append("this.T_PADDING=" + T_PADDING.ToString() + ";");
            }
            if (T_SHADOWCOLOR != "") {
                Attr.Append("this.T_SHADOWCOLOR='" + JsString(T_SHADOWCOLOR) + "';");
            }
            if (T_SHADOWWIDTH != 8) {
                Attr.Append("this.T_SHADOWWIDTH=" + T_SHADOWWIDTH.ToString() + ";");
            }
            if (T_TEXTALIGN != "") {
                Attr.Append("this.T_TEXTALIGN='" + JsString(T_TEXTALIGN) + "';");
            }
            if (T_TITLE != "") {
                Attr.Append("this.T_TITLE='" + JsString(T_TITLE) + "';");
            }
            if (T_TITLECOLOR != "") {
                Attr.Append("this.T_TITLECOLOR='" + JsString(T_TITLECOLOR) + "';");
            }
            #endregion
            // The handler ends with the escaped text, after all the style statements that were
            // selected above.
            Attr.Append("return escape('" + JsString(ToolTip.Replace("\"", "|'")) + "')");
            WebControl.Attributes.Add("onmouseover", Attr.ToString());

            // An empty path falls back locally to js/tooltips.js. No instance state changes.
            if (ToolTipsJs == "") {
                ToolTipsJs = "js/tooltips.js";
            }

            // The same per-page key as every other overload.
            if (!Page.IsClientScriptBlockRegistered("Tooltips")) {
                Page.RegisterStartupScript("Tooltips", "<script language=\"JavaScript\" type=\"text/javascript\" src=\"" + ToolTipsJs + "\"></script>");
            }
        }
        #endregion

        /// <summary>
        /// Escapes a string so it can sit inside a single- or double-quoted JavaScript literal.
        /// Each character is handled on its own, so the output never re-escapes an escape sequence
        /// added earlier.
        /// </summary>
        private static string JsString(string value) {
            // A null input is returned as null. At the call sites, string concatenation turns it
            // into an empty literal.
            if (value == null) {
                return value;
            }
            // Capacity starts at the input length, because escaping can only make the output
            // longer.
            StringBuilder sb = new StringBuilder(value.Length);
            foreach (char c in value) {
                switch (c) {
                    // Backslash is doubled, so an input containing a backslash followed by n stays
                    // those two characters and doesn't become a newline in JavaScript.
                    case '\\': sb.Append("\\\\"); break;
                    // Both quote kinds are escaped, so the result works in either style of
                    // literal. The call sites here use single quotes.
                    case '\'': sb.Append("\\'"); break;
                    case '"': sb.Append("\\\""); break;
                    // Raw CR and LF can't appear inside a JavaScript string literal, so they are
                    // written as the \r and \n escapes.
                    case '\r': sb.Append("\\r"); break;
                    case '\n': sb.Append("\\n"); break;
                    // JavaScript reads \x3C and \x3E back as < and >, so the string value is the
                    // same, but the literal text never contains a raw tag sequence.
                    case '<': sb.Append("\\x3C"); break;
                    case '>': sb.Append("\\x3E"); break;
                    case '\u2028': sb.Append("\\u2028"); break;
                    case '\u2029': sb.Append("\\u2029"); break;
                    // Every other character, including other non-ASCII characters, is copied
                    // unchanged.
                    default: sb.Append(c); break;
                }
            }
            return sb.ToString();
        }
    }
}
