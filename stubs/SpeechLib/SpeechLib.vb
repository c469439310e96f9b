' Stand-in for the Windows speech COM library (SAPI 5 through its SpeechLib interop): the members
' text_to_speach calls. The voices are espeak-ng's, and espeak-ng makes the speech. There is no
' sound card here, so the sound "played" is written, at the pace it would be heard, into
' speech_output.wav beside this library; a purged voice stops there.
Public Enum SpeechVoicePriority
    SVPNormal = 0
    SVPAlert = 1
End Enum

Public Enum SpeechVoiceSpeakFlags
    SVSFDefault = 0
    SVSFlagsAsync = 1
    SVSFPurgeBeforeSpeak = 2
End Enum

Public Class SpObjectToken
    Friend id, name As String

    Public Function GetDescription(Optional ByVal Locale As Integer = 0) As String
        Return name
    End Function
End Class

Public Class ISpeechObjectTokens
    Friend tokens As New List(Of SpObjectToken)

    Public ReadOnly Property Count() As Integer
        Get
            Return tokens.Count
        End Get
    End Property

    Public Function Item(ByVal Index As Integer) As SpObjectToken
        Return tokens(Index)
    End Function
End Class

Public Class SpVoice
    Public Volume As Integer = 100
    Public Rate As Integer = 0
    Public Priority As SpeechVoicePriority
    Public Voice As SpObjectToken

    Private Shared output_lock As New Object
    Private Shared last_utterance As Integer

    ''' <summary>
    ''' espeak-ng's voices, the one of the current language first as Windows lists its default voice.
    ''' </summary>
    Public Function GetVoices(Optional ByVal RequiredAttributes As String = "", Optional ByVal OptionalAttributes As String = "") As ISpeechObjectTokens
        Dim l_result As New ISpeechObjectTokens
        Dim l_lines() As String = run_espeak("--voices").StandardOutput.ReadToEnd.Split(ControlChars.Lf)
        For l_index As Integer = 1 To l_lines.Length - 1
            Dim l_fields() As String = l_lines(l_index).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If l_fields.Length < 4 Then Continue For
            Dim l_token As New SpObjectToken With {.id = l_fields(1), .name = l_fields(3).Replace("_", " ")}
            If l_token.id.Split("-"c)(0) = Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName Then
                l_result.tokens.Insert(0, l_token)
            Else
                l_result.tokens.Add(l_token)
            End If
        Next
        Return l_result
    End Function

    ''' <summary>
    ''' Speaks and returns once heard, or dropped. Any speech under way is dropped first, as with
    ''' SVSFPurgeBeforeSpeak; empty text only drops it. Rate -10..10 is a third to three times
    ''' espeak-ng's 175 words a minute.
    ''' </summary>
    Public Function Speak(ByVal Text As String, Optional ByVal Flags As SpeechVoiceSpeakFlags = SpeechVoiceSpeakFlags.SVSFDefault) As Integer
        Dim l_utterance As Integer = Threading.Interlocked.Increment(last_utterance)
        If Text = "" Then Return 0
        Dim l_text As String = Path.GetTempFileName
        Dim l_wave As String = l_text & ".wav"
        File.WriteAllText(l_text, Text)
        Dim l_voice As String = If(IsNothing(Voice), "", "-v " & Voice.id & " ")
        Dim l_synthesis As Process = run_espeak(l_voice & "-s " & CInt(175 * Math.Pow(3, Rate / 10)) & " -a " & Volume & " -w """ & l_wave & """ -f """ & l_text & """")
        l_synthesis.WaitForExit()
        File.Delete(l_text)
        If Not File.Exists(l_wave) Then Return 1
        Dim l_sound() As Byte = File.ReadAllBytes(l_wave)
        File.Delete(l_wave)
        SyncLock output_lock
            Using l_out As New FileStream(Path.Combine(Path.GetDirectoryName(GetType(SpVoice).Assembly.Location), "speech_output.wav"), FileMode.Create)
                Dim l_per_tenth As Integer = BitConverter.ToInt32(l_sound, 28) \ 10
                Dim l_position As Integer = 44
                l_out.Write(l_sound, 0, 44)
                While l_position < l_sound.Length AndAlso l_utterance = last_utterance
                    Dim l_count As Integer = Math.Min(l_per_tenth, l_sound.Length - l_position)
                    l_out.Write(l_sound, l_position, l_count)
                    l_position += l_count
                    Threading.Thread.Sleep(100)
                End While
                l_out.Position = 4
                l_out.Write(BitConverter.GetBytes(l_position - 8), 0, 4)
                l_out.Position = 40
                l_out.Write(BitConverter.GetBytes(l_position - 44), 0, 4)
            End Using
        End SyncLock
        Return 0
    End Function

    Private Shared Function run_espeak(ByVal e_arguments As String) As Process
        Return Process.Start(New ProcessStartInfo("espeak-ng", e_arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True})
    End Function
End Class

Public Class SpVoiceClass
    Inherits SpVoice
End Class
