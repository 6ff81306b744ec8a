Imports System.Web.Mail
Public Class EmailFormat
    Public Sub SendMailBySmtp(ByVal FromMail As String, ByVal ToMail As String, ByVal MailBT As String, ByVal MailNR As String, ByVal Password As String, ByVal smtpServer As String)
        Dim oMail As New MailMessage '建立Email物件
        ' The login name is the text before the first "@". With no "@", Split returns the whole
        ' address as element 0.
        Dim Mystr() As String = FromMail.Split("@")
        Dim LoginUsername As String = Mystr(0)

        With oMail
            .From = FromMail '寄件人信箱
            .To = ToMail        '收件人信箱
            .Subject = MailBT  '信件主旨
            .Priority = MailPriority.High '優先性
            .BodyFormat = MailFormat.Text  '信件內容格式為純文字
            .Body = MailNR   '信件內容
        End With
        oMail.Fields.Add("http://schemas.microsof" & _
                        "t.com/cdo/configuratio" & _
                        "n/smtpauthenticate", "1")
        oMail.Fields.Add("http://schemas.microsoft.com/cdo/config" & _
                        "uration/sendusernam" & _
                        "e", LoginUsername)
        oMail.Fields.Add("http://schemas.microsoft.com/cdo/confi" & _
                        "guration/sendpassword", Password)

        ' SmtpMail.SmtpServer is shared, so setting it here also affects any other send that runs
        ' in the same process.
        SmtpMail.SmtpServer = smtpServer '<----- SMTP 主機設定
        SmtpMail.Send(oMail)   '==> 寄出mail
    End Sub
End Class
