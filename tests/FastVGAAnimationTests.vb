''' <summary>
''' Checks FastVGAAnimation object slots without a window: keypad directions, paced and looping
''' frame animation, waypoint paths, collision, slot reservation, interval timers and saved
''' positions, each through the values read back after a fixed number of calls.
''' </summary>
Public Class FastVGAAnimationTests

    Private ANIM As New FastVGAAnimation

    <Fact>
    Sub MoveObjektNachTastenfeldRichtung()
        ' Direction 9 moves up-right by the steps 2 and 3, so X becomes 10+2=12 and Y 10-3=7;
        ' direction 1 then moves it back down-left.
        ANIM.SetzeObjekt(10, 10, 2, 3, 9, 8, 8, 1)
        ANIM.MoveObjekt(1)
        Assert.Equal(12, ANIM.LeseObjektX(1))
        Assert.Equal(7, ANIM.LeseObjektY(1))
        ANIM.SetzeRichtung(1, 1)
        ANIM.MoveObjekt(1)
        Assert.Equal(10, ANIM.LeseObjektX(1))
        Assert.Equal(10, ANIM.LeseObjektY(1))
        ' Neither direction 5 nor a disabled object with direction 6 changes the position, as the
        ' check at the end shows.
        ANIM.SetzeRichtung(5, 1)
        ANIM.MoveObjekt(1)
        ANIM.SetzeRichtung(6, 1)
        ANIM.SetzeEnabled(False, 1)
        ANIM.MoveObjekt(1)
        Assert.Equal(10, ANIM.LeseObjektX(1))
        Assert.Equal(10, ANIM.LeseObjektY(1))
    End Sub

    <Fact>
    Sub EinmaligeAnimationMitPauseBleibtAufEnde()
        ANIM.SetzeObjekt(0, 0, 0, 0, 0, 8, 8, 2)
        ANIM.SetzeObjektBild(3, 48, 16, 12, 14)
        ' With pause 2, frame 0 is returned twice and each later frame three times; the end flag
        ' is set only by the twelfth call, which keeps frame 3.
        ANIM.SetzeAnimation(0, 3, 2, False, 2)
        Dim Bilder As New List(Of Byte)
        For A As Integer = 1 To 11
            Bilder.Add(ANIM.Animation(2))
        Next
        Assert.Equal(New Byte() {0, 0, 1, 1, 1, 2, 2, 2, 3, 3, 3}, Bilder.ToArray())
        Assert.False(ANIM.LeseAnimation(2))
        Assert.Equal(3, ANIM.Animation(2))
        Assert.True(ANIM.LeseAnimation(2))
        Assert.Equal(3, ANIM.Animation(2))
        Assert.Equal(48, ANIM.GetObjektBildX(2))
        Assert.Equal(16, ANIM.GetObjektBildY(2))
        Assert.Equal(12, ANIM.GetObjektBreit(2))
        Assert.Equal(14, ANIM.GetObjektHoehe(2))
    End Sub

    <Fact>
    Sub SchleifenAnimationMeldetNurBeimUmlauf()
        ANIM.SetzeObjekt(0, 0, 0, 0, 0, 8, 8, 3)
        ANIM.SetzeAnimation(4, 5, 0, True, 3)
        ' With pause 0 the first call already steps from 4 to 5; only the step that wraps back to
        ' 4 sets the flag, and the next step clears it.
        Assert.Equal(5, ANIM.Animation(3))
        Assert.False(ANIM.LeseAnimation(3))
        Assert.Equal(4, ANIM.Animation(3))
        Assert.True(ANIM.LeseAnimation(3))
        Assert.Equal(5, ANIM.Animation(3))
        Assert.False(ANIM.LeseAnimation(3))
        ANIM.SetzeEnabled(False, 3)
        Assert.Equal(0, ANIM.Animation(3))
        Assert.Equal(4, ANIM.GetObjektBildX(3) + 4)
    End Sub

    <Fact>
    Sub PathErreichtWegpunkteUndBeginntNeu()
        ANIM.SetzeObjekt(0, 0, 10, 10, 0, 8, 8, 4)
        ANIM.SetzePath(10, 0, 10, 10, 0, 10, 0, 0, 4)
        Dim Weg As New List(Of String)
        For A As Integer = 1 To 5
            ANIM.MovePath(4)
            Weg.Add(ANIM.LeseObjektX(4) & "," & ANIM.LeseObjektY(4))
        Next
        Assert.Equal(New String() {"10,0", "10,10", "0,10", "0,0", "10,0"}, Weg.ToArray())
    End Sub

    <Fact>
    Sub PathWegpunktGiltAufDreiPunkteGenau()
        ANIM.SetzeObjekt(0, 0, 3, 3, 0, 8, 8, 5)
        ' Step 3 reaches X 9 after three calls, which counts as the waypoint 10,0; the fourth call
        ' leaves X at 9 and moves Y toward 30.
        ANIM.SetzePath(10, 0, 10, 30, 0, 0, 0, 0, 5)
        For A As Integer = 1 To 3
            ANIM.MovePath(5)
        Next
        Assert.Equal(9, ANIM.LeseObjektX(5))
        Assert.Equal(0, ANIM.LeseObjektY(5))
        ANIM.MovePath(5)
        Assert.Equal(9, ANIM.LeseObjektX(5))
        Assert.Equal(3, ANIM.LeseObjektY(5))
    End Sub

    <Fact>
    Sub KollisionPrueftMittelpunktGegenRechteck()
        ANIM.SetzeObjekt(0, 0, 0, 0, 0, 2, 2, 6)
        ANIM.SetzeObjekt(0, 0, 0, 0, 0, 10, 10, 7)
        ' The centre of the first object is tested against the rectangle of the second: 6's centre
        ' 1,1 lies in 0..10, but 7's centre 5,5 is outside 0..2.
        Assert.True(ANIM.LeseObjektCollision(6, 7))
        Assert.False(ANIM.LeseObjektCollision(7, 6))
        ANIM.SetzeObjektXY(9, 9, 6)
        ' At 9,9 the centre 10,10 still counts and at 10,9 the centre 11,10 does not, so the far
        ' edge is inclusive.
        Assert.True(ANIM.LeseObjektCollision(6, 7))
        ANIM.SetzeObjektXY(10, 9, 6)
        Assert.False(ANIM.LeseObjektCollision(6, 7))
        ANIM.SetzeObjektXY(4, 4, 6)
        ANIM.SetzeEnabled(False, 7)
        Assert.False(ANIM.LeseObjektCollision(6, 7))
    End Sub

    <Fact>
    Sub ReservierenUndFreigeben()
        Assert.Equal(1, ANIM.ObjektReservieren())
        ANIM.SetzeIdee("Held", 1)
        Assert.Equal(2, ANIM.ObjektReservieren())
        ANIM.SetzeObjekt(5, 5, 1, 1, 6, 8, 8, 1)
        ANIM.ObjektFreigabe(1)
        ' A freed slot is handed out again, with its data cleared.
        Assert.Equal(1, ANIM.ObjektReservieren())
        Assert.False(ANIM.LeseEnabled(1))
        Assert.Equal(0, ANIM.LeseObjektX(1))
    End Sub

    <Fact>
    Sub IntervallTimerZaehlenGetrennt()
        ANIM.SetzeObjekt(0, 0, 0, 0, 0, 8, 8, 8)
        Dim Takte As New List(Of Boolean)
        For A As Integer = 1 To 5
            Takte.Add(ANIM.IntervallTimer(3, 8))
            Assert.True(ANIM.OtherIntervallTimer(0, 8))
        Next
        ' Interval 3 gives true on every fourth call and interval 0 on every call, each on its own
        ' count.
        Assert.Equal(New Boolean() {False, False, False, True, False}, Takte.ToArray())
        Assert.False(ANIM.OtherIntervallTimer(1, 8))
        ANIM.SetzeObjekt(0, 0, 0, 0, 0, 8, 8, 8)
        ' SetzeObjekt starts both counts over, so the first call with interval 1 is false.
        Assert.False(ANIM.IntervallTimer(1, 8))
        Assert.False(ANIM.OtherIntervallTimer(1, 8))
    End Sub

    <Fact>
    Sub PositionSichernUndWiederherstellen()
        ANIM.SetzeObjekt(3, 4, 1, 1, 6, 8, 8, 9)
        ANIM.BackupPosition(9)
        ANIM.MoveObjekt(9)
        ANIM.SetzeObjektXY(50, 60, 9)
        ANIM.RestorePosition(9)
        Assert.Equal(3, ANIM.LeseObjektX(9))
        Assert.Equal(4, ANIM.LeseObjektY(9))
    End Sub

End Class
