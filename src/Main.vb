''' <summary>
''' The main window. Gen reads toDbl, the alignment and small-angle text boxes, versionname and
''' builddate from its default instance, so the program starts with that instance.
''' </summary>
Public Class Main
    Public versionname As String = "v" & GetType(Main).Assembly.GetName().Version.ToString(3)
    ''' <summary>
    ''' The assembly file's last write time as a short date in the current culture, not a value
    ''' stored inside the assembly.
    ''' </summary>
    Public builddate As String = IO.File.GetLastWriteTime(GetType(Main).Assembly.Location).ToShortDateString

    Private Const settingsKey As String = "HKEY_CURRENT_USER\Software\Branedex\BeltConverter"

    ''' <summary>
    ''' Reads a number with '.' or ',' as decimal separator, plain or in exponent form, and ignores
    ''' the white space around it.
    ''' </summary>
    Public Function toDbl(text As String) As Double
        ' Every comma becomes a dot before an invariant-culture parse, so " 1,5 " gives 1.5 and
        ' "2.5e-3" gives 0.0025; "1,000.5" turns into "1.000.5" and throws FormatException, as
        ' blank text does.
        toDbl = Double.Parse(text.Trim.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Puts the settings that Gen.WriteToFile stored back into the controls. A value that is not
    ''' stored leaves the control's default.
    ''' </summary>
    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim value As String
        Dim parts() As String

        ' Nothing comes back for a missing key or value; VB compares Nothing as an empty string,
        ' so then, as for an unknown word, neither button changes.
        value = My.Computer.Registry.GetValue(settingsKey, "stlFileUnits", Nothing)
        If value = "m" Then
            RadioButton_Unit_m.Checked = True
        ElseIf value = "mm" Then
            RadioButton_Unit_mm.Checked = True
        End If

        value = My.Computer.Registry.GetValue(settingsKey, "switchLengthWidth", Nothing)
        If value IsNot Nothing Then CheckBox_SwitchDir.Checked = (value = "1")

        value = My.Computer.Registry.GetValue(settingsKey, "createAsRopeWithNr", Nothing)
        If value IsNot Nothing Then
            ' Stored as "checked;row": "1;3" checks the box and puts 3 in the row box; without a
            ' ';' parts(1) throws and loading stops there.
            parts = value.Split(";"c)
            CheckBox_RowAsRope.Checked = (parts(0) = "1")
            TextBox_RopeRow.Text = parts(1)
        End If

        value = My.Computer.Registry.GetValue(settingsKey, "elongType", Nothing)
        If value = "absolut" Then
            RadioButton_Elong_Absolute.Checked = True
        ElseIf value = "relative" Then
            RadioButton_Elong_Relative.Checked = True
        End If

        value = My.Computer.Registry.GetValue(settingsKey, "elongAbsLengthWidth", Nothing)
        ' Stored as "length;width" as typed, e.g. "2.5;3"; the text is only parsed when Convert is
        ' clicked.
        If value IsNot Nothing Then
            parts = value.Split(";"c)
            TextBox_Abs_Length.Text = parts(0)
            TextBox_Abs_Width.Text = parts(1)
        End If

        value = My.Computer.Registry.GetValue(settingsKey, "elongRelLengthWidth", Nothing)
        If value IsNot Nothing Then
            parts = value.Split(";"c)
            TextBox_Rel_Length.Text = parts(0)
            TextBox_Rel_Width.Text = parts(1)
        End If

        value = My.Computer.Registry.GetValue(settingsKey, "velocity", Nothing)
        If value IsNot Nothing Then TextBox_Velocity.Text = value

        value = My.Computer.Registry.GetValue(settingsKey, "startID", Nothing)
        If value IsNot Nothing Then TextBox_StartID.Text = value

        value = My.Computer.Registry.GetValue(settingsKey, "manPtcAlignment", Nothing)
        ' Stored as "X;Y;Z" in degrees, e.g. "90;0;45"; the conversion to radians happens in
        ' Button_Convert_Click.
        If value IsNot Nothing Then
            parts = value.Split(";"c)
            TextBox_Align_X.Text = parts(0)
            TextBox_Align_Y.Text = parts(1)
            TextBox_Align_Z.Text = parts(2)
        End If

        value = My.Computer.Registry.GetValue(settingsKey, "ptcNamingType", Nothing)
        If value = "same" Then
            RadioButton_Names_Same.Checked = True
        ElseIf value = "alternating" Then
            RadioButton_Names_Alternating.Checked = True
        ElseIf value = "different" Then
            RadioButton_Names_Different.Checked = True
        End If

        ' The leading 'a' is skipped.
        value = My.Computer.Registry.GetValue(settingsKey, "additionalSettings", Nothing)
        ' Needs six fields after splitting: "a;5;7;3;0.2;0.001" fills the five boxes with 5, 7, 3,
        ' 0.2 and 0.001.
        If value IsNot Nothing Then
            parts = value.Split(";"c)
            TextBox_Round_Read.Text = parts(1)
            TextBox_Round_Write.Text = parts(2)
            TextBox_Round_VectorSum.Text = parts(3)
            TextBox_SmallQuatAngles.Text = parts(4)
            TextBox_MinQuatDeviation.Text = parts(5)
        End If
    End Sub

    Private Sub Button_Browse_Open_Click(sender As Object, e As EventArgs) Handles Button_Browse_Open.Click
        If OpenFileDialog_Stl.ShowDialog() = DialogResult.OK Then
            TextBox_Path_Open.Text = OpenFileDialog_Stl.FileName
        End If
    End Sub

    Private Sub Button_Browse_Save_Click(sender As Object, e As EventArgs) Handles Button_Browse_Save.Click
        If SaveFileDialog_Output.ShowDialog() = DialogResult.OK Then
            TextBox_Path_Save.Text = SaveFileDialog_Output.FileName
        End If
    End Sub

    ''' <summary>
    ''' Hands every setting to a new Gen: lengths in file units, percentages as factors and angles
    ''' in radians.
    ''' </summary>
    Private Sub Button_Convert_Click(sender As Object, e As EventArgs) Handles Button_Convert.Click
        ' A fresh Gen on each click, so no field value from an earlier conversion is reused.
        Dim converter As New Gen

        converter.pfadOpen = TextBox_Path_Open.Text
        converter.pfadSave = TextBox_Path_Save.Text
        ' 1 for a file in metres, 1000 for the mm button; with a fresh window the tests read
        ' vertex 40 as position 0.04.
        If RadioButton_Unit_m.Checked Then
            converter.unitConvert = 1
        Else
            converter.unitConvert = 1000
        End If
        converter.switchDir = CheckBox_SwitchDir.Checked
        ' Parsed even when the rope box is unchecked, so the row box must hold an integer;
        ' createRowAsRope is 0 when unchecked. Row 2 of a three-row test belt gives its five
        ' middle-row particles.
        converter.createRowAsRopeSettings = CInt(TextBox_RopeRow.Text)
        If CheckBox_RowAsRope.Checked Then
            converter.createRowAsRope = converter.createRowAsRopeSettings
        Else
            converter.createRowAsRope = 0
        End If
        converter.bondNullInPercent = RadioButton_Elong_Relative.Checked
        converter.laengeBondDir1 = toDbl(TextBox_Abs_Length.Text)
        converter.laengeBondDir2 = toDbl(TextBox_Abs_Width.Text)
        converter.laengeBondDir1ForSettings = converter.laengeBondDir1
        converter.laengeBondDir2ForSettings = converter.laengeBondDir2
        ' Percent to factor: 102 gives 1.02, and the tests then see a bond of spacing 10 written
        ' with rest length 0.009804 = 0.01 / 1.02.
        converter.mittlereProzentDir1 = toDbl(TextBox_Rel_Length.Text) / 100
        converter.mittlereProzentDir2 = toDbl(TextBox_Rel_Width.Text) / 100
        converter.dir1Velocity = toDbl(TextBox_Velocity.Text)
        converter.startID = CLng(TextBox_StartID.Text)
        ' Degrees to radians per axis: 90° about X becomes π/2 ≈ 1.5708.
        converter.vRotationCorrection = New Vector3(toDbl(TextBox_Align_X.Text) * Math.PI / 180, toDbl(TextBox_Align_Y.Text) * Math.PI / 180, toDbl(TextBox_Align_Z.Text) * Math.PI / 180)
        ' 0 same names, 1 alternating, 2 different per row; "same" is also the result when neither
        ' other button is checked.
        If RadioButton_Names_Alternating.Checked Then
            converter.particleNameByRow = 1
        ElseIf RadioButton_Names_Different.Checked Then
            converter.particleNameByRow = 2
        Else
            converter.particleNameByRow = 0
        End If
        converter.roundReadValues = CInt(TextBox_Round_Read.Text)
        converter.roundWriteValues = CInt(TextBox_Round_Write.Text)
        converter.roundVektorSumme = CInt(TextBox_Round_VectorSum.Text)
        ' The small-angle limit goes in as radians: 0.2° ≈ 0.00349.
        converter.kleineWinkel = toDbl(TextBox_SmallQuatAngles.Text) * Math.PI / 180
        converter.minQuaternionAbweichung = toDbl(TextBox_MinQuatDeviation.Text)

        ' Konvert runs only after every field is set; a parse error above throws before it, so
        ' nothing is written.
        converter.Konvert()
    End Sub
End Class
