' Wraps the MIDAS sound library in midas11.dll for one music module and up to 17 numbered wave
' samples. InitMidasEngine starts the library, sets mix rate and mixing quality, initializes it,
' starts background playback and opens channels; the other routines use the engine set up there,
' and DeInitMidasEngine takes it down in reverse order. A module is loaded and started in one
' call, and its module and play handles stay in fields until FreeMidasModul stops and frees it.
' Samples are loaded into a slot of Wave_Sample and played into the same slot of Wave_Handle; they
' are then adjusted, stopped or freed by slot number.
Partial Public Class cMedia

#Region "Private Structs"

    ''' <summary>
    ''' Record that MIDASgetModuleInfo fills through its ByRef argument; the ByValTStr attribute
    ''' keeps songName as a fixed 32-character block inline in the structure rather than a string
    ''' pointer, so the integer fields come after that block.
    ''' </summary>
    Private Structure MIDASmoduleInfo
        <VBFixedString(32), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=32)> Public songName As String      'Name of song as string
        Public songLength As Integer         'Number of positions in song
        Public numPatterns As Integer        'Number of patterns
        Public numInstruments As Integer     'Number of instruments
        Public numChannels As Integer        'Number of channels used
    End Structure

    ''' <summary>
    ''' Filled by MIDASgetInstrumentInfo; the name is a 32-character inline block, as in
    ''' MIDASmoduleInfo.
    ''' </summary>
    Private Structure MIDASinstrumentInfo
        <VBFixedString(32), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=32)> Public instName As String         'Name of instrument as a string
    End Structure

    ''' <summary>
    ''' Filled by MIDASgetPlayStatus for a play handle, not a module handle.
    ''' </summary>
    Private Structure MIDASplayStatus
        Public position As Integer           'Current song position
        Public pattern As Integer            'Current pattern number
        Public row As Integer                'Current row within the current pattern
        Public syncInfo As Integer           'Sync info (from the special effect)
        Public songLoopCount As Integer      'Current count of the number of times the song has looped (0 first time)
    End Structure

    ''' <summary>
    ''' One echo tap; MIDASechoSet holds one of these inline.
    ''' </summary>
    Private Structure MIDASecho
        Public delay As Integer              'Delay amount in ms
        Public gain As Integer               'Gain amount (0-255)
        Public reverseChannels As Integer    'TRUE if left/right channels should be reversed
        Public filterType As Integer         'Filter type (0-2)
    End Structure

    ''' <summary>
    ''' The echoes field holds a single MIDASecho inline, not an array, whatever numEchoes says.
    ''' </summary>
    Private Structure MIDASechoSet
        Public feedback As Integer           'Feedback amount (0-255)
        Public gain As Integer               'Overall gain (0-255)
        Public numEchoes As Integer          'Number of echoes to add
        Public echoes As MIDASecho          'Echo data
    End Structure

#End Region

#Region "Private Varibles"

    ''' <summary>
    ''' One working copy of each record type above, kept on the instance.
    ''' </summary>
    Private PMIDASmoduleInfo As MIDASmoduleInfo
    Private PMIDASinstrumentInfo As MIDASinstrumentInfo
    Private PMIDASplayStatus As MIDASplayStatus
    Private PMIDASecho As MIDASecho
    Private PMIDASechoSet As MIDASechoSet

    ''' <summary>
    ''' Receives the negated Boolean result of each DLL call: True converts to -1, so success stores
    ''' 1 and failure stores 0. Each call overwrites it, so it only reflects the latest call.
    ''' </summary>
    Private ER As Integer

    ''' <summary>
    ''' Set by LoadMidasModul and read by FreeMidasModul; a second load replaces both handles, so
    ''' only the newest module can then be stopped and freed through this class.
    ''' </summary>
    Private ModuleHandle As Integer
    Private PlayHandle As Integer
    ''' <summary>
    ''' Slots 0 to 16 (17 entries), indexed by Nummer. Wave_Sample keeps the loaded sample handle,
    ''' Wave_Handle the handle returned when it is played.
    ''' </summary>
    Private Wave_Sample(16) As Integer
    Private Wave_Handle(16) As Integer

    ''' <summary>
    ''' Option identifiers for the first argument of MIDASsetOption and MIDASgetOption;
    ''' InitMidasEngine uses MIXRATE and MIXING_MODE.
    ''' </summary>
    Private Const MIDAS_OPTION_NONE As Short = 0
    Private Const MIDAS_OPTION_MIXRATE As Short = 1
    Private Const MIDAS_OPTION_OUTPUTMODE As Short = 2
    Private Const MIDAS_OPTION_MIXBUFLEN As Short = 3
    Private Const MIDAS_OPTION_MIXBUFBLOCKS As Short = 4
    Private Const MIDAS_OPTION_DSOUND_MODE As Short = 5
    Private Const MIDAS_OPTION_DSOUND_HWND As Short = 6
    Private Const MIDAS_OPTION_DSOUND_OBJECT As Short = 7
    Private Const MIDAS_OPTION_DSOUND_BUFLEN As Short = 8
    Private Const MIDAS_OPTION_16BIT_ULAW_AUTOCONVERT As Short = 9
    Private Const MIDAS_OPTION_FILTER_MODE As Short = 10
    Private Const MIDAS_OPTION_MIXING_MODE As Short = 11
    Private Const MIDAS_OPTION_DEFAULT_STEREO_SEPARATION As Short = 12
    Private Const MIDAS_OPTION_FORCE_NO_SOUND As Short = 13
    ''' <summary>
    ''' Output modes are bit flags, a width bit ORed with a channel bit: MIDAS_MODE_16BIT_STEREO is
    ''' 8 Or 2 = 10, and MIDAS_MODE_8BIT_MONO is 4 Or 1 = 5.
    ''' </summary>
    Private Const MIDAS_MODE_NONE As Short = 0
    Private Const MIDAS_MODE_MONO As Short = 1
    Private Const MIDAS_MODE_STEREO As Short = 2
    Private Const MIDAS_MODE_8BIT As Short = 4
    Private Const MIDAS_MODE_16BIT As Short = 8
    Private Const MIDAS_MODE_8BIT_MONO As Short = (MIDAS_MODE_8BIT Or MIDAS_MODE_MONO)
    Private Const MIDAS_MODE_8BIT_STEREO As Short = (MIDAS_MODE_8BIT Or MIDAS_MODE_STEREO)
    Private Const MIDAS_MODE_16BIT_MONO As Short = (MIDAS_MODE_16BIT Or MIDAS_MODE_MONO)
    Private Const MIDAS_MODE_16BIT_STEREO As Short = (MIDAS_MODE_16BIT Or MIDAS_MODE_STEREO)
    ''' <summary>
    ''' Sample formats are a plain enumeration from 0 to 8, not flags, for the sampleType parameters
    ''' of the raw-sample and stream calls.
    ''' </summary>
    Private Const MIDAS_SAMPLE_NONE As Short = 0
    Private Const MIDAS_SAMPLE_8BIT_MONO As Short = 1
    Private Const MIDAS_SAMPLE_16BIT_MONO As Short = 2
    Private Const MIDAS_SAMPLE_8BIT_STEREO As Short = 3
    Private Const MIDAS_SAMPLE_16BIT_STEREO As Short = 4
    Private Const MIDAS_SAMPLE_ADPCM_MONO As Short = 5
    Private Const MIDAS_SAMPLE_ADPCM_STEREO As Short = 6
    Private Const MIDAS_SAMPLE_ULAW_MONO As Short = 7
    Private Const MIDAS_SAMPLE_ULAW_STEREO As Short = 8
    Private Const MIDAS_LOOP_NO As Short = 0
    Private Const MIDAS_LOOP_YES As Short = 1
    ''' <summary>
    ''' Panning scale for MIDASplaySample and MIDASsetSamplePanning runs from -64 for full left
    ''' through 0 to 64 for full right, with 128 as a separate surround value outside that range.
    ''' </summary>
    Private Const MIDAS_PAN_LEFT As Short = -64
    Private Const MIDAS_PAN_MIDDLE As Short = 0
    Private Const MIDAS_PAN_RIGHT As Short = 64
    Private Const MIDAS_PAN_SURROUND As Short = 128
    ''' <summary>
    ''' The same value -1 asks the library to pick a channel and also marks an illegal channel.
    ''' </summary>
    Private Const MIDAS_CHANNEL_AUTO As Short = -1
    Private Const MIDAS_ILLEGAL_CHANNEL As Short = -1
    Private Const MIDAS_DSOUND_DISABLED As Short = 0
    Private Const MIDAS_DSOUND_STREAM As Short = 1
    Private Const MIDAS_DSOUND_PRIMARY As Short = 2
    Private Const MIDAS_DSOUND_FORCE_STREAM As Short = 3
    Private Const MIDAS_POSITION_DEFAULT As Integer = -1
    Private Const MIDAS_FILTER_NONE As Short = 0
    Private Const MIDAS_FILTER_LESS As Short = 1
    Private Const MIDAS_FILTER_MORE As Short = 2
    Private Const MIDAS_FILTER_AUTO As Short = 3
    Private Const MIDAS_ECHO_FILTER_NONE As Short = 0
    Private Const MIDAS_ECHO_FILTER_LOWPASS As Short = 1
    Private Const MIDAS_ECHO_FILTER_HIGHPASS As Short = 2
    Private Const MIDAS_MIX_NORMAL_QUALITY As Short = 0
    Private Const MIDAS_MIX_HIGH_QUALITY As Short = 1
    Private Const MIDAS_SAMPLE_STOPPED As Short = 0
    Private Const MIDAS_SAMPLE_PLAYING As Short = 1

#End Region

#Region "Private Declares"

    'DLL-Aufrufe die nur lokal benutzt werden
    Private Declare Function MIDASgetLastError Lib "midas11.dll" Alias "_MIDASgetLastError@0" () As Integer
    ''' <summary>
    ''' The aliases carry stdcall name decoration, where the number after @ is the byte size of the
    ''' arguments: MIDASgetErrorMessage@4 takes one Integer and MIDASplaySample@24 takes six. String
    ''' parameters use Declare's default ANSI marshalling.
    ''' </summary>
    Private Declare Function MIDASgetErrorMessage Lib "midas11.dll" Alias "_MIDASgetErrorMessage@4" (ByVal errorCode As Integer) As String
    Private Declare Function MIDASstartup Lib "midas11.dll" Alias "_MIDASstartup@0" () As Boolean
    Private Declare Function MIDASconfig Lib "midas11.dll" Alias "_MIDASconfig@0" () As Boolean
    Private Declare Function MIDASloadConfig Lib "midas11.dll" Alias "_MIDASloadConfig@4" (ByVal fileName As String) As Boolean
    Private Declare Function MIDASsaveConfig Lib "midas11.dll" Alias "_MIDASsaveConfig@4" (ByVal fileName As String) As Boolean
    Private Declare Function MIDASreadConfigRegistry Lib "midas11.dll" Alias "_MIDASreadConfigRegistry@8" (ByVal key As Integer, ByVal subKey As String) As Boolean
    Private Declare Function MIDASwriteConfigRegistry Lib "midas11.dll" Alias "_MIDASwriteConfigRegistry@8" (ByVal key As Integer, ByVal subKey As String) As Boolean
    Private Declare Function MIDASinit Lib "midas11.dll" Alias "_MIDASinit@0" () As Boolean
    Private Declare Function MIDASsetOption Lib "midas11.dll" Alias "_MIDASsetOption@8" (ByVal soption As Integer, ByVal value As Integer) As Boolean
    Private Declare Function MIDASgetOption Lib "midas11.dll" Alias "_MIDASgetOption@4" (ByVal soption As Integer) As Integer
    Private Declare Function MIDASclose Lib "midas11.dll" Alias "_MIDASclose@0" () As Boolean
    Private Declare Function MIDASsuspend Lib "midas11.dll" Alias "_MIDASsuspend@0" () As Boolean
    Private Declare Function MIDASresume Lib "midas11.dll" Alias "_MIDASresume@0" () As Boolean
    Private Declare Function MIDASopenChannels Lib "midas11.dll" Alias "_MIDASopenChannels@4" (ByVal numChannels As Integer) As Boolean
    Private Declare Function MIDAScloseChannels Lib "midas11.dll" Alias "_MIDAScloseChannels@0" () As Boolean
    Private Declare Function MIDASsetAmplification Lib "midas11.dll" Alias "_MIDASsetAmplification@4" (ByVal amplification As Integer) As Boolean
    Private Declare Function MIDASstartBackgroundPlay Lib "midas11.dll" Alias "_MIDASstartBackgroundPlay@4" (ByVal pollRate As Integer) As Boolean
    Private Declare Function MIDASstopBackgroundPlay Lib "midas11.dll" Alias "_MIDASstopBackgroundPlay@0" () As Boolean
    Private Declare Function MIDASpoll Lib "midas11.dll" Alias "_MIDASpoll@0" () As Boolean
    Private Declare Function MIDASlock Lib "midas11.dll" Alias "_MIDASlock@0" () As Boolean
    Private Declare Function MIDASunlock Lib "midas11.dll" Alias "_MIDASunlock@0" () As Boolean
    Private Declare Function MIDASgetVersionString Lib "midas11.dll" Alias "_MIDASgetVersionString@0" () As String
    Private Declare Function MIDASallocateChannel Lib "midas11.dll" Alias "_MIDASallocateChannel@0" () As Integer
    Private Declare Function MIDASfreeChannel Lib "midas11.dll" Alias "_MIDASfreeChannel@4" (ByVal channel As Integer) As Boolean
    ''' <summary>
    ''' MIDASloadModule returns a module handle, and MIDASplayModule turns it into a separate play
    ''' handle; the stop, volume and status calls take the play handle, while freeing takes the
    ''' module handle.
    ''' </summary>
    Private Declare Function MIDASloadModule Lib "midas11.dll" Alias "_MIDASloadModule@4" (ByVal fileName As String) As Integer
    Private Declare Function MIDASplayModule Lib "midas11.dll" Alias "_MIDASplayModule@8" (ByVal moduleHandle As Integer, ByVal loopSong As Boolean) As Integer
    Private Declare Function MIDASplayModuleSection Lib "midas11.dll" Alias "_MIDASplayModuleSection@20" (ByVal moduleHandle As Integer, ByVal startPos As Integer, ByVal endPos As Integer, ByVal restartPos As Integer, ByVal loopSong As Boolean) As Integer
    Private Declare Function MIDASstopModule Lib "midas11.dll" Alias "_MIDASstopModule@4" (ByVal playHandle As Integer) As Boolean
    Private Declare Function MIDASfreeModule Lib "midas11.dll" Alias "_MIDASfreeModule@4" (ByVal moduleHandle As Integer) As Boolean
    ''' <summary>
    ''' ByRef structure arguments let the DLL write straight into the caller's record.
    ''' </summary>
    Private Declare Function MIDASgetPlayStatus Lib "midas11.dll" Alias "_MIDASgetPlayStatus@8" (ByVal playHandle As Integer, ByRef status As MIDASplayStatus) As Boolean
    Private Declare Function MIDASsetPosition Lib "midas11.dll" Alias "_MIDASsetPosition@8" (ByVal playHandle As Integer, ByVal newPosition As Integer) As Boolean
    Private Declare Function MIDASsetMusicVolume Lib "midas11.dll" Alias "_MIDASsetMusicVolume@8" (ByVal playHandle As Integer, ByVal volume As Integer) As Boolean
    Private Declare Function MIDASgetModuleInfo Lib "midas11.dll" Alias "_MIDASgetModuleInfo@8" (ByVal moduleHandle As Integer, ByRef info As MIDASmoduleInfo) As Boolean
    Private Declare Function MIDASgetInstrumentInfo Lib "midas11.dll" Alias "_MIDASgetInstrumentInfo@12" (ByVal moduleHandle As Integer, ByVal instNum As Integer, ByRef info As MIDASinstrumentInfo) As Boolean
    Private Declare Function MIDASfadeMusicChannel Lib "midas11.dll" Alias "_MIDASfadeMusicChannel@12" (ByVal playHandle As Integer, ByVal channel As Integer, ByVal fade As Integer) As Boolean
    Private Declare Function MIDASloadRawSample Lib "midas11.dll" Alias "_MIDASloadRawSample@12" (ByVal fileName As String, ByRef sampleType As Integer, ByRef loopSample As Integer) As Integer
    Private Declare Function MIDASloadWaveSample Lib "midas11.dll" Alias "_MIDASloadWaveSample@8" (ByVal fileName As String, ByVal loopSample As Integer) As Integer
    Private Declare Function MIDASfreeSample Lib "midas11.dll" Alias "_MIDASfreeSample@4" (ByVal sample As Integer) As Boolean
    Private Declare Function MIDASallocAutoEffectChannels Lib "midas11.dll" Alias "_MIDASallocAutoEffectChannels@4" (ByVal numChannels As Integer) As Boolean
    Private Declare Function MIDASfreeAutoEffectChannels Lib "midas11.dll" Alias "_MIDASfreeAutoEffectChannels@0" () As Boolean
    Private Declare Function MIDASplaySample Lib "midas11.dll" Alias "_MIDASplaySample@24" (ByVal sample As Integer, ByVal channel As Integer, ByVal priority As Integer, ByVal rate As Integer, ByVal volume As Integer, ByVal panning As Integer) As Integer
    Private Declare Function MIDASstopSample Lib "midas11.dll" Alias "_MIDASstopSample@4" (ByVal sample As Integer) As Boolean
    Private Declare Function MIDASsetSampleRate Lib "midas11.dll" Alias "_MIDASsetSampleRate@8" (ByVal sample As Integer, ByVal rate As Integer) As Boolean
    Private Declare Function MIDASsetSampleVolume Lib "midas11.dll" Alias "_MIDASsetSampleVolume@8" (ByVal sample As Integer, ByVal volume As Integer) As Boolean
    Private Declare Function MIDASsetSamplePanning Lib "midas11.dll" Alias "_MIDASsetSamplePanning@8" (ByVal sample As Integer, ByVal panning As Integer) As Boolean
    Private Declare Function MIDASsetSamplePriority Lib "midas11.dll" Alias "_MIDASsetSamplePriority@8" (ByVal sample As Integer, ByVal priority As Integer) As Boolean
    Private Declare Function MIDASgetSamplePlayStatus Lib "midas11.dll" Alias "_MIDASgetSamplePlayStatus@4" (ByVal sample As Integer) As Integer
    Private Declare Function MIDASplayStreamFile Lib "midas11.dll" Alias "_MIDASplayStreamFile@20" (ByVal fileName As String, ByVal sampleType As Integer, ByVal sampleRate As Integer, ByVal bufferLength As Integer, ByVal loopStream As Integer) As Integer
    Private Declare Function MIDASplayStreamWaveFile Lib "midas11.dll" Alias "_MIDASplayStreamWaveFile@12" (ByVal fileName As String, ByVal bufferLength As Integer, ByVal loopStream As Integer) As Integer
    Private Declare Function MIDASstopStream Lib "midas11.dll" Alias "_MIDASstopStream@4" (ByVal stream As Integer) As Boolean
    Private Declare Function MIDASplayStreamPolling Lib "midas11.dll" Alias "_MIDASplayStreamPolling@12" (ByVal sampleType As Integer, ByVal sampleRate As Integer, ByVal bufferLength As Integer) As Integer
    Private Declare Function MIDASfeedStreamData Lib "midas11.dll" Alias "_MIDASfeedStreamData@16" (ByVal stream As Integer, ByVal data As Integer, ByVal numBytes As Integer, ByVal feedAll As Boolean) As Integer
    Private Declare Function MIDASremoveEchoEffect Lib "midas11.dll" Alias "_MIDASremoveEchoEffect@4" (ByRef echoHandle As Integer) As Boolean
    Private Declare Function MIDASsetStreamRate Lib "midas11.dll" Alias "_MIDASsetStreamRate@8" (ByVal stream As Integer, ByVal rate As Integer) As Boolean
    Private Declare Function MIDASsetStreamVolume Lib "midas11.dll" Alias "_MIDASsetStreamVolume@8" (ByVal stream As Integer, ByVal volume As Integer) As Boolean
    Private Declare Function MIDASsetStreamPanning Lib "midas11.dll" Alias "_MIDASsetStreamPanning@8" (ByVal stream As Integer, ByVal panning As Integer) As Boolean
    Private Declare Function MIDASgetStreamBytesBuffered Lib "midas11.dll" Alias "_MIDASgetStreamBytesBuffered@4" (ByVal stream As Integer) As Integer
    Private Declare Function MIDASpauseStream Lib "midas11.dll" Alias "_MIDASpauseStream@4" (ByVal stream As Integer) As Boolean
    Private Declare Function MIDASresumeStream Lib "midas11.dll" Alias "_MIDASresumeStream@4" (ByVal stream As Integer) As Boolean

#End Region

#Region "Player Besond Midas"

    Public Sub InitMidasEngine()
        ' On Error Resume Next skips any exception from a call, such as a missing midas11.dll, and
        ' goes on with the next line; failures that come back as a return value only end up in ER.
        On Error Resume Next
        ' Startup runs first, and both options are set before MIDASinit, so the mixer is
        ' initialized at 22050 Hz with normal-quality mixing.
        ER = -(MIDASstartup())
        ER = -(MIDASsetOption(MIDAS_OPTION_MIXRATE, 22050))
        ER = -(MIDASsetOption(MIDAS_OPTION_MIXING_MODE, MIDAS_MIX_NORMAL_QUALITY))
        ER = -(MIDASinit())
        ' Background play starts with poll rate 100, and 8 channels are opened after it.
        ER = -(MIDASstartBackgroundPlay(100))
        ER = -(MIDASopenChannels(8))
    End Sub

    ''' <summary>
    ''' Undoes InitMidasEngine in reverse: it closes channels, then stops background play, then
    ''' closes the library itself.
    ''' </summary>
    Public Sub DeInitMidasEngine()
        On Error Resume Next
        ER = -(MIDAScloseChannels())
        ER = -(MIDASstopBackgroundPlay())
        ER = -(MIDASclose())
    End Sub

    ''' <summary>
    ''' Volume is a Byte, so 0 to 255 goes to MIDASsetMusicVolume for the new play handle.
    ''' </summary>
    Public Sub LoadMidasModul(ByVal DateiName As String, ByVal Volume As Byte, ByVal Loops As Boolean)
        On Error Resume Next
        ModuleHandle = MIDASloadModule(DateiName)
        ' Playback starts as soon as the module is loaded; Loops passes straight through as
        ' loopSong.
        PlayHandle = MIDASplayModule(ModuleHandle, Loops)
        ER = -(MIDASsetMusicVolume(PlayHandle, Volume))
    End Sub

    Public Sub FreeMidasModul()
        On Error Resume Next
        ' Playback is stopped through the play handle before the module data is freed through the
        ' module handle.
        ER = -(MIDASstopModule(PlayHandle))
        ER = -(MIDASfreeModule(ModuleHandle))
    End Sub

    ''' <summary>
    ''' Nummer selects slot 0 to 16. A Byte above 16 raises an index error that On Error Resume Next
    ''' skips, so no handle is stored. Loading into a filled slot replaces the stored handle, and
    ''' the only code here that releases a slot's handle is FreeMidasWave.
    ''' </summary>
    Public Sub LoadMidasWave(ByVal Nummer As Byte, ByVal DateiName As String, ByVal Loops As Boolean)
        On Error Resume Next
        Wave_Sample(Nummer) = MIDASloadWaveSample(DateiName, Loops)
    End Sub

    Public Sub PlayMidasWave(ByVal Nummer As Byte, ByVal Kanal As Byte, ByVal Frequenz As Integer, ByVal Fade As Short, ByVal Volume As Byte)
        On Error Resume Next
        ' The call gets channel Kanal, priority 0, rate Frequenz, the volume, and Fade as the
        ' panning value on the MIDAS_PAN scale. The returned handle replaces the one in the same
        ' Wave_Handle slot, and the later volume, panning, rate and stop routines act on it.
        Wave_Handle(Nummer) = MIDASplaySample(Wave_Sample(Nummer), Kanal, 0, Frequenz, Volume, Fade)
    End Sub

    Public Sub StoppMidasWave(ByVal Nummer As Byte)
        On Error Resume Next
        ' Acts on the handle from the most recent PlayMidasWave for this slot.
        ER = -(MIDASstopSample(Wave_Handle(Nummer)))
    End Sub

    Public Sub FreeMidasWave(ByVal Nummer As Byte)
        On Error Resume Next
        ' Releases the loaded sample; the slot keeps the old value until the next LoadMidasWave
        ' writes it.
        ER = -(MIDASfreeSample(Wave_Sample(Nummer)))
    End Sub

    Public Sub VolumeMidasWave(ByVal Nummer As Byte, ByVal Volume As Byte)
        On Error Resume Next
        ' Changes the volume of the latest playback in the slot, 0 to 255 from the Byte.
        ER = -(MIDASsetSampleVolume(Wave_Handle(Nummer), Volume))
    End Sub

    ''' <summary>
    ''' This routine has no On Error Resume Next, so an index error for Nummer above 16, or a
    ''' failure to reach the DLL, goes to the caller. Fade is the panning value, -64 to 64 or 128
    ''' for surround.
    ''' </summary>
    Public Sub FadeMidasWave(ByVal Nummer As Byte, ByVal Fade As Short)
        ER = -(MIDASsetSamplePanning(Wave_Handle(Nummer), Fade))
    End Sub

    ''' <summary>
    ''' Also runs without error suppression; Frequenz becomes the new play rate of the latest
    ''' playback in the slot.
    ''' </summary>
    Public Sub FrequenzMidasWave(ByVal Nummer As Byte, ByVal Frequenz As Integer)
        ER = -(MIDASsetSampleRate(Wave_Handle(Nummer), Frequenz))
    End Sub

#End Region

End Class
