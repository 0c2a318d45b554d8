''' <summary>
''' Checks cPOLY's polygon helpers on small POINTAPI buffers: PolygonCreate writes only the given
''' index, PolygonScale scales about the centre of a box, where a negative factor mirrors, and
''' PolygonRotate turns clockwise about that centre; in a 20x20 box the centre is (10,10), so
''' scaling (15,5) by 2 and -1 gives (10+2*5, 10+5) = (20,15).
''' </summary>
Public Class cPOLYTests

    Private POLY As New cPOLY

    <Fact>
    Sub PolygonCreateSchreibtPunktAnIndex()
        Dim Buffer(2) As mFullScreenAPI.POINTAPI
        POLY.PolygonCreate(7, 9, Buffer, 2)
        Assert.Equal(7, Buffer(2).X)
        Assert.Equal(9, Buffer(2).Y)
        Assert.Equal(0, Buffer(1).X)
    End Sub

    <Fact>
    Sub PolygonScaleUmBoxMitteUndSpiegeln()
        Dim Buffer(1) As mFullScreenAPI.POINTAPI
        POLY.PolygonCreate(15, 5, Buffer, 0)
        POLY.PolygonCreate(10, 10, Buffer, 1)
        POLY.PolygonScale(2, -1, 20, 20, Buffer, 1)
        Assert.Equal(20, Buffer(0).X)
        Assert.Equal(15, Buffer(0).Y)
        Assert.Equal(10, Buffer(1).X)
        Assert.Equal(10, Buffer(1).Y)
    End Sub

    <Fact>
    Sub PolygonRotateDrehtImUhrzeigersinn()
        Dim Buffer(1) As mFullScreenAPI.POINTAPI
        POLY.PolygonCreate(20, 10, Buffer, 0)
        POLY.PolygonCreate(10, 0, Buffer, 1)
        POLY.PolygonRotate(90, 20, 20, Buffer, 1)
        Assert.Equal(10, Buffer(0).X)
        Assert.Equal(20, Buffer(0).Y)
        Assert.Equal(20, Buffer(1).X)
        Assert.Equal(10, Buffer(1).Y)
    End Sub

End Class
