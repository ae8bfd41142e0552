' Exception carrying a WindowExceptionType with its message, so callers can branch on the kind of
' failure.
Namespace MISAZO.WindowController
    Public Class WindowException
        Inherits System.Exception

        Public Type As WindowExceptionType

        Public Sub New(ByVal wetType As WindowExceptionType, ByVal sMessage As String)
            MyBase.New(sMessage)
            Me.Type = wetType
        End Sub
    End Class
End Namespace
