' Stand-in for the SAPI speech voice (SAPI.SpVoice): Speak writes the text to standard output.
<System.Runtime.InteropServices.ProgId("SAPI.SpVoice")> _
Public Class SpVoice

    Public Sub Speak(ByVal szoveg As String)
        Console.WriteLine(szoveg)
    End Sub
End Class
