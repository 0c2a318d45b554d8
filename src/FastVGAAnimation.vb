''' <summary>
''' Keeps a fixed table of 256 animated objects, addressed by Byte slot number. Each holds position,
''' speed, a direction code, frame counters, a four-point path, two tick counters and assorted flags
''' and values, read and written through paired Setze/Lese methods. A caller reserves a slot with
''' ObjektReservieren and gives it a non-empty Idee, then sets it up with SetzeObjekt and
''' SetzeAnimation. After that it calls MoveObjekt or MovePath and Animation once per tick.
''' Animation returns the current frame number, and the GetObjekt image readers use it as an index
''' into a frame-rectangle table that SetzeObjektBild fills and all objects share.
''' </summary>
Public Class FastVGAAnimation
    ''' <summary>
    ''' This is a value type, so reading an element copies it, and every change below writes through
    ''' Objekt(n) directly. A default instance is disabled and invisible, and it has no path arrays.
    ''' </summary>
    Private Structure ObjektType
        Dim Visible As Boolean
        Dim Enabled As Boolean
        Dim Pause, PauseI As Byte
        Dim AnimS, AnimE, AnimI As Byte
        Dim AnimF As Boolean
        Dim XSP, YSP As Integer
        Dim XB, YB, X, Y As Integer
        Dim R As Byte
        Dim Exist As Boolean
        Dim Explode As Boolean
        Dim Schleife As Boolean
        Dim Steuerrung As Boolean
        Dim Shoot As Boolean
        Dim Atack As Boolean
        Dim Energie As Integer
        Dim Power As Integer
        Dim PathX() As Integer
        Dim PathY() As Integer
        Dim PathN As Byte
        Dim Intervall As Byte
        Dim OtherIntervall As Byte
        Dim Idee, Info As String
        Dim Breite, Höhe As Integer
        ''' <summary>
        ''' Gives both path arrays four entries, indices 0 to 3, which are the waypoints SetzePath
        ''' fills and MovePath cycles through.
        ''' </summary>
        Public Sub Initialize()
            ReDim PathX(3)
            ReDim PathY(3)
        End Sub
    End Structure

    ''' <summary>
    ''' This is the highest index, so the arrays run from 0 to 255 and every Byte value is a valid
    ''' slot or frame number.
    ''' </summary>
    Const ObjektMax As Byte = 255
    Private Objekt(ObjektMax) As ObjektType
    ''' <summary>
    ''' These rectangle tables are indexed by frame number, not by object slot, so all objects share
    ''' one set of frames.
    ''' </summary>
    Private ObjektBildX(ObjektMax) As Integer
    Private ObjektBildY(ObjektMax) As Integer
    Private ObjektBildBreite(ObjektMax) As Integer
    Private ObjektBildHöhe(ObjektMax) As Integer

    ''' <summary>
    ''' Stores the source rectangle for frame Kanal; an object shows it whenever its AnimI equals
    ''' Kanal.
    ''' </summary>
    Sub SetzeObjektBild(ByVal Kanal As Byte, ByVal X As Integer, ByVal Y As Integer, ByVal Breite As Integer, ByVal Höhe As Integer)
        ObjektBildX(Kanal) = X
        ObjektBildY(Kanal) = Y
        ObjektBildBreite(Kanal) = Breite
        ObjektBildHöhe(Kanal) = Höhe
    End Sub

    ''' <summary>
    ''' Restarts the sequence at Start and arms the pause countdown. Enabled is left unchanged, so
    ''' Animation does nothing until SetzeObjekt or SetzeEnabled turns the object on.
    ''' </summary>
    Sub SetzeAnimation(ByVal Start As Byte, ByVal Ende As Byte, ByVal Pause As Byte, ByVal Schleife As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).AnimS = Start
        Objekt(ObjektNummer).AnimE = Ende
        Objekt(ObjektNummer).AnimI = Start
        Objekt(ObjektNummer).Pause = Pause
        Objekt(ObjektNummer).PauseI = Pause
        Objekt(ObjektNummer).AnimF = False
        Objekt(ObjektNummer).Schleife = Schleife
    End Sub

    ''' <summary>
    ''' Enables and shows the slot and resets both interval counters. Animation and path state are
    ''' left as they were, and Richtung becomes the code that MoveObjekt reads.
    ''' </summary>
    Sub SetzeObjekt(ByVal X As Integer, ByVal Y As Integer, ByVal SXP As Integer, ByVal SYP As Integer, ByVal Richtung As Byte, ByVal Breite As Integer, ByVal Höhe As Integer, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Enabled = True
        Objekt(ObjektNummer).Visible = True
        Objekt(ObjektNummer).X = X
        Objekt(ObjektNummer).Y = Y
        Objekt(ObjektNummer).XSP = SXP
        Objekt(ObjektNummer).YSP = SYP
        Objekt(ObjektNummer).R = Richtung
        Objekt(ObjektNummer).Intervall = 0
        Objekt(ObjektNummer).OtherIntervall = 0
        Objekt(ObjektNummer).Breite = Breite
        Objekt(ObjektNummer).Höhe = Höhe
    End Sub

    Sub MoveObjekt(ByVal ObjektNummer As Byte)
        If Objekt(ObjektNummer).Enabled = False Then
            Exit Sub
        End If
        ' Code 8 subtracts YSP from Y, 2 adds it, 4 subtracts XSP from X and 6 adds it. Codes 7,
        ' 9, 1 and 3 each combine one vertical and one horizontal step. Any other code, including
        ' the default 0, leaves the position unchanged.
        Select Case Objekt(ObjektNummer).R
            Case 8
                Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y - Objekt(ObjektNummer).YSP
            Case 2
                Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y + Objekt(ObjektNummer).YSP
            Case 4
                Objekt(ObjektNummer).X = Objekt(ObjektNummer).X - Objekt(ObjektNummer).XSP
            Case 6
                Objekt(ObjektNummer).X = Objekt(ObjektNummer).X + Objekt(ObjektNummer).XSP

            Case 7
                Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y - Objekt(ObjektNummer).YSP
                Objekt(ObjektNummer).X = Objekt(ObjektNummer).X - Objekt(ObjektNummer).XSP
            Case 9
                Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y - Objekt(ObjektNummer).YSP
                Objekt(ObjektNummer).X = Objekt(ObjektNummer).X + Objekt(ObjektNummer).XSP
            Case 1
                Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y + Objekt(ObjektNummer).YSP
                Objekt(ObjektNummer).X = Objekt(ObjektNummer).X - Objekt(ObjektNummer).XSP
            Case 3
                Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y + Objekt(ObjektNummer).YSP
                Objekt(ObjektNummer).X = Objekt(ObjektNummer).X + Objekt(ObjektNummer).XSP
        End Select
    End Sub
    ''' <summary>
    ''' Steps the frames once through. Each frame lasts Pause+1 calls, and at AnimE the frame stays
    ''' put with AnimF set. Example with Start 2, End 4, Pause 1: it returns 2,3,3,4,4,4, sets AnimF
    ''' on the sixth call and does nothing more until SetzeAnimation clears AnimF.
    ''' </summary>
    Private Sub AnimationN(ByVal ObjektNummer As Byte)
        If Objekt(ObjektNummer).AnimF = True Then
            Exit Sub
        End If
        If Objekt(ObjektNummer).PauseI > 0 Then
            Objekt(ObjektNummer).PauseI -= 1
        Else
            If Objekt(ObjektNummer).AnimI < Objekt(ObjektNummer).AnimE Then
                Objekt(ObjektNummer).AnimI += 1
            Else
                Objekt(ObjektNummer).AnimF = True
                Objekt(ObjektNummer).AnimI = Objekt(ObjektNummer).AnimE
            End If
            Objekt(ObjektNummer).PauseI = Objekt(ObjektNummer).Pause
        End If

    End Sub

    ''' <summary>
    ''' Steps the frames in a loop. AnimF is cleared on every call and set only on the call that
    ''' wraps AnimI back to AnimS, so LeseAnimation reports true once per cycle. Example with Start
    ''' 2, End 4, Pause 1: it returns 2,3,3,4,4,2,2,3 and so on, with AnimF true only on the sixth
    ''' call.
    ''' </summary>
    Private Sub AnimationL(ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).AnimF = False
        If Objekt(ObjektNummer).PauseI > 0 Then
            Objekt(ObjektNummer).PauseI -= 1
        Else
            If Objekt(ObjektNummer).AnimI < Objekt(ObjektNummer).AnimE Then
                Objekt(ObjektNummer).AnimI += 1
            Else
                Objekt(ObjektNummer).AnimF = True
                Objekt(ObjektNummer).AnimI = Objekt(ObjektNummer).AnimS
            End If
            Objekt(ObjektNummer).PauseI = Objekt(ObjektNummer).Pause
        End If

    End Sub
    ''' <summary>
    ''' Advances one tick in loop or one-shot mode and returns the resulting frame. For a disabled
    ''' object nothing advances and the function falls through, returning the Byte default 0.
    ''' </summary>
    Function Animation(ByVal ObjektNummer As Byte) As Byte
        If Objekt(ObjektNummer).Enabled = True Then
            If Objekt(ObjektNummer).Schleife = True Then
                AnimationL(ObjektNummer)
            Else
                AnimationN(ObjektNummer)
            End If
            Return Objekt(ObjektNummer).AnimI
        End If
    End Function

    ''' <summary>
    ''' Reads the rectangle of the object's current frame, so these four readers follow whatever
    ''' frame Animation last set.
    ''' </summary>
    Function GetObjektBildX(ByVal ObjektNummer As Byte) As Integer
        Return ObjektBildX(Objekt(ObjektNummer).AnimI)
    End Function

    Function GetObjektBildY(ByVal ObjektNummer As Byte) As Integer
        Return ObjektBildY(Objekt(ObjektNummer).AnimI)
    End Function
    Function GetObjektBreit(ByVal ObjektNummer As Byte) As Integer
        Return ObjektBildBreite(Objekt(ObjektNummer).AnimI)
    End Function
    Function GetObjektHoehe(ByVal ObjektNummer As Byte) As Integer
        Return ObjektBildHöhe(Objekt(ObjektNummer).AnimI)
    End Function
    Sub SetzeSteuerrung(ByVal Wert As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Steuerrung = Wert
    End Sub
    Sub SetzeVisibled(ByVal Wert As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Visible = Wert
    End Sub
    Sub SetzeEnabled(ByVal Wert As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Enabled = Wert
    End Sub
    Function LeseSteuerrung(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).Steuerrung
    End Function
    Function LeseVisibled(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).Visible
    End Function
    Function LeseEnabled(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).Enabled
    End Function
    ''' <summary>
    ''' True once a one-shot sequence has ended, or for the single tick on which a looping sequence
    ''' wraps.
    ''' </summary>
    Function LeseAnimation(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).AnimF
    End Function
    Sub SetzeRichtung(ByVal Wert As Byte, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).R = Wert
    End Sub
    Function LeseRichtung(ByVal ObjektNummer As Byte) As Byte
        Return Objekt(ObjektNummer).R
    End Function
    Function LeseObjektX(ByVal ObjektNummer As Byte) As Integer
        Return Objekt(ObjektNummer).X
    End Function
    Function LeseObjektY(ByVal ObjektNummer As Byte) As Integer
        Return Objekt(ObjektNummer).Y
    End Function
    Sub SetzeObjektXY(ByVal X As Integer, ByVal Y As Integer, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).X = X
        Objekt(ObjektNummer).Y = Y
    End Sub
    Sub SetzeObjektSpeedXY(ByVal X As Integer, ByVal Y As Integer, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).XSP = X
        Objekt(ObjektNummer).YSP = Y
    End Sub
    Sub SetzeExist(ByVal Wert As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Exist = Wert
    End Sub
    Function LeseExist(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).Exist
    End Function
    Sub SetzeAtack(ByVal Wert As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Atack = Wert
    End Sub
    Function LeseAtack(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).Atack
    End Function
    ''' <summary>
    ''' Idee also marks the slot as taken, since ObjektReservieren treats a slot with an empty Idee
    ''' as free.
    ''' </summary>
    Sub SetzeIdee(ByVal Wert As String, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Idee = Wert
    End Sub
    Function LeseIdee(ByVal ObjektNummer As Byte) As String
        Return Objekt(ObjektNummer).Idee
    End Function

    ''' <summary>
    ''' Creates the path arrays on first use, stores the four waypoints and restarts at the first
    ''' one. MovePath indexes these arrays, so this call must come first for any slot that
    ''' SetzeObjekt or ObjektFreigabe set up.
    ''' </summary>
    Sub SetzePath(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal X3 As Integer, ByVal Y3 As Integer, ByVal X4 As Integer, ByVal Y4 As Integer, ByVal ObjektNummer As Byte)
        If Objekt(ObjektNummer).PathX Is Nothing OrElse Objekt(ObjektNummer).PathY Is Nothing Then
            Objekt(ObjektNummer).Initialize()
        End If

        Objekt(ObjektNummer).PathX(0) = X1
        Objekt(ObjektNummer).PathY(0) = Y1
        Objekt(ObjektNummer).PathX(1) = X2
        Objekt(ObjektNummer).PathY(1) = Y2
        Objekt(ObjektNummer).PathX(2) = X3
        Objekt(ObjektNummer).PathY(2) = Y3
        Objekt(ObjektNummer).PathX(3) = X4
        Objekt(ObjektNummer).PathY(3) = Y4
        Objekt(ObjektNummer).PathN = 0
    End Sub


    ''' <summary>
    ''' Each axis moves by one speed step toward the current waypoint on its own, so a diagonal leg
    ''' moves in both axes until one of them matches.
    ''' </summary>
    Sub MovePath(ByVal ObjektNummer As Byte)
        If Objekt(ObjektNummer).Enabled = False Then
            Exit Sub
        End If

        If Objekt(ObjektNummer).X < Objekt(ObjektNummer).PathX(Objekt(ObjektNummer).PathN) Then
            Objekt(ObjektNummer).X = Objekt(ObjektNummer).X + Objekt(ObjektNummer).XSP
        End If
        If Objekt(ObjektNummer).X > Objekt(ObjektNummer).PathX(Objekt(ObjektNummer).PathN) Then
            Objekt(ObjektNummer).X = Objekt(ObjektNummer).X - Objekt(ObjektNummer).XSP
        End If

        If Objekt(ObjektNummer).Y < Objekt(ObjektNummer).PathY(Objekt(ObjektNummer).PathN) Then
            Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y + Objekt(ObjektNummer).YSP
        End If
        If Objekt(ObjektNummer).Y > Objekt(ObjektNummer).PathY(Objekt(ObjektNummer).PathN) Then
            Objekt(ObjektNummer).Y = Objekt(ObjektNummer).Y - Objekt(ObjektNummer).YSP
        End If


        ' The waypoint counts as reached when X and Y are both within 3 of it; this tolerance lets
        ' steps larger than 1 still register arrival. Example: X 100 and waypoint X 103 give 96 <
        ' 103 and 104 > 103, so the X test passes. The index then advances 0, 1, 2, 3 and wraps
        ' back to 0.
        If Objekt(ObjektNummer).X - 4 < Objekt(ObjektNummer).PathX(Objekt(ObjektNummer).PathN) AndAlso Objekt(ObjektNummer).X + 4 > Objekt(ObjektNummer).PathX(Objekt(ObjektNummer).PathN) Then
            If Objekt(ObjektNummer).Y - 4 < Objekt(ObjektNummer).PathY(Objekt(ObjektNummer).PathN) AndAlso Objekt(ObjektNummer).Y + 4 > Objekt(ObjektNummer).PathY(Objekt(ObjektNummer).PathN) Then
                If Objekt(ObjektNummer).PathN < 3 Then
                    Objekt(ObjektNummer).PathN += 1
                Else
                    Objekt(ObjektNummer).PathN = 0
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works on copies, so neither object changes. It only tests whether Self's centre lies inside
    ''' Other's rectangle, so swapping the arguments can change the result. The / operator yields a
    ''' Double, which keeps half-pixel centres. Example: Self X 10 and Breite 20 give centre 20,
    ''' which lies inside Other X 15, Breite 10 (15 to 25).
    ''' </summary>
    Function LeseObjektCollision(ByVal SelfObjektNummer As Byte, ByVal OtherObjektNummer As Byte) As Boolean
        Dim Self As ObjektType = Objekt(SelfObjektNummer)
        Dim Other As ObjektType = Objekt(OtherObjektNummer)
        Dim colls As Boolean = False
        If Self.Enabled = True AndAlso Other.Enabled = True Then
            If Self.X + Self.Breite / 2 >= Other.X AndAlso Self.X + Self.Breite / 2 <= Other.X + Other.Breite Then
                If Self.Y + Self.Höhe / 2 >= Other.Y AndAlso Self.Y + Self.Höhe / 2 <= Other.Y + Other.Höhe Then
                    colls = True
                End If
            End If
        End If
        Return colls
    End Function
    Function ObjekteMaximal() As Byte
        Return ObjektMax
    End Function
    ''' <summary>
    ''' Overwrites the slot with a default structure: disabled, invisible, counters at zero, and
    ''' Idee and the path arrays Nothing. ObjektReservieren then sees the slot as free.
    ''' </summary>
    Sub ObjektFreigabe(ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer) = New ObjektType
    End Sub
    ''' <summary>
    ''' Returns the first slot from 1 upward whose Idee is empty or Nothing, since VB string
    ''' equality treats the two alike. Slot 0 is never handed out, and 0 is also returned when slots
    ''' 1 to 255 are all taken. The slot is not marked here, so the same number comes back until the
    ''' caller sets a non-empty Idee.
    ''' </summary>
    Function ObjektReservieren() As Byte
        Dim FreieNummer As Byte = 0
        ' Nummer is a Short because a Byte counter would overflow when the loop steps past 255.
        For Nummer As Short = 1 To ObjektMax
            If Objekt(Nummer).Idee = "" Then
                FreieNummer = CByte(Nummer)
                Exit For
            End If
        Next
        Return FreieNummer
    End Function
    ''' <summary>
    ''' Returns True on every (Delay+1)th call and False otherwise, so Delay 3 gives False, False,
    ''' False, True. The count is kept per object and SetzeObjekt resets it.
    ''' </summary>
    Function IntervallTimer(ByVal Delay As Byte, ByVal ObjektNummer As Byte) As Boolean
        If Objekt(ObjektNummer).Intervall < Delay Then
            Objekt(ObjektNummer).Intervall += 1
            Return False
        Else
            Objekt(ObjektNummer).Intervall = 0
            Return True
        End If
    End Function
    Sub SetzeExplode(ByVal Wert As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Explode = Wert
    End Sub
    Function LeseExplode(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).Explode
    End Function
    Sub SetzeShoot(ByVal Wert As Boolean, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Shoot = Wert
    End Sub
    Function LeseShoot(ByVal ObjektNummer As Byte) As Boolean
        Return Objekt(ObjektNummer).Shoot
    End Function
    Sub SetzeInfo(ByVal Wert As String, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Info = Wert
    End Sub
    Function LeseInfo(ByVal ObjektNummer As Byte) As String
        Return Objekt(ObjektNummer).Info
    End Function

    Sub SetzeEnergie(ByVal Wert As Integer, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Energie = Wert
    End Sub
    Function LeseEnergie(ByVal ObjektNummer As Byte) As Integer
        Return Objekt(ObjektNummer).Energie
    End Function
    Sub SetzePower(ByVal Wert As Integer, ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).Power = Wert
    End Sub
    Function LesePower(ByVal ObjektNummer As Byte) As Integer
        Return Objekt(ObjektNummer).Power
    End Function
    ''' <summary>
    ''' Works like IntervallTimer but on a separate counter, so one object can run two rates at
    ''' once.
    ''' </summary>
    Function OtherIntervallTimer(ByVal Delay As Byte, ByVal ObjektNummer As Byte) As Boolean
        If Objekt(ObjektNummer).OtherIntervall < Delay Then
            Objekt(ObjektNummer).OtherIntervall += 1
            Return False
        Else
            Objekt(ObjektNummer).OtherIntervall = 0
            Return True
        End If
    End Function
    ''' <summary>
    ''' RestorePosition writes this saved position back, undoing any moves made in between. A slot
    ''' not backed up since ObjektFreigabe restores to 0,0.
    ''' </summary>
    Sub BackupPosition(ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).XB = Objekt(ObjektNummer).X
        Objekt(ObjektNummer).YB = Objekt(ObjektNummer).Y
    End Sub
    Sub RestorePosition(ByVal ObjektNummer As Byte)
        Objekt(ObjektNummer).X = Objekt(ObjektNummer).XB
        Objekt(ObjektNummer).Y = Objekt(ObjektNummer).YB
    End Sub
End Class
