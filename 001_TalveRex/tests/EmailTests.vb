Imports System.Diagnostics
Imports TalveRex

Public Class EmailTests
    <Fact>
    Public Sub SendsThroughAnSmtpServer()
        ' aiosmtpd's Debugging handler prints each received message to standard output, and -u
        ' keeps that output unbuffered so it reaches the pipe.
        Dim info As New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Debugging")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using server = Process.Start(info)
            ' Gives the server time to start listening before the mail is sent.
            Threading.Thread.Sleep(1500)
            Try
                Call New EmailFormat().SendMailBySmtp("shop@example.com", "buyer@example.com", "Order 42", "Your order is on its way", "secret", "127.0.0.1")
            Finally
                ' Lets the server print the message before it is killed; ReadToEnd then collects
                ' everything it wrote.
                Threading.Thread.Sleep(500)
                server.Kill()
            End Try
            Dim received = server.StandardOutput.ReadToEnd()
            Assert.Contains("Subject: Order 42", received)
            Assert.Contains("Your order is on its way", received)
            Assert.Contains("buyer@example.com", received)
        End Using
    End Sub
End Class
