''' <summary>
''' Figures in the conversion info of the written file.
''' </summary>
Public Class InfoTests

    <Fact>
    Sub LastIDOfABeltIsItsLastParticle()
        Dim lines = Convert(NewWindow(), FlatBelt(5, 3))

        ' Fifteen particles from start ID 1 end at 15.
        Assert.Equal("15", Header(lines, "// Last ID:"))
    End Sub

    <Fact>
    Sub MiddleLengthOfAnEvenRowCountIsTheMiddleRows()
        Dim lines = Convert(NewWindow(), FlatBelt(6, 4))

        ' Six columns give five spacings of 10, so 50 on every row; four columns give 30.
        Assert.Equal("50", Header(lines, "// Length - edge 1:"))
        Assert.Equal("50", Header(lines, "// Length - middle:"))
        Assert.Equal("30", Header(Convert(NewWindow(), FlatBelt(4, 2)), "// Length - middle:"))
    End Sub
End Class
