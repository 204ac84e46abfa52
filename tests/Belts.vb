<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds small STL grids, drives the default instance of the main window and answers Gen's
''' message boxes.
''' </summary>
Friend Module Belts
    Friend Const SettingsKey As String = "Software\Branedex\BeltConverter"
    Friend Messages As New List(Of String)

    ''' <summary>
    ''' An ASCII STL of columns × rows nodes, each quad split into two facets by a diagonal. An
    ''' endless grid also joins the last column to the first.
    ''' </summary>
    Function Grid(columns As Integer, rows As Integer, endless As Boolean, position As Func(Of Integer, Integer, Double())) As String
        Dim text As New Text.StringBuilder("solid grid" & vbLf)
        Dim lastColumn As Integer = If(endless, columns - 1, columns - 2)

        For i = 0 To lastColumn
            For j = 0 To rows - 2
                Dim a = position(i, j), b = position((i + 1) Mod columns, j)
                Dim c = position((i + 1) Mod columns, j + 1), d = position(i, j + 1)
                For Each facet In {({a, b, d}), ({b, c, d})}
                    text.Append("  facet normal 0 0 1" & vbLf & "    outer loop" & vbLf)
                    For Each p In facet
                        text.Append("      vertex " & String.Join(" ", p.Select(Function(v) v.ToString("R", Globalization.CultureInfo.InvariantCulture))) & vbLf)
                    Next
                    text.Append("    endloop" & vbLf & "  endfacet" & vbLf)
                Next
            Next
        Next
        Grid = text.Append("endsolid grid" & vbLf).ToString
    End Function

    ''' <summary>
    ''' A flat open belt in the XY plane, 10 apart along X and 8 along Y.
    ''' </summary>
    Function FlatBelt(columns As Integer, rows As Integer) As String
        FlatBelt = Grid(columns, rows, False, Function(i, j) New Double() {10 * i, 8 * j, 0})
    End Function

    ''' <summary>
    ''' A fresh default instance of the main window, shown, with no stored settings behind it.
    ''' </summary>
    Function NewWindow() As Global.BeltConverter.Main
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(SettingsKey, False)
        Global.BeltConverter.My.MyProject.Forms.Main = Nothing
        NewWindow = Global.BeltConverter.My.MyProject.Forms.Main
        NewWindow.Show()
    End Function

    ''' <summary>
    ''' Fills the path boxes, clicks Convert while a timer records and closes each message box,
    ''' and returns the lines of the written file.
    ''' </summary>
    Function Convert(window As Global.BeltConverter.Main, stl As String) As String()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "beltconverter-tests")
        IO.Directory.CreateDirectory(folder)
        window.TextBox_Path_Open.Text = IO.Path.Combine(folder, "belt.stl")
        window.TextBox_Path_Save.Text = IO.Path.Combine(folder, "belt.txt")
        IO.File.WriteAllText(window.TextBox_Path_Open.Text, stl)
        IO.File.Delete(window.TextBox_Path_Save.Text)
        Messages.Clear()

        Using answer As New Windows.Forms.Timer With {.Interval = 50}
            AddHandler answer.Tick, Sub()
                                        For Each open In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                                            If open.GetType.Name = "MessageBoxForm" Then
                                                Messages.Add(open.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(open))
                                                open.Close()
                                            End If
                                        Next
                                    End Sub
            answer.Start()
            window.Button_Convert.PerformClick()
        End Using
        Convert = IO.File.ReadAllLines(window.TextBox_Path_Save.Text)
    End Function

    Function Particles(lines As String()) As String()
        Particles = lines.Where(Function(l) l.StartsWith("*manualBondingGeneration")).ToArray
    End Function

    Function Bonds(lines As String()) As String()
        Bonds = lines.Where(Function(l) l.StartsWith("*addBonding")).ToArray
    End Function

    ''' <summary>
    ''' The value after a header label such as "// Last ID:".
    ''' </summary>
    Function Header(lines As String(), label As String) As String
        Header = lines.First(Function(l) l.StartsWith(label)).Substring(label.Length).Trim
    End Function

    ''' <summary>
    ''' The numbers inside name(...) of an output line.
    ''' </summary>
    Function Values(line As String, name As String) As Double()
        Dim start = line.IndexOf(name & "(") + name.Length + 1
        Values = line.Substring(start, line.IndexOf(")", start) - start).Split(";"c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray
    End Function
End Module
