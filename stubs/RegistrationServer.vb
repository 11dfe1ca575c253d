' STAND-IN for the registration server. It ALWAYS REFUSES: every key gets no registration number,
' so the program stays unregistered. It is not the real check; the real server is not part of this
' repository.
Namespace Brick
Public Module RegistrationServer

    ''' <summary>
    ''' Asks the registration server about the key. Returns the registration number, or "" when the
    ''' key is refused (always, in this stand-in).
    ''' </summary>
    Public Function CheckKey(key As String) As String
        Return ""
    End Function

End Module
End Namespace
