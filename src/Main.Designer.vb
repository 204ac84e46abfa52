<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox_Files = New System.Windows.Forms.GroupBox()
        Me.Label_Path_Open = New System.Windows.Forms.Label()
        Me.TextBox_Path_Open = New System.Windows.Forms.TextBox()
        Me.Button_Browse_Open = New System.Windows.Forms.Button()
        Me.Label_Path_Save = New System.Windows.Forms.Label()
        Me.TextBox_Path_Save = New System.Windows.Forms.TextBox()
        Me.Button_Browse_Save = New System.Windows.Forms.Button()
        Me.GroupBox_Units = New System.Windows.Forms.GroupBox()
        Me.RadioButton_Unit_m = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Unit_mm = New System.Windows.Forms.RadioButton()
        Me.GroupBox_Direction = New System.Windows.Forms.GroupBox()
        Me.CheckBox_SwitchDir = New System.Windows.Forms.CheckBox()
        Me.CheckBox_RowAsRope = New System.Windows.Forms.CheckBox()
        Me.TextBox_RopeRow = New System.Windows.Forms.TextBox()
        Me.GroupBox_Elongation = New System.Windows.Forms.GroupBox()
        Me.Label_Elong_Length = New System.Windows.Forms.Label()
        Me.Label_Elong_Width = New System.Windows.Forms.Label()
        Me.RadioButton_Elong_Absolute = New System.Windows.Forms.RadioButton()
        Me.TextBox_Abs_Length = New System.Windows.Forms.TextBox()
        Me.TextBox_Abs_Width = New System.Windows.Forms.TextBox()
        Me.RadioButton_Elong_Relative = New System.Windows.Forms.RadioButton()
        Me.TextBox_Rel_Length = New System.Windows.Forms.TextBox()
        Me.TextBox_Rel_Width = New System.Windows.Forms.TextBox()
        Me.GroupBox_Particles = New System.Windows.Forms.GroupBox()
        Me.Label_Velocity = New System.Windows.Forms.Label()
        Me.TextBox_Velocity = New System.Windows.Forms.TextBox()
        Me.Label_StartID = New System.Windows.Forms.Label()
        Me.TextBox_StartID = New System.Windows.Forms.TextBox()
        Me.Label_Align = New System.Windows.Forms.Label()
        Me.TextBox_Align_X = New System.Windows.Forms.TextBox()
        Me.TextBox_Align_Y = New System.Windows.Forms.TextBox()
        Me.TextBox_Align_Z = New System.Windows.Forms.TextBox()
        Me.Label_Names = New System.Windows.Forms.Label()
        Me.RadioButton_Names_Same = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Names_Alternating = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Names_Different = New System.Windows.Forms.RadioButton()
        Me.GroupBox_Additional = New System.Windows.Forms.GroupBox()
        Me.Label_Round_Read = New System.Windows.Forms.Label()
        Me.TextBox_Round_Read = New System.Windows.Forms.TextBox()
        Me.Label_Round_Write = New System.Windows.Forms.Label()
        Me.TextBox_Round_Write = New System.Windows.Forms.TextBox()
        Me.Label_Round_VectorSum = New System.Windows.Forms.Label()
        Me.TextBox_Round_VectorSum = New System.Windows.Forms.TextBox()
        Me.Label_SmallQuatAngles = New System.Windows.Forms.Label()
        Me.TextBox_SmallQuatAngles = New System.Windows.Forms.TextBox()
        Me.Label_MinQuatDeviation = New System.Windows.Forms.Label()
        Me.TextBox_MinQuatDeviation = New System.Windows.Forms.TextBox()
        Me.Button_Convert = New System.Windows.Forms.Button()
        Me.OpenFileDialog_Stl = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog_Output = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox_Files.SuspendLayout()
        Me.GroupBox_Units.SuspendLayout()
        Me.GroupBox_Direction.SuspendLayout()
        Me.GroupBox_Elongation.SuspendLayout()
        Me.GroupBox_Particles.SuspendLayout()
        Me.GroupBox_Additional.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox_Files
        '
        Me.GroupBox_Files.Controls.Add(Me.Label_Path_Open)
        Me.GroupBox_Files.Controls.Add(Me.TextBox_Path_Open)
        Me.GroupBox_Files.Controls.Add(Me.Button_Browse_Open)
        Me.GroupBox_Files.Controls.Add(Me.Label_Path_Save)
        Me.GroupBox_Files.Controls.Add(Me.TextBox_Path_Save)
        Me.GroupBox_Files.Controls.Add(Me.Button_Browse_Save)
        Me.GroupBox_Files.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox_Files.Name = "GroupBox_Files"
        Me.GroupBox_Files.Size = New System.Drawing.Size(536, 80)
        Me.GroupBox_Files.TabIndex = 0
        Me.GroupBox_Files.Text = "Files"
        '
        'Label_Path_Open
        '
        Me.Label_Path_Open.AutoSize = True
        Me.Label_Path_Open.Location = New System.Drawing.Point(10, 22)
        Me.Label_Path_Open.Name = "Label_Path_Open"
        Me.Label_Path_Open.TabIndex = 0
        Me.Label_Path_Open.Text = "STL file"
        '
        'TextBox_Path_Open
        '
        Me.TextBox_Path_Open.Location = New System.Drawing.Point(90, 19)
        Me.TextBox_Path_Open.Name = "TextBox_Path_Open"
        Me.TextBox_Path_Open.Size = New System.Drawing.Size(340, 20)
        Me.TextBox_Path_Open.TabIndex = 1
        '
        'Button_Browse_Open
        '
        Me.Button_Browse_Open.Location = New System.Drawing.Point(440, 17)
        Me.Button_Browse_Open.Name = "Button_Browse_Open"
        Me.Button_Browse_Open.Size = New System.Drawing.Size(85, 25)
        Me.Button_Browse_Open.TabIndex = 2
        Me.Button_Browse_Open.Text = "Browse..."
        Me.Button_Browse_Open.UseVisualStyleBackColor = True
        '
        'Label_Path_Save
        '
        Me.Label_Path_Save.AutoSize = True
        Me.Label_Path_Save.Location = New System.Drawing.Point(10, 51)
        Me.Label_Path_Save.Name = "Label_Path_Save"
        Me.Label_Path_Save.TabIndex = 3
        Me.Label_Path_Save.Text = "Output file"
        '
        'TextBox_Path_Save
        '
        Me.TextBox_Path_Save.Location = New System.Drawing.Point(90, 48)
        Me.TextBox_Path_Save.Name = "TextBox_Path_Save"
        Me.TextBox_Path_Save.Size = New System.Drawing.Size(340, 20)
        Me.TextBox_Path_Save.TabIndex = 4
        '
        'Button_Browse_Save
        '
        Me.Button_Browse_Save.Location = New System.Drawing.Point(440, 46)
        Me.Button_Browse_Save.Name = "Button_Browse_Save"
        Me.Button_Browse_Save.Size = New System.Drawing.Size(85, 25)
        Me.Button_Browse_Save.TabIndex = 5
        Me.Button_Browse_Save.Text = "Browse..."
        Me.Button_Browse_Save.UseVisualStyleBackColor = True
        '
        'GroupBox_Units
        '
        Me.GroupBox_Units.Controls.Add(Me.RadioButton_Unit_m)
        Me.GroupBox_Units.Controls.Add(Me.RadioButton_Unit_mm)
        Me.GroupBox_Units.Location = New System.Drawing.Point(12, 98)
        Me.GroupBox_Units.Name = "GroupBox_Units"
        Me.GroupBox_Units.Size = New System.Drawing.Size(130, 70)
        Me.GroupBox_Units.TabIndex = 1
        Me.GroupBox_Units.Text = "STL file units"
        '
        'RadioButton_Unit_m
        '
        Me.RadioButton_Unit_m.AutoSize = True
        Me.RadioButton_Unit_m.Location = New System.Drawing.Point(10, 20)
        Me.RadioButton_Unit_m.Name = "RadioButton_Unit_m"
        Me.RadioButton_Unit_m.TabIndex = 0
        Me.RadioButton_Unit_m.Text = "m"
        Me.RadioButton_Unit_m.UseVisualStyleBackColor = True
        '
        'RadioButton_Unit_mm
        '
        Me.RadioButton_Unit_mm.AutoSize = True
        Me.RadioButton_Unit_mm.Checked = True
        Me.RadioButton_Unit_mm.Location = New System.Drawing.Point(10, 43)
        Me.RadioButton_Unit_mm.Name = "RadioButton_Unit_mm"
        Me.RadioButton_Unit_mm.TabIndex = 1
        Me.RadioButton_Unit_mm.Text = "mm"
        Me.RadioButton_Unit_mm.UseVisualStyleBackColor = True
        '
        'GroupBox_Direction
        '
        Me.GroupBox_Direction.Controls.Add(Me.CheckBox_SwitchDir)
        Me.GroupBox_Direction.Controls.Add(Me.CheckBox_RowAsRope)
        Me.GroupBox_Direction.Controls.Add(Me.TextBox_RopeRow)
        Me.GroupBox_Direction.Location = New System.Drawing.Point(150, 98)
        Me.GroupBox_Direction.Name = "GroupBox_Direction"
        Me.GroupBox_Direction.Size = New System.Drawing.Size(398, 70)
        Me.GroupBox_Direction.TabIndex = 2
        Me.GroupBox_Direction.Text = "Direction and rope"
        '
        'CheckBox_SwitchDir
        '
        Me.CheckBox_SwitchDir.AutoSize = True
        Me.CheckBox_SwitchDir.Location = New System.Drawing.Point(10, 20)
        Me.CheckBox_SwitchDir.Name = "CheckBox_SwitchDir"
        Me.CheckBox_SwitchDir.TabIndex = 0
        Me.CheckBox_SwitchDir.Text = "switch length / width"
        Me.CheckBox_SwitchDir.UseVisualStyleBackColor = True
        '
        'CheckBox_RowAsRope
        '
        Me.CheckBox_RowAsRope.AutoSize = True
        Me.CheckBox_RowAsRope.Location = New System.Drawing.Point(10, 43)
        Me.CheckBox_RowAsRope.Name = "CheckBox_RowAsRope"
        Me.CheckBox_RowAsRope.TabIndex = 1
        Me.CheckBox_RowAsRope.Text = "row as rope, row:"
        Me.CheckBox_RowAsRope.UseVisualStyleBackColor = True
        '
        'TextBox_RopeRow
        '
        Me.TextBox_RopeRow.Location = New System.Drawing.Point(160, 41)
        Me.TextBox_RopeRow.Name = "TextBox_RopeRow"
        Me.TextBox_RopeRow.Size = New System.Drawing.Size(50, 20)
        Me.TextBox_RopeRow.TabIndex = 2
        Me.TextBox_RopeRow.Text = "1"
        '
        'GroupBox_Elongation
        '
        Me.GroupBox_Elongation.Controls.Add(Me.Label_Elong_Length)
        Me.GroupBox_Elongation.Controls.Add(Me.Label_Elong_Width)
        Me.GroupBox_Elongation.Controls.Add(Me.RadioButton_Elong_Absolute)
        Me.GroupBox_Elongation.Controls.Add(Me.TextBox_Abs_Length)
        Me.GroupBox_Elongation.Controls.Add(Me.TextBox_Abs_Width)
        Me.GroupBox_Elongation.Controls.Add(Me.RadioButton_Elong_Relative)
        Me.GroupBox_Elongation.Controls.Add(Me.TextBox_Rel_Length)
        Me.GroupBox_Elongation.Controls.Add(Me.TextBox_Rel_Width)
        Me.GroupBox_Elongation.Location = New System.Drawing.Point(12, 174)
        Me.GroupBox_Elongation.Name = "GroupBox_Elongation"
        Me.GroupBox_Elongation.Size = New System.Drawing.Size(536, 100)
        Me.GroupBox_Elongation.TabIndex = 3
        Me.GroupBox_Elongation.Text = "Bond rest length"
        '
        'Label_Elong_Length
        '
        Me.Label_Elong_Length.AutoSize = True
        Me.Label_Elong_Length.Location = New System.Drawing.Point(130, 20)
        Me.Label_Elong_Length.Name = "Label_Elong_Length"
        Me.Label_Elong_Length.TabIndex = 0
        Me.Label_Elong_Length.Text = "length"
        '
        'Label_Elong_Width
        '
        Me.Label_Elong_Width.AutoSize = True
        Me.Label_Elong_Width.Location = New System.Drawing.Point(250, 20)
        Me.Label_Elong_Width.Name = "Label_Elong_Width"
        Me.Label_Elong_Width.TabIndex = 1
        Me.Label_Elong_Width.Text = "width"
        '
        'RadioButton_Elong_Absolute
        '
        Me.RadioButton_Elong_Absolute.AutoSize = True
        Me.RadioButton_Elong_Absolute.Location = New System.Drawing.Point(10, 44)
        Me.RadioButton_Elong_Absolute.Name = "RadioButton_Elong_Absolute"
        Me.RadioButton_Elong_Absolute.TabIndex = 2
        Me.RadioButton_Elong_Absolute.Text = "absolute"
        Me.RadioButton_Elong_Absolute.UseVisualStyleBackColor = True
        '
        'TextBox_Abs_Length
        '
        Me.TextBox_Abs_Length.Location = New System.Drawing.Point(130, 43)
        Me.TextBox_Abs_Length.Name = "TextBox_Abs_Length"
        Me.TextBox_Abs_Length.Size = New System.Drawing.Size(100, 20)
        Me.TextBox_Abs_Length.TabIndex = 3
        Me.TextBox_Abs_Length.Text = "1"
        '
        'TextBox_Abs_Width
        '
        Me.TextBox_Abs_Width.Location = New System.Drawing.Point(250, 43)
        Me.TextBox_Abs_Width.Name = "TextBox_Abs_Width"
        Me.TextBox_Abs_Width.Size = New System.Drawing.Size(100, 20)
        Me.TextBox_Abs_Width.TabIndex = 4
        Me.TextBox_Abs_Width.Text = "1"
        '
        'RadioButton_Elong_Relative
        '
        Me.RadioButton_Elong_Relative.AutoSize = True
        Me.RadioButton_Elong_Relative.Checked = True
        Me.RadioButton_Elong_Relative.Location = New System.Drawing.Point(10, 71)
        Me.RadioButton_Elong_Relative.Name = "RadioButton_Elong_Relative"
        Me.RadioButton_Elong_Relative.TabIndex = 5
        Me.RadioButton_Elong_Relative.Text = "relative (%)"
        Me.RadioButton_Elong_Relative.UseVisualStyleBackColor = True
        '
        'TextBox_Rel_Length
        '
        Me.TextBox_Rel_Length.Location = New System.Drawing.Point(130, 70)
        Me.TextBox_Rel_Length.Name = "TextBox_Rel_Length"
        Me.TextBox_Rel_Length.Size = New System.Drawing.Size(100, 20)
        Me.TextBox_Rel_Length.TabIndex = 6
        Me.TextBox_Rel_Length.Text = "100"
        '
        'TextBox_Rel_Width
        '
        Me.TextBox_Rel_Width.Location = New System.Drawing.Point(250, 70)
        Me.TextBox_Rel_Width.Name = "TextBox_Rel_Width"
        Me.TextBox_Rel_Width.Size = New System.Drawing.Size(100, 20)
        Me.TextBox_Rel_Width.TabIndex = 7
        Me.TextBox_Rel_Width.Text = "100"
        '
        'GroupBox_Particles
        '
        Me.GroupBox_Particles.Controls.Add(Me.Label_Velocity)
        Me.GroupBox_Particles.Controls.Add(Me.TextBox_Velocity)
        Me.GroupBox_Particles.Controls.Add(Me.Label_StartID)
        Me.GroupBox_Particles.Controls.Add(Me.TextBox_StartID)
        Me.GroupBox_Particles.Controls.Add(Me.Label_Align)
        Me.GroupBox_Particles.Controls.Add(Me.TextBox_Align_X)
        Me.GroupBox_Particles.Controls.Add(Me.TextBox_Align_Y)
        Me.GroupBox_Particles.Controls.Add(Me.TextBox_Align_Z)
        Me.GroupBox_Particles.Controls.Add(Me.Label_Names)
        Me.GroupBox_Particles.Controls.Add(Me.RadioButton_Names_Same)
        Me.GroupBox_Particles.Controls.Add(Me.RadioButton_Names_Alternating)
        Me.GroupBox_Particles.Controls.Add(Me.RadioButton_Names_Different)
        Me.GroupBox_Particles.Location = New System.Drawing.Point(12, 280)
        Me.GroupBox_Particles.Name = "GroupBox_Particles"
        Me.GroupBox_Particles.Size = New System.Drawing.Size(536, 110)
        Me.GroupBox_Particles.TabIndex = 4
        Me.GroupBox_Particles.Text = "Particles"
        '
        'Label_Velocity
        '
        Me.Label_Velocity.AutoSize = True
        Me.Label_Velocity.Location = New System.Drawing.Point(10, 22)
        Me.Label_Velocity.Name = "Label_Velocity"
        Me.Label_Velocity.TabIndex = 0
        Me.Label_Velocity.Text = "velocity"
        '
        'TextBox_Velocity
        '
        Me.TextBox_Velocity.Location = New System.Drawing.Point(160, 19)
        Me.TextBox_Velocity.Name = "TextBox_Velocity"
        Me.TextBox_Velocity.Size = New System.Drawing.Size(80, 20)
        Me.TextBox_Velocity.TabIndex = 1
        Me.TextBox_Velocity.Text = "0"
        '
        'Label_StartID
        '
        Me.Label_StartID.AutoSize = True
        Me.Label_StartID.Location = New System.Drawing.Point(280, 22)
        Me.Label_StartID.Name = "Label_StartID"
        Me.Label_StartID.TabIndex = 2
        Me.Label_StartID.Text = "start ID"
        '
        'TextBox_StartID
        '
        Me.TextBox_StartID.Location = New System.Drawing.Point(360, 19)
        Me.TextBox_StartID.Name = "TextBox_StartID"
        Me.TextBox_StartID.Size = New System.Drawing.Size(80, 20)
        Me.TextBox_StartID.TabIndex = 3
        Me.TextBox_StartID.Text = "1"
        '
        'Label_Align
        '
        Me.Label_Align.AutoSize = True
        Me.Label_Align.Location = New System.Drawing.Point(10, 51)
        Me.Label_Align.Name = "Label_Align"
        Me.Label_Align.TabIndex = 4
        Me.Label_Align.Text = "alignment X / Y / Z (°)"
        '
        'TextBox_Align_X
        '
        Me.TextBox_Align_X.Location = New System.Drawing.Point(160, 48)
        Me.TextBox_Align_X.Name = "TextBox_Align_X"
        Me.TextBox_Align_X.Size = New System.Drawing.Size(60, 20)
        Me.TextBox_Align_X.TabIndex = 5
        Me.TextBox_Align_X.Text = "0"
        '
        'TextBox_Align_Y
        '
        Me.TextBox_Align_Y.Location = New System.Drawing.Point(230, 48)
        Me.TextBox_Align_Y.Name = "TextBox_Align_Y"
        Me.TextBox_Align_Y.Size = New System.Drawing.Size(60, 20)
        Me.TextBox_Align_Y.TabIndex = 6
        Me.TextBox_Align_Y.Text = "0"
        '
        'TextBox_Align_Z
        '
        Me.TextBox_Align_Z.Location = New System.Drawing.Point(300, 48)
        Me.TextBox_Align_Z.Name = "TextBox_Align_Z"
        Me.TextBox_Align_Z.Size = New System.Drawing.Size(60, 20)
        Me.TextBox_Align_Z.TabIndex = 7
        Me.TextBox_Align_Z.Text = "0"
        '
        'Label_Names
        '
        Me.Label_Names.AutoSize = True
        Me.Label_Names.Location = New System.Drawing.Point(10, 80)
        Me.Label_Names.Name = "Label_Names"
        Me.Label_Names.TabIndex = 8
        Me.Label_Names.Text = "names by row"
        '
        'RadioButton_Names_Same
        '
        Me.RadioButton_Names_Same.AutoSize = True
        Me.RadioButton_Names_Same.Checked = True
        Me.RadioButton_Names_Same.Location = New System.Drawing.Point(160, 78)
        Me.RadioButton_Names_Same.Name = "RadioButton_Names_Same"
        Me.RadioButton_Names_Same.TabIndex = 9
        Me.RadioButton_Names_Same.Text = "same"
        Me.RadioButton_Names_Same.UseVisualStyleBackColor = True
        '
        'RadioButton_Names_Alternating
        '
        Me.RadioButton_Names_Alternating.AutoSize = True
        Me.RadioButton_Names_Alternating.Location = New System.Drawing.Point(270, 78)
        Me.RadioButton_Names_Alternating.Name = "RadioButton_Names_Alternating"
        Me.RadioButton_Names_Alternating.TabIndex = 10
        Me.RadioButton_Names_Alternating.Text = "alternating"
        Me.RadioButton_Names_Alternating.UseVisualStyleBackColor = True
        '
        'RadioButton_Names_Different
        '
        Me.RadioButton_Names_Different.AutoSize = True
        Me.RadioButton_Names_Different.Location = New System.Drawing.Point(390, 78)
        Me.RadioButton_Names_Different.Name = "RadioButton_Names_Different"
        Me.RadioButton_Names_Different.TabIndex = 11
        Me.RadioButton_Names_Different.Text = "different"
        Me.RadioButton_Names_Different.UseVisualStyleBackColor = True
        '
        'GroupBox_Additional
        '
        Me.GroupBox_Additional.Controls.Add(Me.Label_Round_Read)
        Me.GroupBox_Additional.Controls.Add(Me.TextBox_Round_Read)
        Me.GroupBox_Additional.Controls.Add(Me.Label_Round_Write)
        Me.GroupBox_Additional.Controls.Add(Me.TextBox_Round_Write)
        Me.GroupBox_Additional.Controls.Add(Me.Label_Round_VectorSum)
        Me.GroupBox_Additional.Controls.Add(Me.TextBox_Round_VectorSum)
        Me.GroupBox_Additional.Controls.Add(Me.Label_SmallQuatAngles)
        Me.GroupBox_Additional.Controls.Add(Me.TextBox_SmallQuatAngles)
        Me.GroupBox_Additional.Controls.Add(Me.Label_MinQuatDeviation)
        Me.GroupBox_Additional.Controls.Add(Me.TextBox_MinQuatDeviation)
        Me.GroupBox_Additional.Location = New System.Drawing.Point(12, 396)
        Me.GroupBox_Additional.Name = "GroupBox_Additional"
        Me.GroupBox_Additional.Size = New System.Drawing.Size(536, 80)
        Me.GroupBox_Additional.TabIndex = 5
        Me.GroupBox_Additional.Text = "Additional settings"
        '
        'Label_Round_Read
        '
        Me.Label_Round_Read.AutoSize = True
        Me.Label_Round_Read.Location = New System.Drawing.Point(10, 22)
        Me.Label_Round_Read.Name = "Label_Round_Read"
        Me.Label_Round_Read.TabIndex = 0
        Me.Label_Round_Read.Text = "round read"
        '
        'TextBox_Round_Read
        '
        Me.TextBox_Round_Read.Location = New System.Drawing.Point(90, 19)
        Me.TextBox_Round_Read.Name = "TextBox_Round_Read"
        Me.TextBox_Round_Read.Size = New System.Drawing.Size(40, 20)
        Me.TextBox_Round_Read.TabIndex = 1
        Me.TextBox_Round_Read.Text = "4"
        '
        'Label_Round_Write
        '
        Me.Label_Round_Write.AutoSize = True
        Me.Label_Round_Write.Location = New System.Drawing.Point(160, 22)
        Me.Label_Round_Write.Name = "Label_Round_Write"
        Me.Label_Round_Write.TabIndex = 2
        Me.Label_Round_Write.Text = "round write"
        '
        'TextBox_Round_Write
        '
        Me.TextBox_Round_Write.Location = New System.Drawing.Point(240, 19)
        Me.TextBox_Round_Write.Name = "TextBox_Round_Write"
        Me.TextBox_Round_Write.Size = New System.Drawing.Size(40, 20)
        Me.TextBox_Round_Write.TabIndex = 3
        Me.TextBox_Round_Write.Text = "6"
        '
        'Label_Round_VectorSum
        '
        Me.Label_Round_VectorSum.AutoSize = True
        Me.Label_Round_VectorSum.Location = New System.Drawing.Point(310, 22)
        Me.Label_Round_VectorSum.Name = "Label_Round_VectorSum"
        Me.Label_Round_VectorSum.TabIndex = 4
        Me.Label_Round_VectorSum.Text = "round vector sum"
        '
        'TextBox_Round_VectorSum
        '
        Me.TextBox_Round_VectorSum.Location = New System.Drawing.Point(420, 19)
        Me.TextBox_Round_VectorSum.Name = "TextBox_Round_VectorSum"
        Me.TextBox_Round_VectorSum.Size = New System.Drawing.Size(40, 20)
        Me.TextBox_Round_VectorSum.TabIndex = 5
        Me.TextBox_Round_VectorSum.Text = "2"
        '
        'Label_SmallQuatAngles
        '
        Me.Label_SmallQuatAngles.AutoSize = True
        Me.Label_SmallQuatAngles.Location = New System.Drawing.Point(10, 51)
        Me.Label_SmallQuatAngles.Name = "Label_SmallQuatAngles"
        Me.Label_SmallQuatAngles.TabIndex = 6
        Me.Label_SmallQuatAngles.Text = "small angle (°)"
        '
        'TextBox_SmallQuatAngles
        '
        Me.TextBox_SmallQuatAngles.Location = New System.Drawing.Point(120, 48)
        Me.TextBox_SmallQuatAngles.Name = "TextBox_SmallQuatAngles"
        Me.TextBox_SmallQuatAngles.Size = New System.Drawing.Size(60, 20)
        Me.TextBox_SmallQuatAngles.TabIndex = 7
        Me.TextBox_SmallQuatAngles.Text = "0.1"
        '
        'Label_MinQuatDeviation
        '
        Me.Label_MinQuatDeviation.AutoSize = True
        Me.Label_MinQuatDeviation.Location = New System.Drawing.Point(210, 51)
        Me.Label_MinQuatDeviation.Name = "Label_MinQuatDeviation"
        Me.Label_MinQuatDeviation.TabIndex = 8
        Me.Label_MinQuatDeviation.Text = "least quaternion deviation"
        '
        'TextBox_MinQuatDeviation
        '
        Me.TextBox_MinQuatDeviation.Location = New System.Drawing.Point(380, 48)
        Me.TextBox_MinQuatDeviation.Name = "TextBox_MinQuatDeviation"
        Me.TextBox_MinQuatDeviation.Size = New System.Drawing.Size(80, 20)
        Me.TextBox_MinQuatDeviation.TabIndex = 9
        Me.TextBox_MinQuatDeviation.Text = "0.0001"
        '
        'Button_Convert
        '
        Me.Button_Convert.Location = New System.Drawing.Point(448, 488)
        Me.Button_Convert.Name = "Button_Convert"
        Me.Button_Convert.Size = New System.Drawing.Size(100, 30)
        Me.Button_Convert.TabIndex = 6
        Me.Button_Convert.Text = "Convert"
        Me.Button_Convert.UseVisualStyleBackColor = True
        '
        'OpenFileDialog_Stl
        '
        Me.OpenFileDialog_Stl.Filter = "STL files (*.stl)|*.stl|All files (*.*)|*.*"
        '
        'SaveFileDialog_Output
        '
        Me.SaveFileDialog_Output.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 530)
        Me.Controls.Add(Me.Button_Convert)
        Me.Controls.Add(Me.GroupBox_Additional)
        Me.Controls.Add(Me.GroupBox_Particles)
        Me.Controls.Add(Me.GroupBox_Elongation)
        Me.Controls.Add(Me.GroupBox_Direction)
        Me.Controls.Add(Me.GroupBox_Units)
        Me.Controls.Add(Me.GroupBox_Files)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Main"
        Me.Text = "BeltConverter"
        Me.GroupBox_Files.ResumeLayout(False)
        Me.GroupBox_Files.PerformLayout()
        Me.GroupBox_Units.ResumeLayout(False)
        Me.GroupBox_Units.PerformLayout()
        Me.GroupBox_Direction.ResumeLayout(False)
        Me.GroupBox_Direction.PerformLayout()
        Me.GroupBox_Elongation.ResumeLayout(False)
        Me.GroupBox_Elongation.PerformLayout()
        Me.GroupBox_Particles.ResumeLayout(False)
        Me.GroupBox_Particles.PerformLayout()
        Me.GroupBox_Additional.ResumeLayout(False)
        Me.GroupBox_Additional.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox_Files As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Path_Open As System.Windows.Forms.Label
    Friend WithEvents TextBox_Path_Open As System.Windows.Forms.TextBox
    Friend WithEvents Button_Browse_Open As System.Windows.Forms.Button
    Friend WithEvents Label_Path_Save As System.Windows.Forms.Label
    Friend WithEvents TextBox_Path_Save As System.Windows.Forms.TextBox
    Friend WithEvents Button_Browse_Save As System.Windows.Forms.Button
    Friend WithEvents GroupBox_Units As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_Unit_m As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Unit_mm As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox_Direction As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_SwitchDir As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_RowAsRope As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox_RopeRow As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox_Elongation As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Elong_Length As System.Windows.Forms.Label
    Friend WithEvents Label_Elong_Width As System.Windows.Forms.Label
    Friend WithEvents RadioButton_Elong_Absolute As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox_Abs_Length As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Abs_Width As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton_Elong_Relative As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox_Rel_Length As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Rel_Width As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox_Particles As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Velocity As System.Windows.Forms.Label
    Friend WithEvents TextBox_Velocity As System.Windows.Forms.TextBox
    Friend WithEvents Label_StartID As System.Windows.Forms.Label
    Friend WithEvents TextBox_StartID As System.Windows.Forms.TextBox
    Friend WithEvents Label_Align As System.Windows.Forms.Label
    Friend WithEvents TextBox_Align_X As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Align_Y As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Align_Z As System.Windows.Forms.TextBox
    Friend WithEvents Label_Names As System.Windows.Forms.Label
    Friend WithEvents RadioButton_Names_Same As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Names_Alternating As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Names_Different As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox_Additional As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Round_Read As System.Windows.Forms.Label
    Friend WithEvents TextBox_Round_Read As System.Windows.Forms.TextBox
    Friend WithEvents Label_Round_Write As System.Windows.Forms.Label
    Friend WithEvents TextBox_Round_Write As System.Windows.Forms.TextBox
    Friend WithEvents Label_Round_VectorSum As System.Windows.Forms.Label
    Friend WithEvents TextBox_Round_VectorSum As System.Windows.Forms.TextBox
    Friend WithEvents Label_SmallQuatAngles As System.Windows.Forms.Label
    Friend WithEvents TextBox_SmallQuatAngles As System.Windows.Forms.TextBox
    Friend WithEvents Label_MinQuatDeviation As System.Windows.Forms.Label
    Friend WithEvents TextBox_MinQuatDeviation As System.Windows.Forms.TextBox
    Friend WithEvents Button_Convert As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog_Stl As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog_Output As System.Windows.Forms.SaveFileDialog
End Class
