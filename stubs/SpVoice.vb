' Stand-in for the SAPI speech voice (no COM and no speech device here): CreateObject("SAPI.spvoice") finds this class by its ProgId, and speak writes the sentence as one line to standard output.
<System.Runtime.InteropServices.ProgId("SAPI.SpVoice")>
Public Class SpVoice

    ''' <summary>
    ''' Speaking rate, -10 to 10. Kept only; the printed line has no speed.
    ''' </summary>
    Public Property Rate As Integer

    ''' <summary>
    ''' Says the text and returns when done, as Speak without flags does.
    ''' </summary>
    Public Sub Speak(ByVal text As String)
        Console.WriteLine(text)
    End Sub
End Class
