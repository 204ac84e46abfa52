''' <summary>
''' The window itself: the Browse buttons, and the settings it reads back at start.
''' </summary>
Public Class WindowTests

    <Fact>
    Sub BrowseButtonsFillThePathBoxes()
        Dim window = NewWindow()
        Dim folder = IO.Path.GetTempPath()
        Dim stl = IO.Path.Combine(folder, "chosen.stl")
        Dim output = IO.Path.Combine(folder, "chosen-output.txt")
        ' The open dialog must find an existing file, and the output is deleted so the save dialog
        ' has no overwrite question to answer.
        IO.File.WriteAllText(stl, FlatBelt(2, 2))
        IO.File.Delete(output)

        ' Choose blocks until its dialog is accepted, so the second call starts after the first
        ' box is filled.
        Choose(window.OpenFileDialog_Stl, stl, window.Button_Browse_Open)
        Choose(window.SaveFileDialog_Output, output, window.Button_Browse_Save)

        Assert.Equal(stl, window.TextBox_Path_Open.Text)
        Assert.Equal(output, window.TextBox_Path_Save.Text)
    End Sub

    <Fact>
    Sub StoredSettingsFillTheWindowAtStart()
        ' Clears the stored settings before the values below are written, so only these reach the
        ' new window.
        NewWindow()
        ' Each entry is name=value in the stored format; velocity is left out so its default can
        ' be checked.
        For Each setting In {"stlFileUnits=m", "switchLengthWidth=1", "createAsRopeWithNr=1;3", "elongType=absolut", "elongAbsLengthWidth=2.5;3",
                             "elongRelLengthWidth=102;98", "startID=100", "manPtcAlignment=90;0;45", "ptcNamingType=different", "additionalSettings=a;5;7;3;0.2;0.001"}
            Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\" & SettingsKey, setting.Split("="c)(0), setting.Split("="c)(1))
        Next

        ' A new instance rather than the default one, so its Load runs on Show and reads the
        ' values just written.
        Using window As New Global.BeltConverter.Main
            window.Show()
            Assert.True(window.RadioButton_Unit_m.Checked)
            Assert.True(window.CheckBox_SwitchDir.Checked)
            Assert.True(window.CheckBox_RowAsRope.Checked)
            Assert.Equal("3", window.TextBox_RopeRow.Text)
            Assert.True(window.RadioButton_Elong_Absolute.Checked)
            Assert.Equal({"2.5", "3", "102", "98"}, {window.TextBox_Abs_Length.Text, window.TextBox_Abs_Width.Text, window.TextBox_Rel_Length.Text, window.TextBox_Rel_Width.Text})
            ' No velocity is stored, so its box keeps the default.
            Assert.Equal("0", window.TextBox_Velocity.Text)
            Assert.Equal("100", window.TextBox_StartID.Text)
            Assert.Equal({"90", "0", "45"}, {window.TextBox_Align_X.Text, window.TextBox_Align_Y.Text, window.TextBox_Align_Z.Text})
            Assert.True(window.RadioButton_Names_Different.Checked)
            Assert.Equal({"5", "7", "3", "0.2", "0.001"}, {window.TextBox_Round_Read.Text, window.TextBox_Round_Write.Text, window.TextBox_Round_VectorSum.Text, window.TextBox_SmallQuatAngles.Text, window.TextBox_MinQuatDeviation.Text})
        End Using
    End Sub

    <Fact>
    Sub TheNextWindowShowsTheSettingsOfTheLastConversion()
        ' The values go into the default instance, which Gen reads while converting; Y alignment
        ' is left as it is.
        Dim first = NewWindow()
        first.RadioButton_Unit_m.Checked = True
        first.CheckBox_SwitchDir.Checked = True
        first.CheckBox_RowAsRope.Checked = True
        first.TextBox_RopeRow.Text = "2"
        first.RadioButton_Elong_Absolute.Checked = True
        first.TextBox_Abs_Length.Text = "2.5"
        first.TextBox_Abs_Width.Text = "3"
        first.TextBox_Rel_Length.Text = "102"
        first.TextBox_Rel_Width.Text = "98"
        first.TextBox_Velocity.Text = "1.5"
        first.TextBox_StartID.Text = "100"
        first.TextBox_Align_X.Text = "90"
        first.TextBox_Align_Z.Text = "45"
        first.RadioButton_Names_Alternating.Checked = True
        first.TextBox_Round_Read.Text = "5"
        first.TextBox_Round_Write.Text = "7"
        first.TextBox_Round_VectorSum.Text = "3"
        first.TextBox_SmallQuatAngles.Text = "0.2"
        first.TextBox_MinQuatDeviation.Text = "0.001"
        ' The conversion stores the settings, which the second window then loads.
        Convert(first, FlatBelt(5, 3))

        Using second As New Global.BeltConverter.Main
            second.Show()
            ' Compares the name=value lists of both windows in control order.
            Assert.Equal(Settings(first), Settings(second))
        End Using
    End Sub

    ''' <summary>
    ''' Clicks a Browse button and, once its dialog is open, types the path into it and accepts.
    ''' </summary>
    Private Sub Choose(dialog As Windows.Forms.FileDialog, path As String, browse As Windows.Forms.Button)
        ' The file name box and the accept button are private fields of FileDialog, reached by
        ' reflection.
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Using answer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler answer.Tick, Sub()
                                        ' Stopped first so the tick acts once; ShowDialog runs its
                                        ' own message loop, in which this timer still ticks.
                                        answer.Stop()
                                        GetType(Windows.Forms.FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog).Text = path
                                        GetType(Windows.Forms.FileDialog).GetField("openSaveButton", flags).GetValue(dialog).PerformClick()
                                    End Sub
            answer.Start()
            ' Returns only after the tick has accepted the dialog and the Browse handler has
            ' copied the file name.
            browse.PerformClick()
        End Using
    End Sub

    ''' <summary>
    ''' Every setting control of a window, by name: text boxes by text, the others by Checked. The
    ''' path boxes are left out, as they are not stored.
    ''' </summary>
    Private Function Settings(window As Global.BeltConverter.Main) As String()
        ' Looks two levels deep: each direct control of the window is taken as a group and its
        ' child controls are listed, so a setting control placed directly on the window is not
        ' counted. Every control kept that is not a TextBox must have a Checked property, as the
        ' late-bound call needs it.
        Settings = window.Controls.Cast(Of Windows.Forms.Control).SelectMany(Function(group) group.Controls.Cast(Of Windows.Forms.Control)).
            Where(Function(c) Not c.Name.StartsWith("Label") AndAlso Not c.Name.StartsWith("Button") AndAlso Not c.Name.StartsWith("TextBox_Path")).
            Select(Function(c) c.Name & "=" & If(TypeOf c Is Windows.Forms.TextBox, c.Text, CObj(c).Checked.ToString)).ToArray
    End Function
End Class
