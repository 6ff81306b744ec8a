''' <summary>
''' Defines an empty class whose only member is a parameterless constructor.
''' </summary>
Public Class Chan_Const
    Public Sub New()
    End Sub
End Class
