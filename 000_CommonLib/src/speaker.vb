Imports System.Speech.Synthesis

''' <summary>
''' Reads texts aloud with the system's speech synthesizer. Speak only does so while the
''' Sound setting is on; SpeakAlways does so whenever asked.
''' </summary>
Public Class speaker

    Private Shared Synthesizer As SpeechSynthesizer

    Public Shared Sub Speak(ByVal Text As String)
        If options.Sound Then SpeakAlways(Text)
    End Sub

    Public Shared Sub SpeakAlways(ByVal Text As String)
        If String.IsNullOrEmpty(Text) Then Exit Sub
        If Synthesizer Is Nothing Then Synthesizer = New SpeechSynthesizer
        Synthesizer.SpeakAsyncCancelAll()
        Synthesizer.SpeakAsync(Text)
    End Sub

End Class
