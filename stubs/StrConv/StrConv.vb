' Stand-in for StrConv's Chinese conversions, which throw PlatformNotSupportedException under Mono: it is
' compiled into TalveRex, where StringFormat.CH_CZ finds it before Microsoft.VisualBasic.Strings.StrConv.
' VbStrConv.TraditionalChinese and SimplifiedChinese hand the text on to Debian's opencc (s2t, t2s);
' every other conversion goes to the real StrConv.
Imports System.Diagnostics

Public Module StrConvStandIn
    Public Function StrConv(ByVal str As String, ByVal Conversion As VbStrConv, Optional ByVal LocaleID As Integer = 0) As String
        If Conversion <> VbStrConv.TraditionalChinese AndAlso Conversion <> VbStrConv.SimplifiedChinese Then
            Return Strings.StrConv(str, Conversion, LocaleID)
        End If
        Dim info As New ProcessStartInfo("opencc", If(Conversion = VbStrConv.TraditionalChinese, "-c s2t.json", "-c t2s.json"))
        info.UseShellExecute = False
        info.RedirectStandardInput = True
        info.RedirectStandardOutput = True
        info.StandardOutputEncoding = New Text.UTF8Encoding(False)
        Using opencc As Process = Process.Start(info)
            Dim input As New IO.StreamWriter(opencc.StandardInput.BaseStream, New Text.UTF8Encoding(False))
            input.Write(str)
            input.Close()
            StrConv = opencc.StandardOutput.ReadToEnd()
            opencc.WaitForExit()
        End Using
    End Function
End Module
