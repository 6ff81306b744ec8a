<%@ Page Language="C#" %>
<%@ Import Namespace="FenlaBex" %>
<html><head><meta charset="utf-8"></head><body>
<h1>Back end example</h1>
<p>TalveRex MoneyFormat.CChinese("1234"): <%= new TalveRex.MoneyFormat().CChinese("1234") %></p>
<p>TalveRex NukeString.Number2ChineseUpper(2024): <%= TalveRex.NukeString.Number2ChineseUpper(2024) %></p>
<p>FenlaBex NukeString.GB2Spell("中文"): <%= FenlaBex.NukeString.GB2Spell("中文") %></p>
<p>FenlaBex Big5GBConvert.Big52GB(GB2Big5("中文體育")), there and back: <%= Big5GBConvert.Big52GB(Big5GBConvert.GB2Big5("中文體育")) %></p>
<p><a href="products/7.aspx?from=home">products/7.aspx</a> is rewritten to Product.aspx?id=7.</p>
</body></html>
