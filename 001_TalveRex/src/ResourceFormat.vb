Imports System
Imports System.IO
Imports System.Reflection

Public Class ResourceFormat

    Sub New()

    End Sub

    Function GetResource(ByVal resFullName As String, ByVal resItemName As String) As String

        ' The caller's assembly is searched, not this class's; a missing name yields Nothing,
        ' which StreamReader rejects.
        Dim asmb As Assembly = System.Reflection.Assembly.GetCallingAssembly()

        Dim s As Stream = asmb.GetManifestResourceStream(resFullName & "." & resItemName)

        Dim sr As StreamReader = New StreamReader(s)

        Return sr.ReadToEnd()

    End Function

End Class
