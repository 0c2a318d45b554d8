Imports System.Reflection

''' <summary>
''' cMedia as a game calls it, through the sound stand-ins of stubs/. Private members of cMedia are
''' read by reflection: its own results (F, ER, the handles) and its own declarations.
''' </summary>
Public Class MediaTests

    ''' <summary>
    ''' xUnit builds a new test-class object for each Fact, so every test starts with its own
    ''' cMedia.
    ''' </summary>
    Private MEDIA As New cMedia

    ''' <summary>
    ''' Files go to the temp folder under fixed names and overwrite earlier ones, so each run writes
    ''' fresh content.
    ''' </summary>
    Private Function Datei(ByVal Name As String, ByVal Daten As Byte()) As String
        Dim Pfad As String = IO.Path.Combine(IO.Path.GetTempPath(), Name)
        IO.File.WriteAllBytes(Pfad, Daten)
        Return Pfad
    End Function

    ''' <summary>
    ''' A RIFF/WAVE file, 8-bit mono at 8000 Hz, of the given length in samples.
    ''' </summary>
    Private Function WAV(ByVal Samples As Integer) As String
        Dim Daten As New IO.MemoryStream
        Using W As New IO.BinaryWriter(Daten)
            ' The RIFF size counts the 36 header bytes after the size field plus one byte per
            ' sample; at 8000 bytes a second, 1600 samples last 200 ms.
            W.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : W.Write(36 + Samples) : W.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
            W.Write(16) : W.Write(CShort(1)) : W.Write(CShort(1)) : W.Write(8000) : W.Write(8000) : W.Write(CShort(1)) : W.Write(CShort(8))
            W.Write(Text.Encoding.ASCII.GetBytes("data")) : W.Write(Samples) : W.Write(New Byte(Samples - 1) {})
        End Using
        Return Datei("ton.wav", Daten.ToArray())
    End Function

    Private Function Privat(ByVal Name As String) As Object
        Return GetType(cMedia).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MEDIA)
    End Function

    Private Function Rufe(ByVal Name As String, ByVal ParamArray Argumente As Object()) As Object
        ' Passing an Object() as the ParamArray hands that array itself to Invoke, which writes
        ' ByRef results back into it; Status relies on this.
        Return GetType(cMedia).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance).Invoke(MEDIA, Argumente)
    End Function

    <Fact>
    Sub WAVSpielenStoppenUndSchleife()
        Dim Ton As String = WAV(1600)
        MEDIA.SpieleWAV(Ton, False)
        ' With SND_ASYNC and SND_NOSTOP (&H11) the probe returns 0 while a sound is still playing,
        ' and otherwise starts Ton itself and returns 1.
        Assert.Equal(0, Rufe("sndPlaySound", Ton, &H11))
        MEDIA.StopWAV()
        Assert.Equal(1, Rufe("sndPlaySound", Ton, &H11))
        ' Lets the 200 ms sound that the probe started run out before the looping case.
        Threading.Thread.Sleep(300)
        MEDIA.SpieleWAV(Ton, True)
        Threading.Thread.Sleep(300)
        ' The looped sound still blocks the probe after 300 ms, longer than one 200 ms pass, so it
        ' repeats.
        Assert.Equal(0, Rufe("sndPlaySound", Ton, &H11))
        MEDIA.StopWAV()
        MEDIA.SpieleWAV("/fehlt/ton.wav", False)
        ' A missing file leaves nothing playing; the next StopWAV ends the probe's own sound.
        Assert.Equal(1, Rufe("sndPlaySound", Ton, &H11))
        MEDIA.StopWAV()
    End Sub

    ''' <summary>
    ''' One quarter note at 96 ticks a quarter and 250000 microseconds a quarter: 250 ms.
    ''' </summary>
    Private Function MID() As String
        Return Datei("lied.mid", New Byte() {&H4D, &H54, &H68, &H64, 0, 0, 0, 6, 0, 0, 0, 1, 0, 96,
            &H4D, &H54, &H72, &H6B, 0, 0, 0, 18, 0, &HFF, &H51, 3, &H3, &HD0, &H90,
            0, &H90, 60, 100, &H60, 60, 0, 0, &HFF, &H2F, 0})
    End Function

    ''' <summary>
    ''' Asks the MIDI device for "position" or "length" through cMedia's own mciSendString.
    ''' </summary>
    Private Function Status(ByVal Was As String) As Integer
        ' The reply goes into the 40-character buffer, with 40 as its length and 0 as the
        ' callback.
        Dim Argumente As Object() = {"status MBuffer " & Was, Space(40), 40, 0}
        Rufe("mciSendString", Argumente)
        ' Val reads the leading digits and stops at the first character that is not part of a
        ' number.
        Return CInt(Val(Argumente(1)))
    End Function

    <Fact>
    Sub MIDSpielenWiederholenStoppenSchliessen()
        MEDIA.LeseMID(MID())
        Assert.Equal(0, Privat("F"))
        ' The MID file's single 250 ms note gives a length of 250.
        Assert.Equal(250, Status("length"))
        MEDIA.SpieleMID()
        Assert.True(Rufe("StatusMID"))
        Threading.Thread.Sleep(350)
        ' After 350 ms the 250 ms piece has ended.
        Assert.False(Rufe("StatusMID"))
        MEDIA.WiederholeMID()
        Assert.True(Rufe("StatusMID"))
        MEDIA.StoppeMID()
        Dim Halt As Integer = Status("position")
        Threading.Thread.Sleep(100)
        ' A stopped device keeps its position unchanged.
        Assert.Equal(Halt, Status("position"))
        Assert.InRange(Halt, 0, 200)
        MEDIA.LoescheMID()
        Assert.Equal(0, Privat("F"))
        MEDIA.StoppeMID()
        ' Once LoescheMID has closed the device, stopping it fails, and F holds the error code.
        Assert.NotEqual(0, Privat("F"))
        MEDIA.LeseMID("/fehlt/lied.mid")
        Assert.NotEqual(0, Privat("F"))
    End Sub

    <Fact>
    Sub MidasModulUndWellen()
        MEDIA.InitMidasEngine()
        ' ER is 1 after a successful call and 0 after a failing one.
        Assert.Equal(1, Privat("ER"))
        Dim Modul As String = Datei("musik.mod", New Byte(63) {})
        MEDIA.LoadMidasModul(Modul, 64, True)
        Assert.Equal(1, Privat("ER"))
        MEDIA.FreeMidasModul()
        Assert.Equal(1, Privat("ER"))
        ' A second argument of 64 loads the module, but 65 fails.
        MEDIA.LoadMidasModul(Modul, 65, False)
        Assert.Equal(0, Privat("ER"))
        MEDIA.FreeMidasModul()
        MEDIA.LoadMidasWave(1, WAV(800), True)
        MEDIA.PlayMidasWave(1, 7, 22050, -64, 40)
        MEDIA.VolumeMidasWave(1, 64)
        Assert.Equal(1, Privat("ER"))
        MEDIA.FadeMidasWave(1, 128)
        Assert.Equal(1, Privat("ER"))
        ' A fade value of 128 succeeds here, but 65 fails.
        MEDIA.FadeMidasWave(1, 65)
        Assert.Equal(0, Privat("ER"))
        MEDIA.FrequenzMidasWave(1, 11025)
        Assert.Equal(1, Privat("ER"))
        MEDIA.StoppMidasWave(1)
        Assert.Equal(1, Privat("ER"))
        ' After StoppMidasWave, setting the volume of that wave fails.
        MEDIA.VolumeMidasWave(1, 64)
        Assert.Equal(0, Privat("ER"))
        MEDIA.FreeMidasWave(1)
        Assert.Equal(1, Privat("ER"))
        MEDIA.LoadMidasWave(2, "/fehlt/ton.wav", False)
        MEDIA.PlayMidasWave(2, 0, 22050, 0, 64)
        ' A load that fails leaves slot 2 of Wave_Handle at 0.
        Assert.Equal(0, CType(Privat("Wave_Handle"), Integer())(2))
        ' Index 17 lies beyond cMedia's per-wave arrays, so the call throws instead of setting ER.
        Assert.Throws(Of IndexOutOfRangeException)(Sub() MEDIA.FadeMidasWave(17, 0))
        Assert.Throws(Of IndexOutOfRangeException)(Sub() MEDIA.FrequenzMidasWave(17, 22050))
        MEDIA.DeInitMidasEngine()
        Assert.Equal(1, Privat("ER"))
    End Sub

End Class
