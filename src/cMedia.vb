''' <summary>
''' Plays WAV files through sndPlaySound and one MIDI file at a time through MCI command strings
''' under the fixed alias MBuffer. LeseMID opens the file before SpieleMID, WiederholeMID or
''' StoppeMID act on it, and LoescheMID closes it; F keeps only the last MCI return code.
''' </summary>
Public Class cMedia

#Region "Private Declares"

    Private Declare Function sndPlaySound Lib "winmm.dll" Alias "sndPlaySoundA" (ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
    Private Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer

#End Region

#Region "Private Varibles"

    Private F As Integer
    Private MIDIBuffer As String
    Private Const SND_ASYNC As Integer = &H1
    Private Const SND_LOOP As Integer = &H8
    Private Const SND_MEMORY As Integer = &H4
    Private Const SND_SYNC As Integer = &H0
    Private Const SND_NOSTOP As Integer = &H10

#End Region

#Region "Playback of MIDI and WAV Data"

    Public Sub SpieleWAV(ByVal Datei As String, ByVal Schleife As Boolean)
        If Schleife = False Then
            ' Asynchronous, and with SND_NOSTOP (sum &H11) a sound already playing is not
            ' interrupted; the other branch loops the sound.
            sndPlaySound(Datei, SND_ASYNC + SND_NOSTOP)
        Else
            sndPlaySound(Datei, SND_ASYNC + SND_LOOP)
        End If
    End Sub

    Public Sub StopWAV()
        sndPlaySound("", SND_MEMORY Or SND_SYNC)
    End Sub

    Public Sub LeseMID(ByVal Namen As String)
        F = mciSendString("open """ & Namen & """ alias MBuffer", "", 0, 0)
        ' Millisecond format lets StatusMID compare position and length directly.
        F = mciSendString("set MBuffer time format milliseconds", "", 0, 0)
    End Sub

    Public Sub LoescheMID()
        F = mciSendString("close MBuffer", "", 0, 0)
    End Sub

    Public Sub SpieleMID()
        F = mciSendString("seek MBuffer to 0", "", 0, 0)
        F = mciSendString("play MBuffer", "", 0, 0)
    End Sub

    Public Sub WiederholeMID()
        ' Replays from the start once playback has reached the end; call it repeatedly to keep the
        ' music looping.
        If StatusMID() = False Then SpieleMID()
    End Sub

    Private Function StatusMID() As Boolean
        Dim Vergleich As Integer
        Dim Vergleich2 As Integer

        ' Val reads the leading number from the padded reply, so "5230" gives 5230. Equal position
        ' and length means finished, which returns False.
        MIDIBuffer = Space(40)
        F = mciSendString("status MBuffer position", MIDIBuffer, 40, 0)
        Vergleich = Val(MIDIBuffer)
        F = mciSendString("status MBuffer length", MIDIBuffer, 40, 0)
        Vergleich2 = Val(MIDIBuffer)
        If Vergleich = Vergleich2 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub StoppeMID()
        F = mciSendString("stop MBuffer", "", 0, 0)
    End Sub

#End Region

End Class
