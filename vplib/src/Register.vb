''' <summary>
''' Registration and trial check. No key format exists here, so no key passes: amIregistered is
''' always False. The settings keep no first-run date, so there is no trial either and
''' evalOrRegistered is False as well.
''' </summary>
Public NotInheritable Class Register

    Public Shared Function amIregistered() As Boolean
        Return False
    End Function

    Public Shared Function evalOrRegistered() As Boolean
        Return amIregistered()
    End Function

    Public Shared Function rgstrgetAbout() As String
        If amIregistered() Then Return "Registered to " & My.Settings.emailReg
        Return "Not registered."
    End Function
End Class
