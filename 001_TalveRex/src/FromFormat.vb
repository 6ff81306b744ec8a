Imports System.Web.UI.WebControls
''' <summary>
''' Attaches a client onClick handler to a web control that opens PagePath in a named browser window
''' of the given size. The handler returns false so the control's own click action does not run.
''' </summary>
Public Class FromFormat
    Public Shared Sub OpenPopUp(ByVal opener As WebControl, ByVal PagePath As String, ByVal windowName As String, ByVal Top As Integer, ByVal Left As Integer, ByVal width As Integer, ByVal height As Integer)
        ' The final left entry closes and reopens the JavaScript quotes so the browser computes
        ' (screen.width - width) / 2. For example, a screen width of 1280 and a width of 400 give
        ' 440.
        Dim window_property As String = "left=" & Left.ToString & "px," & _
                 "top=" & Top.ToString & "px," & _
                 "width=" & width.ToString & "px," & _
                 "height=" & height.ToString & "px," & _
                 "left='+((screen.width -" & width.ToString & ") / 2)+',"
        Dim jsString As String = "window.open('" & PagePath & "','" & windowName & "','" & window_property & "');return false;"
        ' 在屏幕中央打开新窗口
        opener.Attributes.Add("onClick", jsString)
    End Sub

End Class
