Namespace MISAZO.WindowController
    Public Enum WindowExceptionType
        ''' <summary>No window matched the class and text asked for.</summary>
        WindowNotFound
        ''' <summary>A Win32 call failed; the message carries its error text.</summary>
        Win32Error
    End Enum
End Namespace
