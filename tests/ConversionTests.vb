''' <summary>
''' Conversions through the window: the settings in its controls reach Gen, and the written file
''' follows them.
''' </summary>
Public Class ConversionTests

    <Fact>
    Sub ConvertsAnOpenBeltThroughTheWindow()
        ' Five columns by three rows give 15 particles and 4 × 3 + 5 × 2 = 22 bonds.
        Dim lines = Convert(NewWindow(), FlatBelt(5, 3))

        Assert.Equal({"Conversion finished."}, Messages)
        Assert.Equal(15, Particles(lines).Length)
        Assert.Equal(22, Bonds(lines).Length)
        Assert.Equal("False", Header(lines, "// Belt is endless:"))
        ' The far corner, vertex (40, 16, 0), scaled by 1/1000.
        Assert.Contains(Particles(lines), Function(l) l.Contains("position(0.04;0.016;0)"))
    End Sub

    <Fact>
    Sub ConvertsAnEndlessBelt()
        ' Twelve columns 30° apart on a radius of 20, closed into a ring: 36 particles and 12 × 3
        ' + 12 × 2 = 60 bonds.
        Dim ring = Grid(12, 3, True, Function(i, j) New Double() {20 * Math.Cos(i * Math.PI / 6), 8 * j, 20 * Math.Sin(i * Math.PI / 6)})
        Dim lines = Convert(NewWindow(), ring)

        Assert.Equal("True", Header(lines, "// Belt is endless:"))
        Assert.Equal(36, Particles(lines).Length)
        Assert.Equal(60, Bonds(lines).Length)
        ' At the top of the ring the belt runs along -X: half a turn about Y.
        Dim top = Particles(lines).Where(Function(l) l.Contains("position(0;") AndAlso l.Contains(";0.02)")).ToArray
        ' Column 3 sits at X = 20·cos 90°, which rounds to 0, and Z = 20, giving one match per
        ' row.
        Assert.Equal(3, top.Length)
        Assert.All(top, Sub(l) Assert.Equal({0, 1, 0, 0}, Values(l, "quaternion")))
    End Sub

    <Fact>
    Sub WritesOneRowAsARope()
        Dim window = NewWindow()
        window.CheckBox_RowAsRope.Checked = True
        window.TextBox_RopeRow.Text = "2"
        window.TextBox_StartID.Text = "7"
        Dim lines = Convert(window, FlatBelt(5, 3))

        ' Start ID 7 numbers the five rope particles 7 to 11; rows count from 1, so row 2 is the
        ' middle one at Y = 8.
        Assert.Equal({"7", "8", "9", "10", "11"}, Particles(lines).Select(Function(l) Values(l, "ID")(0).ToString))
        Assert.All(Particles(lines), Sub(l) Assert.Contains("particle='rope_ptc'", l))
        Assert.All(Particles(lines), Sub(l) Assert.Equal(0.008, Values(l, "position")(1)))
        ' Five particles in a chain give four bonds, none from 11 back to 7; each line is cut off
        ' at positionA0.
        Assert.Equal({"*addBonding, IDA(7), IDB(8)", "*addBonding, IDA(8), IDB(9)", "*addBonding, IDA(9), IDB(10)", "*addBonding, IDA(10), IDB(11)"},
                     Bonds(lines).Select(Function(l) l.Substring(0, l.IndexOf(", positionA0"))))
        Assert.Equal("False", Header(lines, "// Rope is endless:"))
        ' Four spacings of 10, in file units.
        Assert.Equal("40", Header(lines, "// Length - rope:"))
    End Sub

    <Fact>
    Sub NamesParticlesByRow()
        Dim window = NewWindow()
        window.RadioButton_Names_Alternating.Checked = True
        Dim lines = Convert(window, FlatBelt(5, 3))
        ' Alternating names follow the row: rows 1, 2 and 3 of the first column give 1, 2, 1.
        Assert.Equal({"belt_ptc_1", "belt_ptc_2", "belt_ptc_1"}, Particles(lines).Take(3).Select(AddressOf Name))

        window.RadioButton_Names_Different.Checked = True
        lines = Convert(window, FlatBelt(3, 10))
        ' With ten rows the row number gets two digits, 01 to 10.
        Assert.Equal(Enumerable.Range(1, 10).Select(Function(row) "belt_ptc_" & row.ToString("00")), Particles(lines).Take(10).Select(AddressOf Name))
    End Sub

    <Fact>
    Sub RestLengthsFollowTheElongationMode()
        Dim window = NewWindow()
        window.TextBox_Rel_Length.Text = "102"
        ' The first bond runs along X: spacing 10 / 1.02 = 9.8039, scaled by 1/1000 and rounded to
        ' six places, 0.009804.
        Dim lengthBond = Bonds(Convert(window, FlatBelt(5, 3)))(0)
        Assert.Equal({0, 0, 0}, Values(lengthBond, "positionA0"))
        Assert.Equal({0.009804, 0, 0}, Values(lengthBond, "positionB0"))

        window.RadioButton_Elong_Absolute.Checked = True
        window.TextBox_Abs_Length.Text = "12"
        window.TextBox_Abs_Width.Text = "5"
        ' Absolute mode ignores the spacings of 10 and 8: node 1's bonds along X and Y get 12 and
        ' 5, scaled to 0.012 and 0.005.
        Dim bondsOfNode1 = Bonds(Convert(window, FlatBelt(5, 3))).Where(Function(l) l.Contains("IDA(1),")).ToArray
        Assert.Equal({0.012, 0, 0}, Values(bondsOfNode1(0), "positionB0"))
        Assert.Equal({0, 0.005, 0}, Values(bondsOfNode1(1), "positionB0"))
    End Sub

    <Fact>
    Sub SwitchSwapsLengthAndWidth()
        Dim window = NewWindow()
        Dim lines = Convert(window, FlatBelt(5, 3))
        Assert.Equal({"5", "3"}, {Header(lines, "// Particles - length:"), Header(lines, "// Particles - width:")})

        window.CheckBox_SwitchDir.Checked = True
        lines = Convert(window, FlatBelt(5, 3))
        Assert.Equal({"3", "5"}, {Header(lines, "// Particles - length:"), Header(lines, "// Particles - width:")})
    End Sub

    <Fact>
    Sub VelocityAndAlignmentTurnWithTheNode()
        Dim window = NewWindow()
        window.TextBox_Velocity.Text = "2"
        window.TextBox_Align_X.Text = "90"
        Dim lines = Convert(window, FlatBelt(5, 3))

        Assert.All(Particles(lines), Sub(l) Assert.Equal({2, 0, 0}, Values(l, "transVelocity")))
        ' 0.707107 is sin 45° = cos 45° rounded to six places, from half of the 90° alignment turn
        ' about X.
        Assert.All(Particles(lines), Sub(l) Assert.Equal({0.707107, 0, 0, 0.707107}, Values(l, "quaternion")))
    End Sub

    <Fact>
    Sub ReadsNumbersInEveryForm()
        ' CR LF line ends and exponent form in the file, a decimal comma in the window.
        Dim window = NewWindow()
        window.TextBox_Velocity.Text = " 1,5 "
        ' Each vertex line ends with its Z of 0; that becomes 0.0e+00, then every LF becomes CR
        ' LF.
        Dim stl = FlatBelt(5, 3).Replace(" 0" & vbLf, " 0.0e+00" & vbLf).Replace(vbLf, vbCrLf)
        Dim lines = Convert(window, stl)

        Assert.Equal(15, Particles(lines).Length)
        Assert.Contains(Particles(lines), Function(l) l.Contains("position(0.04;0.016;0), transVelocity(1.5;0;0)"))
    End Sub

    <Fact>
    Sub AFacetWithoutAllDataShowsAMessageAndReadingGoesOn()
        Dim belt = FlatBelt(5, 3)
        Dim lastVertex = belt.LastIndexOf("      vertex")
        ' Drops the last vertex line with its LF, leaving the last facet with two vertices.
        belt = belt.Remove(lastVertex, belt.IndexOf(vbLf, lastVertex) + 1 - lastVertex)

        ' Gen then fails on the empty facet; that failure is not judged here.
        Record.Exception(Sub() Convert(NewWindow(), belt))

        ' The first message box shown is Gen's note on an incomplete facet.
        Assert.Equal("Ein Vertex enthält nicht alle Informationen - facet normal + 3x vertex-points", Messages.First)
    End Sub

    Private Function Name(line As String) As String
        ' Text between the first two single quotes: particle='belt_ptc_1' gives belt_ptc_1.
        Name = line.Split("'"c)(1)
    End Function
End Class
