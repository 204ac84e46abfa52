' Converts an ASCII STL triangle mesh of a belt or rope into a text file of particle and bonding
' commands, keeping all working data in three cross-indexed arrays: vx (triangles), nd (merged
' corner points) and pp (unique edges). Konvert runs the steps in a fixed order: parse facets,
' merge equal corners into nodes, and build edges with their one or two triangles. It then walks
' the mesh lane by lane, pairing a length edge (direction 1) and a width edge (direction 2) at a
' node, labelling the opposite sides of each quad and marking its diagonal -1. Once every edge is
' labelled, each node gets a local frame and quaternion, nodes and bonds are numbered column by
' column, rows receive particle names, and summary figures plus the command lines are written out;
' because each step reads fields filled by earlier ones, the order in Konvert must be kept.
Imports System.Numerics

''' <summary>
''' Public fields are settings the caller sets before Konvert; the private arrays and info fields
''' are rebuilt by each conversion.
''' </summary>
Public Class Gen
    ''' <summary>
    ''' Path of the ASCII STL input read by FileToVertex; the part after its last '/' is written
    ''' into the output header as the file name.
    ''' </summary>
    Public pfadOpen As String
    ''' <summary>
    ''' Output path; the file is created if missing and its previous content is replaced.
    ''' </summary>
    Public pfadSave As String
    ''' <summary>
    ''' Every written position is divided by this value; only 1 and 1000 are recorded in the
    ''' settings, as 'm' and 'mm', and other values record no unit.
    ''' </summary>
    Public unitConvert As Integer
    ''' <summary>
    ''' When True, the two edges of a single-triangle start corner swap directions 1 and 2 in
    ''' CalcFirstRow; the other start cases do not read it.
    ''' </summary>
    Public switchDir As Boolean
    ''' <summary>
    ''' 0 writes every row as belt particles; a value k names only row k-1 (zero-based) 'rope_ptc',
    ''' and rows left without a name are skipped on output.
    ''' </summary>
    Public createRowAsRope As Integer
    ''' <summary>
    ''' Only echoed into the saved settings; the conversion itself does not read it.
    ''' </summary>
    Public createRowAsRopeSettings As Integer
    ''' <summary>
    ''' When True, CalcMidPPLengths replaces laengeBondDir1 and laengeBondDir2 by the measured
    ''' average edge length divided by mittlereProzentDir1 or mittlereProzentDir2.
    ''' </summary>
    Public bondNullInPercent As Boolean
    ''' <summary>
    ''' Distance from a bond's first node to its written positionB0, measured along that node's
    ''' orientationVektor1 (direction 1) or orientationVektor2 (direction 2), in input units before
    ''' unitConvert.
    ''' </summary>
    Public laengeBondDir1 As Double
    Public laengeBondDir2 As Double
    ''' <summary>
    ''' Fractions, not percents: the settings store them multiplied by 100, and in relative mode
    ''' they divide the average edge length.
    ''' </summary>
    Public mittlereProzentDir1 As Double
    Public mittlereProzentDir2 As Double
    ''' <summary>
    ''' Only echoed into the saved settings next to the possibly overwritten laengeBondDir values.
    ''' </summary>
    Public laengeBondDir1ForSettings As Double
    Public laengeBondDir2ForSettings As Double
    ''' <summary>
    ''' Scale for orientationVektor1 that is written as each particle's transVelocity.
    ''' </summary>
    Public dir1Velocity As Double
    ''' <summary>
    ''' Offset added to each node's output id; in rope mode it is added to the compressed column
    ''' index instead.
    ''' </summary>
    Public startID As Long
    ''' <summary>
    ''' Extra turns in radians, appended at the end of GetRotationTo about the node's x axis, y axis
    ''' and their cross product; a zero component skips that turn.
    ''' </summary>
    Public vRotationCorrection As Vector3
    ''' <summary>
    ''' 0 gives every row the same name, 1 alternates two names, 2 numbers each row; see
    ''' DefineMaterialsForNodesPerRow.
    ''' </summary>
    Public particleNameByRow As Integer
    ''' <summary>
    ''' Decimal places for rounding read coordinates; this rounding is what lets corners of
    ''' different facets compare exactly equal in VertexToNodes.
    ''' </summary>
    Public roundReadValues As Integer
    ''' <summary>
    ''' Decimal places used by P for every written number.
    ''' </summary>
    Public roundWriteValues As Integer
    ''' <summary>
    ''' Digit offset for rounding the summed edge direction in CalcNodeOrientationVektoren, relative
    ''' to the node's average edge length.
    ''' </summary>
    Public roundVektorSumme As Integer
    ''' <summary>
    ''' Angle in radians; when a rotation angle lies within this of 0 or pi, GetRotationTo switches
    ''' to a different reference axis.
    ''' </summary>
    Public kleineWinkel As Double
    ''' <summary>
    ''' Threshold on the vector part of a quaternion in isSmallQuaternion; below it on all three
    ''' components the pair counts as small whatever the angle.
    ''' </summary>
    Public minQuaternionAbweichung As Double


    ''' <summary>
    ''' Seed for CalculateRow: pp1id is an unfinished direction-1 edge and pp2id the direction-2
    ''' edge at the same node; -1 marks a slot not yet found.
    ''' </summary>
    Private Structure LPointPair
        Dim pp1id As Long
        Dim pp2id As Long
    End Structure

    ''' <summary>
    ''' One facet: normal, three corners, the nd index of each corner (p1id to p3id, set in
    ''' VertexToNodes) and the pp index of each side (pp12id joins p1-p2, pp23id p2-p3, pp31id
    ''' p3-p1, set in FindAllPointPairs).
    ''' </summary>
    Private Structure Vertex
        Dim facetNormal As Vector3
        Dim p1 As Vector3
        Dim p2 As Vector3
        Dim p3 As Vector3
        Dim p1id As Long
        Dim p2id As Long
        Dim p3id As Long
        Dim pp12id As Long
        Dim pp23id As Long
        Dim pp31id As Long
    End Structure

    ''' <summary>
    ''' A merged mesh point: vxid lists touching triangles (1 to 8) and ppid touching edges; the
    ''' orientation fields are filled after all edges are labelled, id is the output order from
    ''' SortNodeList and row its position across the width, 0 on the start node's side.
    ''' </summary>
    Private Structure Node
        Dim pos As Vector3
        Dim vxid() As Long
        Dim ppid() As Long
        Dim orientationVektor1 As Vector3
        Dim orientationVektor2 As Vector3
        Dim orientationWinkel As Vector3
        Dim orientationQuaternion As Quaternion
        Dim id As Long
        Dim row As Integer
    End Structure

    ''' <summary>
    ''' A unique mesh edge from p1id to p2id. vxid holds one triangle for a boundary edge and two
    ''' otherwise, so UBound(vxid) = 0 is the boundary test used throughout; direction is 0 while
    ''' unlabelled, 1 for length, 2 for width, -1 for a diagonal; fertig marks edges already
    ''' consumed by the row walk; id is the output bond number.
    ''' </summary>
    Private Structure PointPair
        Dim p1id As Long
        Dim p2id As Long
        Dim vxid() As Long
        Dim direction As Integer
        Dim fertig As Boolean
        Dim id As Long
    End Structure

    ''' <summary>
    ''' vx, nd and pp refer to each other by array position, so none may be reordered after
    ''' FindAllPointPairs; SortNodeList sets output order through the id fields instead.
    ''' </summary>
    Private vx() As Vertex
    Private nd() As Node
    Private pp() As PointPair
    ''' <summary>
    ''' Set by BuildElementViaDiagonale when a quad's new length side lies on the mesh boundary; it
    ''' ends the lane loop in Konvert.
    ''' </summary>
    Private lastRow As Boolean
    ''' <summary>
    ''' One entry per row across the width, sized in SortNodeList; an empty entry means that row is
    ''' not written.
    ''' </summary>
    Private rowParticleName() As String
    ''' <summary>
    ''' Node where the first lane starts; SortNodeList numbers from here and uses it to see that an
    ''' endless belt has closed.
    ''' </summary>
    Private startNode As Long
    ''' <summary>
    ''' ndIDList maps output id to nd index and ppIDList maps bond id to pp index, so WriteToFile
    ''' can emit in id order.
    ''' </summary>
    Private ndIDList() As Long
    Private ppIDList() As Long
    ''' <summary>
    ''' First bond id given to a direction-2 edge; every direction-1 edge is numbered below it.
    ''' </summary>
    Private beginQuerBondsID As Long

    ''' <summary>
    ''' Summary values filled by CalcMidPPLengths, SortNodeList and Info and used only in the file
    ''' header.
    ''' </summary>
    Private infoEndless As Boolean
    Private infoXmax As Double
    Private infoYmax As Double
    Private infoZmax As Double
    Private infoXmin As Double
    Private infoYmin As Double
    Private infoZmin As Double
    Private infoMaxDehnungDir1 As Double
    Private infoMinDehnungDir1 As Double
    Private infoMaxDehnungDir2 As Double
    Private infoMinDehnungDir2 As Double
    Private infoMittlereDehnungDir1 As Double
    Private infoMittlereDehnungDir2 As Double
    Private infoLenEdge1 As Double
    Private infoLenEdge2 As Double
    Private infoLenMiddle As Double
    Private infoBondsGesamt As Long
    Private infoLenRope As Double


    ''' <summary>
    ''' The lane walk needs the edge lists, orientation needs every edge labelled, SortNodeList
    ''' needs the edge orientation set during the walk, and WriteToFile needs ids, names and
    ''' possibly recomputed bond lengths. Errors inside the steps show a message and end the program
    ''' with End rather than returning here.
    ''' </summary>
    Public Sub Konvert()
        FileToVertex()
        VertexToNodes()
        FindAllPointPairs()
        ' Reset because the flag is a field and stays True after a previous conversion, which
        ' would stop the loop after the first lane.
        lastRow = False
        ' Each call builds one lane of quads; the loop ends only once BuildElementViaDiagonale
        ' reports a lane whose outer side is the mesh boundary.
        CalcFirstRow()
        Do Until lastRow = True
            CalcNextRow()
        Loop
        CalcNodeOrientationVektoren()
        CalcNodeOrientationValues()
        CalcMidPPLengths()
        ' SortNodeList sizes rowParticleName to the row count, so it has to run before names are
        ' assigned.
        SortNodeList()
        DefineMaterialsForNodesPerRow()

        Info()
        WriteToFile()

        MsgBox("Conversion finished.")
    End Sub

    ''' <summary>
    ''' Splitting the lower-cased text on 'facet normal ' leaves the header before the first facet
    ''' in piece 0, so pieces 1 to n are the n facets and vx gets n entries. Each piece loses the
    ''' STL keywords, line breaks and repeated spaces, then 'v ' and ' v' are fused so a split on
    ''' 'v' yields normal plus three corners: roughly '0 0 1 outer loop vertex 1 2 3 vertex 4 5 6
    ''' vertex 7 8 9 endloop endfacet' becomes '0 0 1v1 2 3v4 5 6v7 8 9', four parts.
    ''' </summary>
    Private Sub FileToVertex()
        Dim zeilen() As String
        Dim count As Integer
        Dim VertexTemp() As String

        zeilen = Split(My.Computer.FileSystem.ReadAllText(pfadOpen).ToLower, "facet normal ")

        ReDim vx(UBound(zeilen) - 1)

        For count = 1 To UBound(zeilen)
            zeilen(count) = zeilen(count).Replace("vertex", "v")
            zeilen(count) = zeilen(count).Replace("outer loop", "")
            zeilen(count) = zeilen(count).Replace("endloop", "")
            zeilen(count) = zeilen(count).Replace("endfacet", "")
            zeilen(count) = zeilen(count).Replace("endsolid", "")
            zeilen(count) = zeilen(count).Replace(vbNewLine, "")
            ' Repeats until no double space remains, since one Replace pass only halves a run of
            ' spaces.
            Do Until zeilen(count).Contains("  ") = False
                zeilen(count) = zeilen(count).Replace("  ", " ")
            Loop
            ' Removing the space on both sides of 'v' makes each coordinate group begin with its
            ' first number, which GetVektor relies on because it takes the first three
            ' space-separated tokens.
            zeilen(count) = zeilen(count).Replace("v ", "v")
            zeilen(count) = zeilen(count).Replace(" v", "v")

            VertexTemp = zeilen(count).Split("v"c)

            ' Exactly four parts are required; otherwise a message is shown and the entry keeps
            ' its default zero coordinates.
            If UBound(VertexTemp) = 3 Then
                With vx(count - 1)
                    .facetNormal = GetVektor(VertexTemp(0))
                    .p1 = GetVektor(VertexTemp(1))
                    .p2 = GetVektor(VertexTemp(2))
                    .p3 = GetVektor(VertexTemp(3))
                End With
            Else
                MsgBox("Ein Vertex enthält nicht alle Informationen - facet normal + 3x vertex-points")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes the first three space-separated tokens as X, Y and Z, converts them with Main.toDbl
    ''' and rounds each to roundReadValues places; Math.Round defaults to round-half-to-even, so
    ''' with 2 places 0.125 becomes 0.12. The results are stored in the Single components of
    ''' Vector3.
    ''' </summary>
    Private Function GetVektor(text As String) As Vector3
        Dim temp() As String

        temp = Split(text, " ")
        GetVektor.X = Math.Round(Main.toDbl(temp(0)), roundReadValues)
        GetVektor.Y = Math.Round(Main.toDbl(temp(1)), roundReadValues)
        GetVektor.Z = Math.Round(Main.toDbl(temp(2)), roundReadValues)
    End Function

    ''' <summary>
    ''' Makes one candidate node per triangle corner, merges candidates with exactly equal
    ''' coordinates, compacts the survivors into nd, and finally records in each triangle which node
    ''' each corner is; vxid(0) = -1 marks a candidate absorbed by an earlier one.
    ''' </summary>
    Private Sub VertexToNodes()
        Dim count As Long
        Dim count2 As Long
        Dim count3 As Integer
        Dim count4 As Long
        ' Three candidates per triangle in triangle order: candidate 3k+j is corner j+1 of
        ' triangle k.
        Dim ndTemp((UBound(vx) + 1) * 3 - 1) As Node

        For count = 0 To UBound(ndTemp)
            ' Eight slots, all -1, so the first -1 after slot 0 marks the end of a candidate's
            ' triangle list.
            ReDim ndTemp(count).vxid(7)
            For count2 = 0 To 7
                ndTemp(count).vxid(count2) = -1
            Next
        Next

        count2 = 0
        For count = 0 To UBound(vx)
            ndTemp(count2).vxid(0) = count
            ndTemp(count2).pos.X = vx(count).p1.X
            ndTemp(count2).pos.Y = vx(count).p1.Y
            ndTemp(count2).pos.Z = vx(count).p1.Z

            count2 += 1
            ndTemp(count2).vxid(0) = count
            ndTemp(count2).pos.X = vx(count).p2.X
            ndTemp(count2).pos.Y = vx(count).p2.Y
            ndTemp(count2).pos.Z = vx(count).p2.Z

            count2 += 1
            ndTemp(count2).vxid(0) = count
            ndTemp(count2).pos.X = vx(count).p3.X
            ndTemp(count2).pos.Y = vx(count).p3.Y
            ndTemp(count2).pos.Z = vx(count).p3.Z
            count2 += 1
        Next

        count4 = 0
        ' Quadratic scan: each surviving candidate absorbs every later one at the same position,
        ' putting its triangle in the next free slot (count3) and killing it. Example: a corner
        ' shared by triangles 0, 4 and 9 ends as one candidate with vxid 0, 4, 9, -1, and the
        ' other two are skipped from then on.
        For count = 0 To UBound(ndTemp)
            If ndTemp(count).vxid(0) <> -1 Then
                count3 = 1
                For count2 = count + 1 To UBound(ndTemp)
                    If ndTemp(count2).vxid(0) <> -1 Then
                        ' Exact equality, so only coordinates that rounded to the same value in
                        ' GetVektor merge.
                        If ndTemp(count).pos.X.Equals(ndTemp(count2).pos.X) And ndTemp(count).pos.Y.Equals(ndTemp(count2).pos.Y) And ndTemp(count).pos.Z.Equals(ndTemp(count2).pos.Z) Then
                            ' count3 is the slot about to be filled; reaching 8 means a ninth
                            ' triangle, which has no slot, so the program ends.
                            If count3 > 7 Then
                                MsgBox("Fehler bei Vertex-To-Nodes: mehr als 8 angrenzende Vertexe an einen Node bei (x/y/z):" & ndTemp(count).pos.X & "/" & ndTemp(count).pos.Y & "/" & ndTemp(count).pos.Z)
                                End
                            End If
                            ndTemp(count).vxid(count3) = ndTemp(count2).vxid(0)
                            count3 += 1
                            ndTemp(count2).vxid(0) = -1
                        End If
                    End If
                Next
                ' Counts surviving candidates, which becomes the node count.
                count4 += 1
            End If
        Next

        ReDim nd(count4 - 1)
        count2 = 0
        For count = 0 To UBound(ndTemp)
            If ndTemp(count).vxid(0) <> -1 Then
                nd(count2).pos.X = ndTemp(count).pos.X
                nd(count2).pos.Y = ndTemp(count).pos.Y
                nd(count2).pos.Z = ndTemp(count).pos.Z
                ' Finds the first empty slot after 0, and subtracting one gives the last used
                ' slot. With vxid 0, 4, 9, -1 the loop stops at 3 and the array gets bounds 0 to
                ' 2; with all eight used the loop runs out at 8 and the bound is 7.
                For count3 = 1 To 7
                    If ndTemp(count).vxid(count3) = -1 Then
                        Exit For
                    End If
                Next
                count3 -= 1
                ReDim nd(count2).vxid(count3)
                nd(count2).vxid(0) = ndTemp(count).vxid(0)
                For count3 = 1 To UBound(nd(count2).vxid)
                    nd(count2).vxid(count3) = ndTemp(count).vxid(count3)
                Next
                ' Placeholder so ppid is never Nothing before FindAllPointPairs replaces it.
                ReDim nd(count2).ppid(0)
                count2 += 1
            End If
        Next

        ' Back-links: for each triangle touching a node, the corner at the node's position gets
        ' that node's index, so later code can go from a triangle to its corner nodes.
        For count = 0 To UBound(nd)
            For count3 = 0 To UBound(nd(count).vxid)
                If vx(nd(count).vxid(count3)).p1.X.Equals(nd(count).pos.X) And vx(nd(count).vxid(count3)).p1.Y.Equals(nd(count).pos.Y) And vx(nd(count).vxid(count3)).p1.Z.Equals(nd(count).pos.Z) Then
                    vx(nd(count).vxid(count3)).p1id = count
                ElseIf vx(nd(count).vxid(count3)).p2.X.Equals(nd(count).pos.X) And vx(nd(count).vxid(count3)).p2.Y.Equals(nd(count).pos.Y) And vx(nd(count).vxid(count3)).p2.Z.Equals(nd(count).pos.Z) Then
                    vx(nd(count).vxid(count3)).p2id = count
                ElseIf vx(nd(count).vxid(count3)).p3.X.Equals(nd(count).pos.X) And vx(nd(count).vxid(count3)).p3.Y.Equals(nd(count).pos.Y) And vx(nd(count).vxid(count3)).p3.Z.Equals(nd(count).pos.Z) Then
                    vx(nd(count).vxid(count3)).p3id = count
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the unique edge list in three stages: collect the two edges each triangle has at a
    ''' node, merge the two copies of an interior edge, then give every triangle its
    ''' pp12id/pp23id/pp31id and every node its edge list. Nodes are visited in index order and an
    ''' edge is emitted only when its other endpoint was visited earlier (ndHelpList), so both
    ''' copies of an edge appear while its higher-index endpoint is handled and can be merged within
    ''' that node's batch.
    ''' </summary>
    Private Sub FindAllPointPairs()
        Dim count As Long
        Dim count2 As Integer
        Dim count3 As Long
        Dim count4 As Long
        Dim count5 As Long
        Dim ppTemp() As PointPair
        Dim ndHelpList() As Boolean
        Dim pp1 As Long
        Dim pp2 As Long
        Dim nd2() As Node

        ' Each triangle side is emitted once per triangle, so three entries per triangle are an
        ' upper bound.
        ReDim ppTemp((UBound(vx) + 1) * 3 - 1)

        For count = 0 To UBound(ppTemp)
            ReDim ppTemp(count).vxid(1)
            ppTemp(count).vxid(0) = -1
            ppTemp(count).vxid(1) = -1
        Next

        ReDim ndHelpList(UBound(nd))

        count4 = 0
        For count = 0 To UBound(nd)
            ' count5 marks where this node's batch starts in ppTemp, for the duplicate merge
            ' below.
            count5 = count4
            For count2 = 0 To UBound(nd(count).vxid)
                'p1id-Seite vom vx ist der AUSGANGspunkt (answer)
                If vx(nd(count).vxid(count2)).p1id.Equals(count) Then
                    ' Endpoints are taken in the triangle's corner order p1 to p2 to p3 to p1, so
                    ' the copy that is kept fixes an edge's initial orientation; the lane walk
                    ' later flips edges as needed.
                    If ndHelpList(vx(nd(count).vxid(count2)).p2id) Then
                        ppTemp(count4).p1id = vx(nd(count).vxid(count2)).p1id
                        ppTemp(count4).p2id = vx(nd(count).vxid(count2)).p2id
                        ppTemp(count4).vxid(0) = nd(count).vxid(count2)
                        count4 += 1
                    End If
                    If ndHelpList(vx(nd(count).vxid(count2)).p3id) Then
                        ppTemp(count4).p1id = vx(nd(count).vxid(count2)).p3id
                        ppTemp(count4).p2id = vx(nd(count).vxid(count2)).p1id
                        ppTemp(count4).vxid(0) = nd(count).vxid(count2)
                        count4 += 1
                    End If

                ElseIf vx(nd(count).vxid(count2)).p2id.Equals(count) Then
                    If ndHelpList(vx(nd(count).vxid(count2)).p3id) Then
                        ppTemp(count4).p1id = vx(nd(count).vxid(count2)).p2id
                        ppTemp(count4).p2id = vx(nd(count).vxid(count2)).p3id
                        ppTemp(count4).vxid(0) = nd(count).vxid(count2)
                        count4 += 1
                    End If
                    If ndHelpList(vx(nd(count).vxid(count2)).p1id) Then
                        ppTemp(count4).p1id = vx(nd(count).vxid(count2)).p1id
                        ppTemp(count4).p2id = vx(nd(count).vxid(count2)).p2id
                        ppTemp(count4).vxid(0) = nd(count).vxid(count2)
                        count4 += 1
                    End If

                ElseIf vx(nd(count).vxid(count2)).p3id.Equals(count) Then
                    If ndHelpList(vx(nd(count).vxid(count2)).p1id) Then
                        ppTemp(count4).p1id = vx(nd(count).vxid(count2)).p3id
                        ppTemp(count4).p2id = vx(nd(count).vxid(count2)).p1id
                        ppTemp(count4).vxid(0) = nd(count).vxid(count2)
                        count4 += 1
                    End If
                    If ndHelpList(vx(nd(count).vxid(count2)).p2id) Then
                        ppTemp(count4).p1id = vx(nd(count).vxid(count2)).p2id
                        ppTemp(count4).p2id = vx(nd(count).vxid(count2)).p3id
                        ppTemp(count4).vxid(0) = nd(count).vxid(count2)
                        count4 += 1
                    End If
                End If
            Next

            ' Within this node's batch, a later copy with the same endpoints in either order hands
            ' its triangle to vxid(1) of the first copy and is killed. Example: edge 3-7 from
            ' triangles 5 and 6 appears twice while node 7 is handled and ends as one entry with
            ' vxid 5, 6.
            For count2 = count5 To count4 - 1
                If ppTemp(count2).vxid(0) <> -1 Then
                    For count3 = count2 + 1 To count4 - 1
                        If (ppTemp(count2).p1id.Equals(ppTemp(count3).p1id) And ppTemp(count2).p2id.Equals(ppTemp(count3).p2id)) Or (ppTemp(count2).p1id.Equals(ppTemp(count3).p2id) And ppTemp(count2).p2id.Equals(ppTemp(count3).p1id)) Then
                            ppTemp(count2).vxid(1) = ppTemp(count3).vxid(0)
                            ppTemp(count3).vxid(0) = -1
                            Exit For
                        End If
                    Next
                End If
            Next
            ' Marked after the batch, so no edge from a node to itself is produced and later nodes
            ' can link back to this one.
            ndHelpList(count) = True
        Next

        ' Starts at -1 so the final count equals the upper bound needed for ReDim.
        count4 = -1
        For count = 0 To UBound(ppTemp)
            If ppTemp(count).vxid(0) <> -1 Then
                count4 = count4 + 1
            End If
        Next
        ReDim pp(count4)

        count4 = 0
        For count = 0 To UBound(ppTemp)
            If ppTemp(count).vxid(0) <> -1 Then
                pp(count4).p1id = ppTemp(count).p1id
                pp(count4).p2id = ppTemp(count).p2id

                ' count3 is 1 for an interior edge and 0 for a boundary edge, giving vxid two or
                ' one entries.
                If ppTemp(count).vxid(1) <> -1 Then
                    count3 = 1
                Else
                    count3 = 0
                End If
                ReDim pp(count4).vxid(count3)
                For count2 = 0 To count3
                    pp(count4).vxid(count2) = ppTemp(count).vxid(count2)

                    ' Each triangle side is matched in either orientation, so a triangle's pp
                    ' slots are filled whatever the edge's stored direction.
                    If (vx(pp(count4).vxid(count2)).p1id = pp(count4).p1id And vx(pp(count4).vxid(count2)).p2id = pp(count4).p2id) Or (vx(pp(count4).vxid(count2)).p1id = pp(count4).p2id And vx(pp(count4).vxid(count2)).p2id = pp(count4).p1id) Then
                        vx(pp(count4).vxid(count2)).pp12id = count4
                    ElseIf (vx(pp(count4).vxid(count2)).p2id = pp(count4).p1id And vx(pp(count4).vxid(count2)).p3id = pp(count4).p2id) Or (vx(pp(count4).vxid(count2)).p2id = pp(count4).p2id And vx(pp(count4).vxid(count2)).p3id = pp(count4).p1id) Then
                        vx(pp(count4).vxid(count2)).pp23id = count4
                    ElseIf (vx(pp(count4).vxid(count2)).p3id = pp(count4).p1id And vx(pp(count4).vxid(count2)).p1id = pp(count4).p2id) Or (vx(pp(count4).vxid(count2)).p3id = pp(count4).p2id And vx(pp(count4).vxid(count2)).p1id = pp(count4).p1id) Then
                        vx(pp(count4).vxid(count2)).pp31id = count4
                    End If
                Next

                count4 = count4 + 1
            End If
        Next

        ' nd2 is scratch with eight -1 slots per node, filled without duplicates and then copied
        ' into ppid at its used length.
        ReDim nd2(UBound(nd))
        For count = 0 To UBound(nd2)
            ReDim nd2(count).ppid(7)
            For count2 = 0 To 7
                nd2(count).ppid(count2) = -1
            Next
        Next

        ' Each triangle contributes the two sides meeting at this node's corner: for corner p1
        ' those are p1-p2 and p3-p1, and so on round the triangle. A side shared by two triangles
        ' at the node is added once.
        For count = 0 To UBound(nd)
            For count2 = 0 To UBound(nd(count).vxid)
                If vx(nd(count).vxid(count2)).p1id.Equals(count) Then
                    pp1 = vx(nd(count).vxid(count2)).pp12id
                    pp2 = vx(nd(count).vxid(count2)).pp31id
                ElseIf vx(nd(count).vxid(count2)).p2id.Equals(count) Then
                    pp1 = vx(nd(count).vxid(count2)).pp23id
                    pp2 = vx(nd(count).vxid(count2)).pp12id
                ElseIf vx(nd(count).vxid(count2)).p3id.Equals(count) Then
                    pp1 = vx(nd(count).vxid(count2)).pp31id
                    pp2 = vx(nd(count).vxid(count2)).pp23id
                End If


                For count3 = 0 To UBound(nd2(count).ppid)
                    If nd2(count).ppid(count3) = pp1 Then
                        Exit For
                    ElseIf nd2(count).ppid(count3) = -1 Then
                        nd2(count).ppid(count3) = pp1
                        Exit For
                    End If
                Next
                For count3 = 0 To UBound(nd2(count).ppid)
                    If nd2(count).ppid(count3) = pp2 Then
                        Exit For
                    ElseIf nd2(count).ppid(count3) = -1 Then
                        nd2(count).ppid(count3) = pp2
                        Exit For
                    End If
                Next
            Next
        Next

        ' Searches from slot 2 because any triangle already gives two edges; the loop stops at the
        ' first -1 or runs out at 8, and subtracting one gives the last used slot. Example: four
        ' edges stop the loop at 4 and ppid gets bounds 0 to 3.
        For count = 0 To UBound(nd)
            For count2 = 2 To UBound(nd2(count).ppid)
                If nd2(count).ppid(count2) = -1 Then
                    Exit For
                End If
            Next
            count2 = count2 - 1
            ReDim nd(count).ppid(count2)
            For count3 = 0 To count2
                nd(count).ppid(count3) = nd2(count).ppid(count3)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Picks the node where the first lane starts and labels its first edges, trying three cases in
    ''' order among nodes with a boundary edge: a corner touching one triangle, a boundary node
    ''' touching four triangles, then one touching three. The first match sets startNode and starts
    ''' CalculateRow; if none matches the program ends.
    ''' </summary>
    Private Sub CalcFirstRow()
        Dim count As Long
        Dim count2 As Long
        Dim FirstPoint() As Long
        Dim FirstVXPoints() As Long

        ReDim FirstPoint(0)

        ' Collects every node with at least one boundary edge; the array is grown one past the
        ' last entry and trimmed after the loop.
        For count = 0 To UBound(nd)
            For count2 = 0 To UBound(nd(count).ppid)
                If UBound(pp(nd(count).ppid(count2)).vxid) = 0 Then
                    FirstPoint(UBound(FirstPoint)) = count
                    ReDim Preserve FirstPoint(UBound(FirstPoint) + 1)
                    Exit For
                End If
            Next
        Next

        ReDim Preserve FirstPoint(UBound(FirstPoint) - 1)

        For count = 0 To UBound(FirstPoint)
            ' Two edges means the node touches a single triangle, a corner; its two sides become
            ' length and width, swapped when switchDir is set.
            If UBound(nd(FirstPoint(count)).ppid) = 1 Then
                pp(nd(FirstPoint(count)).ppid(0)).direction = 1
                pp(nd(FirstPoint(count)).ppid(1)).direction = 2
                If switchDir = True Then
                    pp(nd(FirstPoint(count)).ppid(0)).direction = 2
                    pp(nd(FirstPoint(count)).ppid(1)).direction = 1
                End If
                startNode = FirstPoint(count)
                CalculateRow(FirstPoint(count))
                Exit Sub
            End If
        Next

        For count = 0 To UBound(FirstPoint)
            ' Four triangles at a boundary node give two boundary edges and three interior ones.
            ' Both boundary edges become direction 1, and the interior edge whose triangles
            ' include neither boundary triangle, the middle of the fan, becomes direction 2.
            If UBound(nd(FirstPoint(count)).vxid) = 3 Then
                ReDim FirstVXPoints(0)
                For count2 = 0 To UBound(nd(FirstPoint(count)).ppid)
                    If UBound(pp(nd(FirstPoint(count)).ppid(count2)).vxid) = 0 Then
                        pp(nd(FirstPoint(count)).ppid(count2)).direction = 1
                        FirstVXPoints(UBound(FirstVXPoints)) = pp(nd(FirstPoint(count)).ppid(count2)).vxid(0)
                        ReDim Preserve FirstVXPoints(UBound(FirstVXPoints) + 1)
                    End If
                Next
                ReDim Preserve FirstVXPoints(UBound(FirstVXPoints) - 1)

                For count2 = 0 To UBound(nd(FirstPoint(count)).ppid)
                    If UBound(pp(nd(FirstPoint(count)).ppid(count2)).vxid) > 0 Then
                        If Not (FirstVXPoints(0) = pp(nd(FirstPoint(count)).ppid(count2)).vxid(0) Or FirstVXPoints(0) = pp(nd(FirstPoint(count)).ppid(count2)).vxid(1)) And Not (FirstVXPoints(1) = pp(nd(FirstPoint(count)).ppid(count2)).vxid(0) Or FirstVXPoints(1) = pp(nd(FirstPoint(count)).ppid(count2)).vxid(1)) Then
                            pp(nd(FirstPoint(count)).ppid(count2)).direction = 2
                            Exit For
                        End If
                    End If
                Next

                startNode = FirstPoint(count)
                CalculateRow(FirstPoint(count))
                Exit Sub
            End If
        Next

        For count = 0 To UBound(FirstPoint)
            'Alle Drei-Punkte die nicht REINE 1-2 PP haben
            If UBound(nd(FirstPoint(count)).vxid) = 2 Then
                Dim FirstPPs(0) As Long
                ' Three triangles give two boundary edges, made direction 1, and two interior
                ' edges collected in FirstPPs; the other interior edge is left for
                ' BuildElementViaDiagonale, which marks a quad's diagonal -1.
                For count2 = 0 To UBound(nd(FirstPoint(count)).ppid)
                    If UBound(pp(nd(FirstPoint(count)).ppid(count2)).vxid) = 0 Then
                        pp(nd(FirstPoint(count)).ppid(count2)).direction = 1
                    Else
                        FirstPPs(UBound(FirstPPs)) = nd(FirstPoint(count)).ppid(count2)
                        ReDim Preserve FirstPPs(UBound(FirstPPs) + 1)
                    End If
                Next
                ReDim Preserve FirstPPs(UBound(FirstPPs) - 1)

                ' The shorter interior edge becomes direction 2, the first one on a tie. Example:
                ' lengths 1.0 and 1.414 make the 1.0 edge the width edge.
                If PointPairLength(FirstPPs(0)) <= PointPairLength(FirstPPs(1)) Then
                    pp(FirstPPs(0)).direction = 2
                Else
                    pp(FirstPPs(1)).direction = 2
                End If

                startNode = FirstPoint(count)
                CalculateRow(FirstPoint(count))
                Exit Sub
            End If
        Next

        MsgBox("Fehler beim finden von Startpunkt")
        End
    End Sub

    ''' <summary>
    ''' Starts the next lane. It gathers the direction-1 edges that earlier lanes labelled but did
    ''' not mark fertig, which are the outer sides of the last lane, plus their endpoint nodes, then
    ''' searches those nodes in three passes mirroring CalcFirstRow: one direction-1 edge; two
    ''' direction-1 and three unlabelled edges; two direction-1 and two unlabelled edges. The chosen
    ''' node's new width edge is labelled 2 before CalculateRow runs.
    ''' </summary>
    Private Sub CalcNextRow()
        Dim count As Long
        Dim count2 As Long
        Dim count3 As Long
        Dim ppDir1() As Long
        Dim p1Listed As Boolean
        Dim p2Listed As Boolean
        Dim ndheighbors() As Long
        Dim count4 As Long
        Dim ppDir0() As Long

        'Hier wird gesucht ob es ein oder mehrere Knoten gibt, die nur mehr mit einem aufgerufenen PP verbunden sind (3 + 3x vx)
        ReDim ppDir1(0)
        'neuen Startpunkt finden --> nd
        For count = 0 To UBound(pp)
            If pp(count).direction = 1 And Not pp(count).fertig Then
                ppDir1(UBound(ppDir1)) = count
                ReDim Preserve ppDir1(UBound(ppDir1) + 1)
            End If
        Next
        ReDim Preserve ppDir1(UBound(ppDir1) - 1)

        'nd[] Alle Punkte die nicht am Anfang oder am Ende sind
        ReDim ndheighbors(0)
        For count = 0 To UBound(ppDir1)
            p1Listed = False
            p2Listed = False
            For count2 = 0 To UBound(ndheighbors) - 1
                If Not p1Listed Then
                    If ndheighbors(count) = pp(ppDir1(count)).p1id Then
                        p1Listed = True
                    End If
                End If
                If Not p2Listed Then
                    If ndheighbors(count) = pp(ppDir1(count)).p2id Then
                        p2Listed = True
                    End If
                End If
            Next count2
            If Not p1Listed Then
                ndheighbors(UBound(ndheighbors)) = pp(ppDir1(count)).p1id
                ReDim Preserve ndheighbors(UBound(ndheighbors) + 1)
            End If
            If Not p2Listed Then
                ndheighbors(UBound(ndheighbors)) = pp(ppDir1(count)).p2id
                ReDim Preserve ndheighbors(UBound(ndheighbors) + 1)
            End If
        Next count

        'drüber schauen ob wir einen Knoten finden der nur einen PP anschluss hat
        For count = 0 To UBound(ndheighbors)
            ' Counts direction-1 edges at the node, finished or not. Exactly one means the node
            ' sits at an end of the open lane side, so its unfinished boundary edge becomes the
            ' new width edge.
            count4 = 0
            For count2 = 0 To UBound(nd(ndheighbors(count)).ppid)
                If pp(nd(ndheighbors(count)).ppid(count2)).direction = 1 Then
                    count4 = count4 + 1
                End If
            Next count2
            If count4 = 1 Then
                For count2 = 0 To UBound(nd(ndheighbors(count)).ppid)
                    If UBound(pp(nd(ndheighbors(count)).ppid(count2)).vxid) = 0 And Not pp(nd(ndheighbors(count)).ppid(count2)).fertig Then
                        pp(nd(ndheighbors(count)).ppid(count2)).direction = 2
                        Exit For
                    End If
                Next
                CalculateRow(ndheighbors(count))
                Exit Sub
            End If
        Next

        For count = 0 To UBound(ndheighbors)
            count4 = 0
            count2 = 0
            For count3 = 0 To UBound(nd(ndheighbors(count)).ppid)
                If pp(nd(ndheighbors(count)).ppid(count3)).direction = 1 Then
                    count4 = count4 + 1
                ElseIf pp(nd(ndheighbors(count)).ppid(count3)).direction = 0 Then
                    count2 = count2 + 1
                End If
            Next
            ' The triangles at the node whose three sides are all unlabelled are not yet in any
            ' quad; the side shared by the first two of them becomes direction 2. If they share no
            ' side the program ends.
            If count4 = 2 And count2 = 3 Then
                ReDim ppDir0(0)
                For count3 = 0 To UBound(nd(ndheighbors(count)).vxid)
                    If pp(vx(nd(ndheighbors(count)).vxid(count3)).pp12id).direction = 0 And pp(vx(nd(ndheighbors(count)).vxid(count3)).pp23id).direction = 0 And pp(vx(nd(ndheighbors(count)).vxid(count3)).pp31id).direction = 0 Then
                        ppDir0(UBound(ppDir0)) = nd(ndheighbors(count)).vxid(count3)
                        ReDim Preserve ppDir0(UBound(ppDir0) + 1)
                    End If
                Next
                ReDim Preserve ppDir0(UBound(ppDir0) - 1)
                If vx(ppDir0(0)).pp12id = vx(ppDir0(1)).pp12id Or vx(ppDir0(0)).pp12id = vx(ppDir0(1)).pp23id Or vx(ppDir0(0)).pp12id = vx(ppDir0(1)).pp31id Then
                    pp(vx(ppDir0(0)).pp12id).direction = 2
                ElseIf vx(ppDir0(0)).pp23id = vx(ppDir0(1)).pp12id Or vx(ppDir0(0)).pp23id = vx(ppDir0(1)).pp23id Or vx(ppDir0(0)).pp23id = vx(ppDir0(1)).pp31id Then
                    pp(vx(ppDir0(0)).pp23id).direction = 2
                ElseIf vx(ppDir0(0)).pp31id = vx(ppDir0(1)).pp12id Or vx(ppDir0(0)).pp31id = vx(ppDir0(1)).pp23id Or vx(ppDir0(0)).pp31id = vx(ppDir0(1)).pp31id Then
                    pp(vx(ppDir0(0)).pp31id).direction = 2
                Else
                    MsgBox("break - keine gleiche kante gefunden bei 2 vertexen")
                    End
                End If

                CalculateRow(ndheighbors(count))
                Exit Sub
            End If
        Next

        For count = 0 To UBound(ndheighbors)
            count4 = 0
            count2 = 0
            For count3 = 0 To UBound(nd(ndheighbors(count)).ppid)
                If pp(nd(ndheighbors(count)).ppid(count3)).direction = 1 Then
                    count4 = count4 + 1
                ElseIf pp(nd(ndheighbors(count)).ppid(count3)).direction = 0 Then
                    count2 = count2 + 1
                End If
            Next

            ' As in CalcFirstRow's three-triangle case, the shorter unlabelled edge becomes
            ' direction 2, the first on a tie; a count other than two only shows a message.
            If count4 = 2 And count2 = 2 Then
                ReDim ppDir0(0)
                For count3 = 0 To UBound(nd(ndheighbors(count)).ppid)
                    If pp(nd(ndheighbors(count)).ppid(count3)).direction = 0 Then
                        ppDir0(UBound(ppDir0)) = nd(ndheighbors(count)).ppid(count3)
                        ReDim Preserve ppDir0(UBound(ppDir0) + 1)
                    End If
                Next
                ReDim Preserve ppDir0(UBound(ppDir0) - 1)

                If UBound(ppDir0) <> 1 Then
                    MsgBox("break - anzahl der PP bei dieser option der gefundenen kanten sollte genau 2 sein")
                End If

                If PointPairLength(ppDir0(0)) <= PointPairLength(ppDir0(1)) Then
                    pp(ppDir0(0)).direction = 2
                Else
                    pp(ppDir0(1)).direction = 2
                End If

                CalculateRow(ndheighbors(count))
                Exit Sub
            End If
        Next
        MsgBox("Fehler beim finden von Startpunkt")
        End
    End Sub

    ''' <summary>
    ''' Walks one lane from startPoint. Each seed pairs an unfinished direction-1 edge with the
    ''' node's unfinished direction-2 edge; BuildElementViaDiagonale completes the quad they span
    ''' and labels its far sides, then the walk moves to the far ends of the direction-1 edges and
    ''' takes new seeds there. A start on an open end has one seed; a start with two direction-1
    ''' edges, as on an endless belt, has two fronts walking in opposite directions until they reach
    ''' the same edge, which the final step closes.
    ''' </summary>
    Private Sub CalculateRow(startPoint As Long)
        Dim count As Long
        Dim count2 As Long
        Dim count3 As Long
        Dim pp2 As Long

        'Find first PPs
        Dim ppStart(0) As LPointPair

        ' Every unfinished direction-1 edge becomes a seed; the single unfinished direction-2 edge
        ' is shared by all of them.
        For count = 0 To UBound(nd(startPoint).ppid)
            If pp(nd(startPoint).ppid(count)).direction = 1 And Not pp(nd(startPoint).ppid(count)).fertig Then
                ppStart(UBound(ppStart)).pp1id = nd(startPoint).ppid(count)
                ReDim Preserve ppStart(UBound(ppStart) + 1)
            ElseIf pp(nd(startPoint).ppid(count)).direction = 2 And Not pp(nd(startPoint).ppid(count)).fertig Then
                pp2 = nd(startPoint).ppid(count)
            End If
        Next
        ReDim Preserve ppStart(UBound(ppStart) - 1)


        For count = 0 To UBound(ppStart)
            ppStart(count).pp2id = pp2
        Next

        For count = 0 To UBound(ppStart)
            ' The width edge is turned to leave startPoint; width edges then point away from the
            ' row-0 side, which SortNodeList relies on when it follows p1 to p2 across the width.
            If pp(ppStart(count).pp2id).p1id <> startPoint Then
                SwitchPointIDS(ppStart(count).pp2id)
            End If

            ' Boundary length edges are oriented so the first seed leaves startPoint and the
            ' second arrives at it, giving both fronts one consistent direction along the lane.
            If UBound(pp(ppStart(count).pp1id).vxid) = 0 Then
                If count = 0 Then
                    If pp(ppStart(count).pp1id).p1id <> startPoint Then
                        SwitchPointIDS(ppStart(count).pp1id)
                    End If
                ElseIf count = 1 Then
                    If pp(ppStart(count).pp1id).p2id <> startPoint Then
                        SwitchPointIDS(ppStart(count).pp1id)
                    End If
                End If
            End If
        Next


        Dim ndTemp() As Long

        Do
            For count = 0 To UBound(ppStart)
                BuildElementViaDiagonale(ppStart(count).pp1id, ppStart(count).pp2id)
                ' Both seed edges are used up; fertig keeps them out of later seed and front
                ' searches.
                pp(ppStart(count).pp1id).fertig = True
                pp(ppStart(count).pp2id).fertig = True
            Next

            ' Front nodes are the ends of each seed's length edge that still have an unfinished
            ' edge not marked as diagonal; the array keeps one spare slot at the end.
            ReDim ndTemp(0)
            For count = 0 To UBound(ppStart)
                For count2 = 0 To UBound(nd(pp(ppStart(count).pp1id).p1id).ppid)
                    If Not pp(nd(pp(ppStart(count).pp1id).p1id).ppid(count2)).fertig And pp(nd(pp(ppStart(count).pp1id).p1id).ppid(count2)).direction >= 0 Then
                        ndTemp(UBound(ndTemp)) = pp(ppStart(count).pp1id).p1id
                        ReDim Preserve ndTemp(UBound(ndTemp) + 1)
                        Exit For
                    End If
                Next
                For count2 = 0 To UBound(nd(pp(ppStart(count).pp1id).p2id).ppid)
                    If Not pp(nd(pp(ppStart(count).pp1id).p2id).ppid(count2)).fertig And pp(nd(pp(ppStart(count).pp1id).p2id).ppid(count2)).direction >= 0 Then
                        ndTemp(UBound(ndTemp)) = pp(ppStart(count).pp1id).p2id
                        ReDim Preserve ndTemp(UBound(ndTemp) + 1)
                        Exit For
                    End If
                Next
            Next


            ' No front node left means the lane ended at an open boundary.
            If UBound(ndTemp) = 0 Then Exit Sub
            If UBound(ndTemp) > 2 Then
                MsgBox("break - mehr als 2 Punkte für Diagonalberechnugn gefunden!")
            Else
                ReDim Preserve ndTemp(UBound(ndTemp) - 1)
            End If

            'Alle Punkte schauen ob wir auch neue punktpaare dazu kriegen...
            If UBound(ndTemp) > 0 Then
                ' Two fronts arriving at one node means an endless lane closed at a node; its
                ' remaining width edge is marked done and the lane is over.
                If ndTemp(0) = ndTemp(1) Then
                    For count = 0 To UBound(nd(ndTemp(0)).ppid)
                        If pp(nd(ndTemp(0)).ppid(count)).direction = 2 And Not pp(nd(ndTemp(0)).ppid(count)).fertig Then
                            pp(nd(ndTemp(0)).ppid(count)).fertig = True
                        End If
                    Next
                    Exit Sub
                End If
            End If

            ' Builds new seeds, one per front node, each needing an unfinished length edge and
            ' width edge there; -1 marks slots not yet found.
            ReDim ppStart(0)
            ppStart(0).pp1id = -1
            ppStart(0).pp2id = -1
            For count = 0 To UBound(ndTemp)
                For count2 = 0 To UBound(nd(ndTemp(count)).ppid)
                    If Not pp(nd(ndTemp(count)).ppid(count2)).fertig Then
                        ' An unlabelled boundary edge at a front continues the lane along the mesh
                        ' edge, so it becomes direction 1. It is flipped to chain with the first
                        ' direction-1 edge at the node: if the previous edge runs A to B, the new
                        ' edge is stored B to B', not B' to B.
                        If UBound(pp(nd(ndTemp(count)).ppid(count2)).vxid) = 0 Then
                            For count3 = 0 To UBound(nd(ndTemp(count)).ppid)
                                If pp(nd(ndTemp(count)).ppid(count3)).direction = 1 Then Exit For
                            Next
                            If pp(nd(ndTemp(count)).ppid(count3)).p1id = pp(nd(ndTemp(count)).ppid(count2)).p1id Or pp(nd(ndTemp(count)).ppid(count3)).p2id = pp(nd(ndTemp(count)).ppid(count2)).p2id Then
                                SwitchPointIDS(nd(ndTemp(count)).ppid(count2))
                            End If
                            pp(nd(ndTemp(count)).ppid(count2)).direction = 1
                        End If

                        If pp(nd(ndTemp(count)).ppid(count2)).direction = 1 And Not pp(nd(ndTemp(count)).ppid(count2)).fertig Then
                            ppStart(UBound(ppStart)).pp1id = nd(ndTemp(count)).ppid(count2)
                        ElseIf pp(nd(ndTemp(count)).ppid(count2)).direction = 2 And Not pp(nd(ndTemp(count)).ppid(count2)).fertig Then
                            ppStart(UBound(ppStart)).pp2id = nd(ndTemp(count)).ppid(count2)
                        End If
                    End If
                Next
                ' A front without both kinds of edge cannot continue the quad pattern, so the
                ' program ends.
                If ppStart(UBound(ppStart)).pp2id = -1 Then
                    MsgBox("break - kein zweites PP gefunden (pp2id=-1)")
                    End
                ElseIf ppStart(UBound(ppStart)).pp1id = -1 Then
                    MsgBox("break - kein zweites PP gefunden (pp1id=-1)")
                    End
                End If

                ReDim Preserve ppStart(UBound(ppStart) + 1)
                ppStart(UBound(ppStart)).pp1id = -1
                ppStart(UBound(ppStart)).pp2id = -1
            Next
            ' Trims the spare slot; the loop ends when two seeds share one length edge, meaning
            ' the two fronts of an endless lane are one quad apart.
            ReDim Preserve ppStart(UBound(ppStart) - 1)
        Loop Until UBound(ppStart) > 0 AndAlso ppStart(0).pp1id = ppStart(1).pp1id

        'Hier letzen aufräumschritt machen
        For count2 = 0 To UBound(nd(ndTemp(0)).ppid)
            If pp(nd(ndTemp(0)).ppid(count2)).direction = 1 And pp(nd(ndTemp(0)).ppid(count2)).fertig Then Exit For
        Next
        'Wenn Richtung des pp2 =1 (schon mal verrechnet) dann switchen
        If pp(nd(ndTemp(0)).ppid(count2)).p1id = pp(ppStart(0).pp1id).p1id Or pp(nd(ndTemp(0)).ppid(count2)).p2id = pp(ppStart(0).pp1id).p2id Then
            SwitchPointIDS(ppStart(0).pp1id)
        End If

        'letzten Punkt erzeugen (aufräumschritt)
        BuildElementViaDiagonale(ppStart(0).pp1id, ppStart(0).pp2id)

        pp(ppStart(0).pp1id).fertig = True
        pp(ppStart(0).pp2id).fertig = True

        ' The width edge still open at the second front belongs to the closed quad and is marked
        ' done.
        For count = 0 To UBound(nd(ndTemp(1)).ppid)
            If pp(nd(ndTemp(1)).ppid(count)).direction = 2 And Not pp(nd(ndTemp(1)).ppid(count)).fertig Then
                pp(nd(ndTemp(1)).ppid(count)).fertig = True
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Completes the quad spanned by two edges sharing a node: finds its two triangles and
    ''' diagonal, labels the diagonal -1, gives the side opposite pp1id that edge's direction and
    ''' the side opposite pp2id that one's, orients the new sides and marks boundary ones done. Two
    ''' layouts occur: both edges in one triangle (punkt0found, the diagonal is its third side), or
    ''' each in its own triangle with the two sharing a side through the common node (kante0found,
    ''' the shared side is the diagonal).
    ''' </summary>
    Private Sub BuildElementViaDiagonale(pp1id As Long, pp2id As Long)
        Dim count As Long
        Dim count2 As Long
        Dim punkt0 As Long
        Dim kante0 As Long
        Dim kante1 As Long
        Dim kante2 As Long
        Dim kante12 As Long

        ' The two edges must share an endpoint; otherwise the program ends.
        If Not (pp(pp1id).p1id = pp(pp2id).p1id Or pp(pp1id).p1id = pp(pp2id).p2id Or pp(pp1id).p2id = pp(pp2id).p1id Or pp(pp1id).p2id = pp(pp2id).p2id) Then
            MsgBox("break - not same pkt0")
            End
        End If
        'Punkt 0 finden - Vektor wo beide Punktepaare 1. Punkt gleich --> Punkt rausfinden
        If UBound(pp(pp1id).vxid) > 0 And UBound(pp(pp2id).vxid) > 0 Then
            If pp(pp1id).vxid(1) = pp(pp2id).vxid(1) Then
                punkt0 = pp(pp1id).vxid(1)
                GoTo punkt0found
            End If
        End If
        If UBound(pp(pp2id).vxid) > 0 Then
            If pp(pp1id).vxid(0) = pp(pp2id).vxid(1) Then
                punkt0 = pp(pp1id).vxid(0)
                GoTo punkt0found
            End If
        End If
        If UBound(pp(pp1id).vxid) > 0 Then
            If pp(pp1id).vxid(1) = pp(pp2id).vxid(0) Then
                punkt0 = pp(pp1id).vxid(1)
                GoTo punkt0found
            End If
        End If
        If pp(pp1id).vxid(0) = pp(pp2id).vxid(0) Then
            punkt0 = pp(pp1id).vxid(0)
            GoTo punkt0found
        End If
        ' No shared triangle: look for a triangle of pp1id and one of pp2id that share any side;
        ' punkt0 is pp1id's triangle and kante0 pp2id's.
        For count = 0 To UBound(pp(pp1id).vxid)
            For count2 = 0 To UBound(pp(pp2id).vxid)
                If vx(pp(pp1id).vxid(count)).pp12id = vx(pp(pp2id).vxid(count2)).pp12id Or vx(pp(pp1id).vxid(count)).pp12id = vx(pp(pp2id).vxid(count2)).pp23id Or vx(pp(pp1id).vxid(count)).pp12id = vx(pp(pp2id).vxid(count2)).pp31id Or vx(pp(pp1id).vxid(count)).pp23id = vx(pp(pp2id).vxid(count2)).pp12id Or vx(pp(pp1id).vxid(count)).pp23id = vx(pp(pp2id).vxid(count2)).pp23id Or vx(pp(pp1id).vxid(count)).pp23id = vx(pp(pp2id).vxid(count2)).pp31id Or vx(pp(pp1id).vxid(count)).pp31id = vx(pp(pp2id).vxid(count2)).pp12id Or vx(pp(pp1id).vxid(count)).pp31id = vx(pp(pp2id).vxid(count2)).pp23id Or vx(pp(pp1id).vxid(count)).pp31id = vx(pp(pp2id).vxid(count2)).pp31id Then
                    punkt0 = pp(pp1id).vxid(count)
                    kante0 = pp(pp2id).vxid(count2)
                    GoTo kante0found
                End If
            Next
        Next
        MsgBox("break - not defined option for BuildElementViaDiagonale")
        End

' Layout 1, quad ABCD with pp1 = AB and pp2 = AD in triangle ABD: the side of punkt0 that is
' neither edge is the diagonal BD, labelled -1, and kante0 becomes the diagonal's other triangle,
' BCD.
punkt0found:
        'kante0 ausmachen
        If vx(punkt0).pp12id <> pp1id And vx(punkt0).pp12id <> pp2id Then
            pp(vx(punkt0).pp12id).direction = -1
            If pp(vx(punkt0).pp12id).vxid(0) <> punkt0 Then
                kante0 = pp(vx(punkt0).pp12id).vxid(0)
            ElseIf pp(vx(punkt0).pp12id).vxid(1) <> punkt0 Then
                kante0 = pp(vx(punkt0).pp12id).vxid(1)
            End If
        ElseIf vx(punkt0).pp23id <> pp1id And vx(punkt0).pp23id <> pp2id Then
            pp(vx(punkt0).pp23id).direction = -1
            If pp(vx(punkt0).pp23id).vxid(0) <> punkt0 Then
                kante0 = pp(vx(punkt0).pp23id).vxid(0)
            ElseIf pp(vx(punkt0).pp23id).vxid(1) <> punkt0 Then
                kante0 = pp(vx(punkt0).pp23id).vxid(1)
            End If
        ElseIf vx(punkt0).pp31id <> pp1id And vx(punkt0).pp31id <> pp2id Then
            pp(vx(punkt0).pp31id).direction = -1
            If pp(vx(punkt0).pp31id).vxid(0) <> punkt0 Then
                kante0 = pp(vx(punkt0).pp31id).vxid(0)
            ElseIf pp(vx(punkt0).pp31id).vxid(1) <> punkt0 Then
                kante0 = pp(vx(punkt0).pp31id).vxid(1)
            End If
        End If

        'kante1 für pp1
        If Not (pp(vx(kante0).pp12id).p1id = pp(pp1id).p1id Or pp(vx(kante0).pp12id).p1id = pp(pp1id).p2id Or pp(vx(kante0).pp12id).p2id = pp(pp1id).p1id Or pp(vx(kante0).pp12id).p2id = pp(pp1id).p2id) Then
            kante1 = vx(kante0).pp12id
            pp(vx(kante0).pp12id).direction = pp(pp1id).direction
        ElseIf Not (pp(vx(kante0).pp23id).p1id = pp(pp1id).p1id Or pp(vx(kante0).pp23id).p1id = pp(pp1id).p2id Or pp(vx(kante0).pp23id).p2id = pp(pp1id).p1id Or pp(vx(kante0).pp23id).p2id = pp(pp1id).p2id) Then
            kante1 = vx(kante0).pp23id
            pp(vx(kante0).pp23id).direction = pp(pp1id).direction
        ElseIf Not (pp(vx(kante0).pp31id).p1id = pp(pp1id).p1id Or pp(vx(kante0).pp31id).p1id = pp(pp1id).p2id Or pp(vx(kante0).pp31id).p2id = pp(pp1id).p1id Or pp(vx(kante0).pp31id).p2id = pp(pp1id).p2id) Then
            kante1 = vx(kante0).pp31id
            pp(vx(kante0).pp31id).direction = pp(pp1id).direction
        End If
        'kante2 für pp2
        If Not (pp(vx(kante0).pp12id).p1id = pp(pp2id).p1id Or pp(vx(kante0).pp12id).p1id = pp(pp2id).p2id Or pp(vx(kante0).pp12id).p2id = pp(pp2id).p1id Or pp(vx(kante0).pp12id).p2id = pp(pp2id).p2id) Then
            kante2 = vx(kante0).pp12id
            pp(vx(kante0).pp12id).direction = pp(pp2id).direction
        ElseIf Not (pp(vx(kante0).pp23id).p1id = pp(pp2id).p1id Or pp(vx(kante0).pp23id).p1id = pp(pp2id).p2id Or pp(vx(kante0).pp23id).p2id = pp(pp2id).p1id Or pp(vx(kante0).pp23id).p2id = pp(pp2id).p2id) Then
            kante2 = vx(kante0).pp23id
            pp(vx(kante0).pp23id).direction = pp(pp2id).direction
        ElseIf Not (pp(vx(kante0).pp31id).p1id = pp(pp2id).p1id Or pp(vx(kante0).pp31id).p1id = pp(pp2id).p2id Or pp(vx(kante0).pp31id).p2id = pp(pp2id).p1id Or pp(vx(kante0).pp31id).p2id = pp(pp2id).p2id) Then
            kante2 = vx(kante0).pp31id
            pp(vx(kante0).pp31id).direction = pp(pp2id).direction
        End If
        GoTo kantenRichtung

' Layout 2, quad ABCD with triangles ABC (punkt0) and ACD (kante0): the side they share, AC, is
' the diagonal and is labelled -1.
kante0found:
        'kante12 ausmachen
        If vx(punkt0).pp12id = vx(kante0).pp12id Or vx(punkt0).pp12id = vx(kante0).pp23id Or vx(punkt0).pp12id = vx(kante0).pp31id Then
            kante12 = vx(punkt0).pp12id
        ElseIf vx(punkt0).pp23id = vx(kante0).pp12id Or vx(punkt0).pp23id = vx(kante0).pp23id Or vx(punkt0).pp23id = vx(kante0).pp31id Then
            kante12 = vx(punkt0).pp23id
        ElseIf vx(punkt0).pp31id = vx(kante0).pp12id Or vx(punkt0).pp31id = vx(kante0).pp23id Or vx(punkt0).pp31id = vx(kante0).pp31id Then
            kante12 = vx(punkt0).pp31id
        End If
        pp(kante12).direction = -1

        'kante1 für pp1
        If vx(punkt0).pp12id = pp1id And vx(punkt0).pp23id = kante12 Or vx(punkt0).pp12id = kante12 And vx(punkt0).pp23id = pp1id Then
            kante1 = vx(punkt0).pp31id
            pp(vx(punkt0).pp31id).direction = pp(pp2id).direction
        ElseIf vx(punkt0).pp12id = pp1id And vx(punkt0).pp31id = kante12 Or vx(punkt0).pp12id = kante12 And vx(punkt0).pp31id = pp1id Then
            kante1 = vx(punkt0).pp23id
            pp(vx(punkt0).pp23id).direction = pp(pp2id).direction
        ElseIf vx(punkt0).pp23id = pp1id And vx(punkt0).pp31id = kante12 Or vx(punkt0).pp23id = kante12 And vx(punkt0).pp31id = pp1id Then
            kante1 = vx(punkt0).pp12id
            pp(vx(punkt0).pp12id).direction = pp(pp2id).direction
        ElseIf vx(punkt0).pp12id = pp2id And vx(punkt0).pp23id = kante12 Or vx(punkt0).pp12id = kante12 And vx(punkt0).pp23id = pp2id Then
            kante1 = vx(punkt0).pp31id
            pp(vx(punkt0).pp31id).direction = pp(pp1id).direction
        ElseIf vx(punkt0).pp12id = pp2id And vx(punkt0).pp31id = kante12 Or vx(punkt0).pp12id = kante12 And vx(punkt0).pp31id = pp2id Then
            kante1 = vx(punkt0).pp23id
            pp(vx(punkt0).pp23id).direction = pp(pp1id).direction
        ElseIf vx(punkt0).pp23id = pp2id And vx(punkt0).pp31id = kante12 Or vx(punkt0).pp23id = kante12 And vx(punkt0).pp31id = pp2id Then
            kante1 = vx(punkt0).pp12id
            pp(vx(punkt0).pp12id).direction = pp(pp1id).direction
        End If

        'kante2 für pp2
        If vx(kante0).pp12id = pp1id And vx(kante0).pp23id = kante12 Or vx(kante0).pp12id = kante12 And vx(kante0).pp23id = pp1id Then
            kante2 = vx(kante0).pp31id
            pp(vx(kante0).pp31id).direction = pp(pp2id).direction
        ElseIf vx(kante0).pp12id = pp1id And vx(kante0).pp31id = kante12 Or vx(kante0).pp12id = kante12 And vx(kante0).pp31id = pp1id Then
            kante2 = vx(kante0).pp23id
            pp(vx(kante0).pp23id).direction = pp(pp2id).direction
        ElseIf vx(kante0).pp23id = pp1id And vx(kante0).pp31id = kante12 Or vx(kante0).pp23id = kante12 And vx(kante0).pp31id = pp1id Then
            kante2 = vx(kante0).pp12id
            pp(vx(kante0).pp12id).direction = pp(pp2id).direction
        ElseIf vx(kante0).pp12id = pp2id And vx(kante0).pp23id = kante12 Or vx(kante0).pp12id = kante12 And vx(kante0).pp23id = pp2id Then
            kante2 = vx(kante0).pp31id
            pp(vx(kante0).pp31id).direction = pp(pp1id).direction
        ElseIf vx(kante0).pp12id = pp2id And vx(kante0).pp31id = kante12 Or vx(kante0).pp12id = kante12 And vx(kante0).pp31id = pp2id Then
            kante2 = vx(kante0).pp23id
            pp(vx(kante0).pp23id).direction = pp(pp1id).direction
        ElseIf vx(kante0).pp23id = pp2id And vx(kante0).pp31id = kante12 Or vx(kante0).pp23id = kante12 And vx(kante0).pp31id = pp2id Then
            kante2 = vx(kante0).pp12id
            pp(vx(kante0).pp12id).direction = pp(pp1id).direction
        End If

kantenRichtung:
        'pp mit falscher seite drehen
        If pp(kante1).direction = 2 Then
            If Not (pp(kante1).p1id = pp(pp1id).p1id Or pp(kante1).p1id = pp(pp1id).p2id) Then
                SwitchPointIDS(kante1)
            End If
        ElseIf pp(kante2).direction = 2 Then
            If Not (pp(kante2).p1id = pp(pp1id).p1id Or pp(kante2).p1id = pp(pp1id).p2id) Then
                SwitchPointIDS(kante2)
            End If
        End If
        If pp(kante1).direction = 1 Then
            ' Scans the edges at the length side's start; running past the last one without a
            ' width edge to pp1's start flips the side in the extra final iteration.
            For count = 0 To UBound(nd(pp(kante1).p1id).ppid) + 1
                If count > UBound(nd(pp(kante1).p1id).ppid) Then
                    SwitchPointIDS(kante1)
                Else
                    If pp(nd(pp(kante1).p1id).ppid(count)).direction = 2 And (pp(nd(pp(kante1).p1id).ppid(count)).p1id = pp(pp1id).p1id Or pp(nd(pp(kante1).p1id).ppid(count)).p2id = pp(pp1id).p1id) Then
                        Exit For
                    End If
                End If
            Next
        ElseIf pp(kante2).direction = 1 Then
            For count = 0 To UBound(nd(pp(kante2).p1id).ppid) + 1
                If count > UBound(nd(pp(kante2).p1id).ppid) Then
                    SwitchPointIDS(kante2)
                Else
                    If pp(nd(pp(kante2).p1id).ppid(count)).direction = 2 And (pp(nd(pp(kante2).p1id).ppid(count)).p1id = pp(pp1id).p1id Or pp(nd(pp(kante2).p1id).ppid(count)).p2id = pp(pp1id).p1id) Then
                        Exit For
                    End If
                End If
            Next
        End If

        'Diesen Schritt fertig --> nächsten pp schritt kalkulieren
        If pp(kante1).direction = 2 And UBound(pp(kante1).vxid) = 0 Then
            ' A width side on the boundary is the lane's open end, so it is closed here and never
            ' used as a seed.
            pp(kante1).fertig = True
        ElseIf pp(kante2).direction = 2 And UBound(pp(kante2).vxid) = 0 Then
            pp(kante2).fertig = True
        End If

        'Letzten Punkt erzeugen wenn wir die drei PP schon haben
        If pp(kante1).direction = 1 And UBound(pp(kante1).vxid) = 0 Then
            ' A length side on the boundary means this lane's outer side is the mesh edge, so it
            ' is the last lane and Konvert stops calling CalcNextRow.
            pp(kante1).fertig = True
            lastRow = True
            Exit Sub
        ElseIf pp(kante2).direction = 1 And UBound(pp(kante2).vxid) = 0 Then
            pp(kante2).fertig = True
            lastRow = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Swaps the endpoints, reversing the edge's stored direction; triangle and node links stay as
    ''' they are.
    ''' </summary>
    Private Sub SwitchPointIDS(ppid As Long)
        Dim pointTemp As Long

        pointTemp = pp(ppid).p1id
        pp(ppid).p1id = pp(ppid).p2id
        pp(ppid).p2id = pointTemp
    End Sub

    ''' <summary>
    ''' Gives each node a unit frame from its labelled edges. Slots 0 and 2 hold vectors to the next
    ''' and previous node along direction 1, slots 1 and 3 to the next and previous node along
    ''' direction 2, chosen by the edges' stored orientation. The normal is the sum of cross
    ''' products of neighbouring slots; the slots are turned by multiples of a quarter turn about it
    ''' onto slot 0's heading and summed, and the frame comes from the normal and that rounded sum.
    ''' </summary>
    Private Sub CalcNodeOrientationVektoren()
        Dim count As Long
        Dim count2 As Integer
        Dim BasisVektoren(3) As Vector3
        Dim ovec1, ovec3 As Vector3
        Dim normalAxis As Vector3
        Dim ovec2 As Vector3
        Dim tmpVector2 As Vector3
        Dim anzahlVektor As Integer
        Dim vektorSumme As Vector3
        Dim vektorSummeLen As Double
        Dim exp As Integer

        For count = 0 To UBound(nd)
            BasisVektoren(0).X = 0
            BasisVektoren(0).Y = 0
            BasisVektoren(0).Z = 0
            BasisVektoren(1).X = 0
            BasisVektoren(1).Y = 0
            BasisVektoren(1).Z = 0
            BasisVektoren(2).X = 0
            BasisVektoren(2).Y = 0
            BasisVektoren(2).Z = 0
            BasisVektoren(3).X = 0
            BasisVektoren(3).Y = 0
            BasisVektoren(3).Z = 0

            ' Where the node is the edge's p1 the vector looks forward along it; where it is p2
            ' the vector is p1 minus p2 and looks back.
            For count2 = 0 To UBound(nd(count).ppid)
                If pp(nd(count).ppid(count2)).direction = 1 Then
                    If pp(nd(count).ppid(count2)).p1id = count Then
                        BasisVektoren(0) = VektorMinusVektor(nd(pp(nd(count).ppid(count2)).p2id), nd(pp(nd(count).ppid(count2)).p1id))
                    Else
                        BasisVektoren(2) = VektorMinusVektor(nd(pp(nd(count).ppid(count2)).p1id), nd(pp(nd(count).ppid(count2)).p2id))
                    End If
                ElseIf pp(nd(count).ppid(count2)).direction = 2 Then
                    If pp(nd(count).ppid(count2)).p1id = count Then
                        BasisVektoren(1) = VektorMinusVektor(nd(pp(nd(count).ppid(count2)).p2id), nd(pp(nd(count).ppid(count2)).p1id))
                    Else
                        BasisVektoren(3) = VektorMinusVektor(nd(pp(nd(count).ppid(count2)).p1id), nd(pp(nd(count).ppid(count2)).p2id))
                    End If
                End If
            Next

            ovec1 = New Vector3(0, 0, 0)
            ' Only pairs with both vectors present add their cross product, so boundary nodes with
            ' two or three edges still get a normal.
            If LaengeVektor(BasisVektoren(0)) > 0 And LaengeVektor(BasisVektoren(1)) > 0 Then ovec1 = VektorPlusVektor(ovec1, VektorKreuzVektor(BasisVektoren(0), BasisVektoren(1)))
            If LaengeVektor(BasisVektoren(1)) > 0 And LaengeVektor(BasisVektoren(2)) > 0 Then ovec1 = VektorPlusVektor(ovec1, VektorKreuzVektor(BasisVektoren(1), BasisVektoren(2)))
            If LaengeVektor(BasisVektoren(2)) > 0 And LaengeVektor(BasisVektoren(3)) > 0 Then ovec1 = VektorPlusVektor(ovec1, VektorKreuzVektor(BasisVektoren(2), BasisVektoren(3)))
            If LaengeVektor(BasisVektoren(3)) > 0 And LaengeVektor(BasisVektoren(0)) > 0 Then ovec1 = VektorPlusVektor(ovec1, VektorKreuzVektor(BasisVektoren(3), BasisVektoren(0)))
            normalAxis = Vector3.Normalize(ovec1)
            ovec1 = NormV(ovec1)

            ' Without a forward length vector, as at an open end, the backward one turned half a
            ' turn about the normal stands in for it, and slot 2 is cleared so it is not counted
            ' twice.
            If (BasisVektoren(0).X = 0) And (BasisVektoren(0).Y = 0) And (BasisVektoren(0).Z = 0) Then
                tmpVector2 = BasisVektoren(2)
                Dim tmpQuaternion As Quaternion = Quaternion.CreateFromAxisAngle(normalAxis, Math.PI)
                tmpVector2 = Vector3.Transform(tmpVector2, tmpQuaternion)
                BasisVektoren(0).X = tmpVector2.X
                BasisVektoren(0).Y = tmpVector2.Y
                BasisVektoren(0).Z = tmpVector2.Z
                BasisVektoren(2).X = 0
                BasisVektoren(2).Y = 0
                BasisVektoren(2).Z = 0
            End If

            anzahlVektor = 1
            vektorSummeLen = LaengeVektor(BasisVektoren(0))
            vektorSumme.X = BasisVektoren(0).X
            vektorSumme.Y = BasisVektoren(0).Y
            vektorSumme.Z = BasisVektoren(0).Z

            ' Slot k is turned by minus k quarter turns about the normal so each points roughly
            ' along slot 0 before being added; vektorSummeLen sums their lengths for the average
            ' below.
            For count2 = 1 To UBound(BasisVektoren)
                If Not ((BasisVektoren(count2).X = 0) And (BasisVektoren(count2).Y = 0) And (BasisVektoren(count2).Z = 0)) Then
                    tmpVector2 = BasisVektoren(count2)
                    Dim tmpQuaternion As Quaternion = Quaternion.CreateFromAxisAngle(normalAxis, -Math.PI * (count2 / 2))
                    tmpVector2 = Vector3.Transform(tmpVector2, tmpQuaternion)

                    vektorSumme = VektorPlusVektor(vektorSumme, tmpVector2)
                    vektorSummeLen = vektorSummeLen + LaengeVektor(BasisVektoren(count2))
                    anzahlVektor = anzahlVektor + 1
                End If
            Next

            vektorSummeLen = vektorSummeLen / anzahlVektor

            'Tausender / Zehner Stellen rausfiltern um erste Ziffer zu suchen
            exp = Math.Ceiling(Math.Log10(1 / vektorSummeLen)) + roundVektorSumme
            If exp >= 0 Then
                vektorSumme.X = Math.Round(vektorSumme.X, exp)
                vektorSumme.Y = Math.Round(vektorSumme.Y, exp)
                vektorSumme.Z = Math.Round(vektorSumme.Z, exp)
            Else
                vektorSumme.X = vektorSumme.X * (10 ^ exp)
                vektorSumme.Y = vektorSumme.Y * (10 ^ exp)
                vektorSumme.Z = vektorSumme.Z * (10 ^ exp)
                vektorSumme.X = Math.Round(vektorSumme.X, 0)
                vektorSumme.Y = Math.Round(vektorSumme.Y, 0)
                vektorSumme.Z = Math.Round(vektorSumme.Z, 0)
                vektorSumme.X = vektorSumme.X * (10 ^ -exp)
                vektorSumme.Y = vektorSumme.Y * (10 ^ -exp)
                vektorSumme.Z = vektorSumme.Z * (10 ^ -exp)
            End If

            ' ovec2 = normal × sum is the in-plane cross direction and ovec3 = ovec2 × normal the
            ' sum's in-plane part; with normal Z and sum X this gives ovec2 = Y and ovec3 = X, so
            ' orientationVektor1, orientationVektor2 and the normal form a right-handed frame.
            ovec2 = NormV(VektorKreuzVektor(ovec1, vektorSumme))
            ovec3 = NormV(VektorKreuzVektor(ovec2, ovec1))

            nd(count).orientationVektor1 = ovec3
            nd(count).orientationVektor2 = ovec2
        Next
    End Sub

    ''' <summary>
    ''' Turns each node's two frame vectors into a quaternion, so it has to run after
    ''' CalcNodeOrientationVektoren.
    ''' </summary>
    Private Sub CalcNodeOrientationValues()
        Dim count As Long

        For count = 0 To UBound(nd)
            nd(count).orientationQuaternion = GetRotationTo(nd(count).orientationVektor1, nd(count).orientationVektor2)
        Next
    End Sub


    ''' <summary>
    ''' Builds the rotation taking unit X to xNew and unit Y towards yNew in two steps: q1 turns X
    ''' onto xNew about their cross product, then q2 turns q1's image of Y onto yNew;
    ''' Quaternion.Concatenate(a, b) applies a first, then b. Within kleineWinkel of 0 or pi the
    ''' cross product is too short to give a usable axis, so another reference vector is used.
    ''' vRotationCorrection turns are appended last and the result is normalised.
    ''' </summary>
    Private Function GetRotationTo(xNew As Vector3, yNew As Vector3) As Quaternion
        Dim xAxis0 As Vector3 = Vector3.UnitX

        xNew = Vector3.Normalize(xNew)

        Dim q1 As Quaternion

        If xAxis0.Equals(xNew) Then 'Is it the same direction? If Yes, then no rotation needed.

            q1 = New Quaternion(0, 0, 0, 1)

        ElseIf Vector3.Negate(xAxis0).Equals(xNew) Then 'Is it the opposite direction? If yes, then rotate 180 degrees.

            ' Half a turn about Y, which takes X to -X.
            q1 = New Quaternion(0, 1, 0, 0)

        Else
            Dim angle = Math.Acos(Vector3.Dot(xAxis0, xNew))
            If Math.Abs(angle) > kleineWinkel And Math.Abs(angle) < Math.PI - kleineWinkel Then
                Dim axis = Vector3.Normalize(Vector3.Cross(xAxis0, xNew))
                q1 = Quaternion.CreateFromAxisAngle(axis, angle)
            Else
                ' Near-parallel case: start from unit Y instead; the fixed quaternion (0, 0,
                ' sqrt(1/2), sqrt(1/2)) is a quarter turn about Z taking X to Y, applied before
                ' the turn from Y onto xNew.
                xAxis0 = Vector3.UnitY

                angle = Math.Acos(Vector3.Dot(xAxis0, xNew))
                Dim axis = Vector3.Normalize(Vector3.Cross(xAxis0, xNew))
                q1 = Quaternion.Normalize(Quaternion.Concatenate(New Quaternion(0, 0, Math.Sqrt(1 / 2), Math.Sqrt(1 / 2)), Quaternion.CreateFromAxisAngle(axis, angle)))
            End If
        End If

        ' Where q1 has sent unit Y; q2 must turn this onto yNew.
        Dim yAxis0 As Vector3 = Vector3.Normalize(Vector3.Transform(Vector3.UnitY, q1))
        yNew = Vector3.Normalize(yNew)

        Dim q2 As Quaternion
        If yAxis0.Equals(yNew) Then
            q2 = Quaternion.CreateFromAxisAngle(xNew, 0)
        ElseIf Vector3.Negate(yAxis0).Equals(yNew) Then
            q2 = Quaternion.CreateFromAxisAngle(xNew, Math.PI)
        Else
            Dim angle As Double = Math.Acos(Vector3.Dot(yAxis0, yNew))
            If Math.Abs(angle) > kleineWinkel And Math.Abs(angle) < Math.PI - kleineWinkel Then
                Dim axis = Vector3.Normalize(Vector3.Cross(yAxis0, yNew))
                q2 = Quaternion.CreateFromAxisAngle(axis, angle)
            Else
                ' Near-parallel case: turn the reference a quarter about xNew first, then from
                ' there onto yNew, and combine both turns into q2.
                yAxis0 = Vector3.Normalize(Vector3.Transform(yAxis0, Quaternion.CreateFromAxisAngle(xNew, Math.PI / 2)))
                angle = Math.Acos(Vector3.Dot(yAxis0, yNew))
                Dim axis As Vector3 = Vector3.Normalize(Vector3.Cross(yAxis0, yNew))
                q2 = Quaternion.Concatenate(Quaternion.CreateFromAxisAngle(xNew, Math.PI / 2), Quaternion.CreateFromAxisAngle(axis, angle))
            End If
        End If

        Dim q As Quaternion = Quaternion.Concatenate(q1, q2)


        ' Corrections are appended in x, y, normal order; the angles are radians, as
        ' CreateFromAxisAngle expects.
        If vRotationCorrection.X <> 0 Then
            q = Quaternion.Concatenate(q, Quaternion.CreateFromAxisAngle(xNew, vRotationCorrection.X))
        End If

        If vRotationCorrection.Y <> 0 Then
            q = Quaternion.Concatenate(q, Quaternion.CreateFromAxisAngle(yNew, vRotationCorrection.Y))
        End If

        If vRotationCorrection.Z <> 0 Then
            q = Quaternion.Concatenate(q, Quaternion.CreateFromAxisAngle(Vector3.Normalize(Vector3.Cross(xNew, yNew)), vRotationCorrection.Z))
        End If

        GetRotationTo = Quaternion.Normalize(q)
    End Function

    ''' <summary>
    ''' Averages the lengths of direction-1 and direction-2 edges separately, skipping diagonals and
    ''' unlabelled edges, for the header, and in relative mode derives the bond lengths from them.
    ''' Example: an average of 9.5 with mittlereProzentDir1 0.95 gives laengeBondDir1 10. With no
    ''' edge of one direction the division is 0/0, which gives NaN for Double.
    ''' </summary>
    Private Sub CalcMidPPLengths()
        Dim count As Integer
        Dim laengeGesamtDir1 As Double = 0
        Dim laengeGesamtDir2 As Double = 0
        Dim laengeCounterDir1 As Long = 0
        Dim laengeCounterDir2 As Long = 0

        For count = 0 To UBound(pp)
            If pp(count).direction = 1 Then
                laengeGesamtDir1 = laengeGesamtDir1 + LaengeVektor(VektorMinusVektor(nd(pp(count).p1id), nd(pp(count).p2id)))
                laengeCounterDir1 = laengeCounterDir1 + 1
            ElseIf pp(count).direction = 2 Then
                laengeGesamtDir2 = laengeGesamtDir2 + LaengeVektor(VektorMinusVektor(nd(pp(count).p1id), nd(pp(count).p2id)))
                laengeCounterDir2 = laengeCounterDir2 + 1
            End If
        Next
        laengeGesamtDir1 = laengeGesamtDir1 / laengeCounterDir1
        laengeGesamtDir2 = laengeGesamtDir2 / laengeCounterDir2

        infoMittlereDehnungDir1 = laengeGesamtDir1
        infoMittlereDehnungDir2 = laengeGesamtDir2

        If bondNullInPercent Then
            Me.laengeBondDir1 = laengeGesamtDir1 / mittlereProzentDir1
            Me.laengeBondDir2 = laengeGesamtDir2 / mittlereProzentDir2
        End If
    End Sub

    ''' <summary>
    ''' Gives nodes and bonds their output ids. Direction-1 bonds are numbered first; then from each
    ''' column head the walk follows outgoing width edges (node is p1) across the rows, numbering
    ''' each node and width bond and setting row 0, 1, 2, and moves to the next head along the
    ''' head's outgoing length edge. It stops when no such edge exists or it leads back to
    ''' startNode, so with 3 rows the first column gets ids 0, 1, 2 and the next 3, 4, 5.
    ''' </summary>
    Private Sub SortNodeList()
        Dim count As Long
        Dim ppCounter As Long
        Dim nextNd As Long
        Dim thisNd As Long

        For count = 0 To UBound(nd)
            nd(count).id = -1
        Next

        For count = 0 To UBound(pp)
            pp(count).id = -1
        Next

        ' The stored value -1 marks that the row count is not fixed yet; the first column replaces
        ' the array, and later columns just stop.
        ReDim rowParticleName(0)
        rowParticleName(0) = -1

        '-----------------------------------------------------------------
        'Querbondings vorrüber schon versorgen
        ppCounter = 0
        ' All length bonds get ids 0 to n-1 before any width bond, so beginQuerBondsID = n
        ' separates the two groups in the output.
        For count = 0 To UBound(pp)
            If pp(count).direction = 1 Then
                pp(count).id = ppCounter
                ppCounter = ppCounter + 1
            End If
        Next
        beginQuerBondsID = ppCounter
        '-----------------------------------------------------------------

        nd(startNode).id = 0
        nextNd = startNode

        Dim ndCounter As Long
        ndCounter = 0
        Dim rowCounter As Integer

        Do
            thisNd = nextNd
            rowCounter = 0
            nd(thisNd).row = rowCounter
            rowCounter += 1
            nd(thisNd).id = ndCounter
            ndCounter = ndCounter + 1

            'Startpunkt brauch anderen vektor checker, deswegen erst aufgeteilt...
            Do
                For count = 0 To UBound(nd(thisNd).ppid)
                    'schauen ob vektor nicht der kommende vektor ist - dann wird dieser vektor übernommen
                    'dieser vektor verbindet die gleiche reihe miteinander
                    If pp(nd(thisNd).ppid(count)).direction = 2 And Not pp(nd(thisNd).ppid(count)).p2id = thisNd Then
                        pp(nd(thisNd).ppid(count)).id = ppCounter
                        ppCounter = ppCounter + 1
                        Exit For
                    ElseIf count = UBound(nd(thisNd).ppid) Then     'wenn also kein vektor hin zu einer anderen reihe gefunden wurde kann gleich abgebrochen werden, da dann das ende raus
                        If rowParticleName(0) <> -1 Then
                            Exit Do
                        Else
                            ' The first column fixes the row count at rowCounter, so row
                            ' indices run from 0 to rowCounter - 1.
                            ReDim rowParticleName(rowCounter - 1)
                            Exit Do
                        End If
                    End If
                Next

                ' count still indexes the width edge found above; its end node is the next one in
                ' the column.
                thisNd = pp(nd(thisNd).ppid(count)).p2id
                nd(thisNd).row = rowCounter
                rowCounter += 1
                nd(thisNd).id = ndCounter
                ndCounter = ndCounter + 1
            Loop

            ' The next column head is the end of the outgoing length edge at the current head;
            ' none means an open belt has ended.
            For count = 0 To UBound(nd(nextNd).ppid)
                If pp(nd(nextNd).ppid(count)).direction = 1 And Not pp(nd(nextNd).ppid(count)).p2id = nextNd Then
                    Exit For
                ElseIf count = UBound(nd(nextNd).ppid) Then
                    Exit Do
                End If
            Next


            ' Returning to startNode means an endless belt has been numbered all the way round.
            If pp(nd(nextNd).ppid(count)).p2id = startNode Then Exit Do
            nextNd = pp(nd(nextNd).ppid(count)).p2id
        Loop


        ' Now the last width bond id, used as ppIDList's upper bound.
        ppCounter = ppCounter - 1

        ' Every node and every labelled edge must have an id; any gap ends the program. Labelled
        ' edges are also counted for the header.
        For count = 0 To UBound(nd)
            If nd(count).id = -1 Then
                MsgBox("Fehler beim sortieren der Nodes...")
                End
            End If
        Next

        infoBondsGesamt = 0

        For count = 0 To UBound(pp)
            If (pp(count).direction = 1 Or pp(count).direction = 2) And pp(count).id = -1 Then
                MsgBox("Fehler beim sortieren der Bonds...")
                End
            End If

            If (pp(count).direction = 1 Or pp(count).direction = 2) Then
                infoBondsGesamt = infoBondsGesamt + 1
            End If
        Next

        ' Inverse maps from output id back to array index, so WriteToFile can write in id order.
        ReDim ndIDList(UBound(nd))
        For count = 0 To UBound(nd)
            ndIDList(nd(count).id) = count
        Next

        ReDim ppIDList(ppCounter)
        For count = 0 To UBound(pp)
            If pp(count).direction = 1 Or pp(count).direction = 2 Then
                ppIDList(pp(count).id) = count
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mode 2 numbers rows from 1 with zeros up to the digit count of the row total (12 rows give
    ''' belt_ptc_01 to belt_ptc_12), mode 1 alternates belt_ptc_1 and belt_ptc_2 starting at row 0,
    ''' any other mode uses belt_ptc. In rope mode only row createRowAsRope - 1 is named; the others
    ''' keep the value left by ReDim, which VB compares equal to an empty string, so WriteToFile
    ''' skips them.
    ''' </summary>
    Private Sub DefineMaterialsForNodesPerRow()
        Dim count As Integer

        If createRowAsRope = 0 Then
            For count = 0 To UBound(rowParticleName)
                If particleNameByRow = 2 Then
                    rowParticleName(count) = "belt_ptc_" & (count + 1).ToString("D" & (UBound(rowParticleName) + 1).ToString.Length)
                ElseIf particleNameByRow = 1 Then
                    rowParticleName(count) = "belt_ptc_" & (count Mod 2 + 1).ToString
                Else
                    rowParticleName(count) = "belt_ptc"
                End If
            Next
        Else
            rowParticleName(createRowAsRope - 1) = "rope_ptc"
        End If
    End Sub

    ''' <summary>
    ''' Computes header figures: coordinate bounds, min and max edge length per direction, and
    ''' summed length-edge lengths along the first, last, middle and rope rows, each edge counting
    ''' for the row of its start node. -1 marks min and max as unset until the first edge.
    ''' </summary>
    Private Sub Info()
        Dim count As Long

        infoXmax = nd(0).pos.X
        infoYmax = nd(0).pos.Y
        infoZmax = nd(0).pos.Z
        infoXmin = nd(0).pos.X
        infoYmin = nd(0).pos.Y
        infoZmin = nd(0).pos.Z

        infoMaxDehnungDir1 = -1
        infoMinDehnungDir1 = -1
        infoMaxDehnungDir2 = -1
        infoMinDehnungDir2 = -1

        infoLenEdge1 = 0
        infoLenEdge2 = 0
        infoLenMiddle = 0
        infoLenRope = 0

        ' With R rows and N nodes there are N/R columns and (R-1)·N/R width bonds; the remaining
        ' length bonds equal N only when every node has an outgoing length bond. Example: 3 rows
        ' of 10 columns have 20 width bonds; endless gives 30 length bonds (total 50, 50 - 20 = 30
        ' = N), open gives 27.
        If UBound(nd) + 1 = infoBondsGesamt - (UBound(rowParticleName) * ((UBound(nd) + 1) / (UBound(rowParticleName) + 1))) Then
            infoEndless = True
        Else
            infoEndless = False
        End If

        Dim length As Double
        Dim middleRow As Integer
        Dim secondMiddleRow As Integer

        ' With an odd row count the single middle row is middleRow; 5 rows give row 2, and
        ' secondMiddleRow = -1 matches no row. With an even count two rows are summed, and the sum is
        ' halved at the end.
        If (UBound(rowParticleName) + 1) Mod 2 > 0 Then
            middleRow = Math.Round(UBound(rowParticleName) / 2)
            secondMiddleRow = -1
        Else
            ' Even row count: 4 rows give middle rows 1 and 2, whose summed lengths are halved
            ' below.
            middleRow = UBound(rowParticleName) \ 2
            secondMiddleRow = middleRow + 1
        End If

        For count = 0 To UBound(pp)
            length = PointPairLength(count)
            If pp(count).direction = 1 Then
                If length > infoMaxDehnungDir1 Or infoMaxDehnungDir1 = -1 Then
                    infoMaxDehnungDir1 = length
                End If
                If length < infoMinDehnungDir1 Or infoMinDehnungDir1 = -1 Then
                    infoMinDehnungDir1 = length
                End If

                If nd(pp(count).p1id).row = 0 Then
                    infoLenEdge1 += length
                ElseIf nd(pp(count).p1id).row = UBound(rowParticleName) Then
                    infoLenEdge2 += length
                End If

                'Mache alle Punkte die sich in der Mitte aufhalten
                If nd(pp(count).p1id).row = middleRow Then
                    infoLenMiddle += length
                ElseIf nd(pp(count).p1id).row = secondMiddleRow Then
                    infoLenMiddle += length
                End If

                If nd(pp(count).p1id).row = createRowAsRope - 1 Then
                    infoLenRope += length
                End If

            ElseIf pp(count).direction = 2 Then
                If length > infoMaxDehnungDir2 Or infoMaxDehnungDir2 = -1 Then
                    infoMaxDehnungDir2 = length
                End If
                If length < infoMinDehnungDir2 Or infoMinDehnungDir2 = -1 Then
                    infoMinDehnungDir2 = length
                End If
            End If
        Next
        If secondMiddleRow <> -1 Then
            infoLenMiddle /= 2
        End If


        ' Min and max both start from node 0, so a coordinate cannot be above the max and below
        ' the min at once, and the ElseIf misses nothing.
        For count = 0 To UBound(nd)
            If nd(count).pos.X > infoXmax Then
                infoXmax = nd(count).pos.X
            ElseIf nd(count).pos.X < infoXmin Then
                infoXmin = nd(count).pos.X
            End If
            If nd(count).pos.Y > infoYmax Then
                infoYmax = nd(count).pos.Y
            ElseIf nd(count).pos.Y < infoYmin Then
                infoYmin = nd(count).pos.Y
            End If
            If nd(count).pos.Z > infoZmax Then
                infoZmax = nd(count).pos.Z
            ElseIf nd(count).pos.Z < infoZmin Then
                infoZmin = nd(count).pos.Z
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saves the current settings under the current user's registry key for this program, then
    ''' writes the output file: a settings block of comment lines repeating the registry values, a
    ''' conversion summary, one particle line per node in id order, and one bonding line per bond in
    ''' id order, length bonds first. Rows with an empty name are left out of both lists.
    ''' </summary>
    Private Sub WriteToFile()
        ' Declared without a type, so the file object is late-bound and its methods are resolved
        ' at run time.
        Dim demswrite
        Dim pcount2 As Long
        Dim pVector As Vector3
        Dim pVector2 As Vector3
        Dim pquat As Quaternion
        Dim pquat2 As Quaternion

        ' Registry failures are ignored so the export still runs; error handling is restored
        ' before the file is opened, so file errors are raised.
        On Error Resume Next
        My.Computer.Registry.CurrentUser.CreateSubKey("Software\Branedex\BeltConverter")
        If Me.unitConvert = 1 Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "stlFileUnits", "m")
        ElseIf Me.unitConvert = 1000 Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "stlFileUnits", "mm")
        End If
        If Me.switchDir = False Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "switchLengthWidth", "0")
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "switchLengthWidth", "1")
        End If
        If Me.createRowAsRope = 0 Then
            ' Only the mode flag and createRowAsRopeSettings are stored, as 'flag;value'.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "createAsRopeWithNr", "0;" & Me.P(Me.createRowAsRopeSettings))
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "createAsRopeWithNr", "1;" & Me.P(Me.createRowAsRopeSettings))
        End If
        If Me.bondNullInPercent = False Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "elongType", "absolut")
        Else
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "elongType", "relative")
        End If
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "elongAbsLengthWidth", Me.P(laengeBondDir1ForSettings) & ";" & Me.P(laengeBondDir2ForSettings))
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "elongRelLengthWidth", Me.P(mittlereProzentDir1 * 100) & ";" & Me.P(mittlereProzentDir2 * 100))
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "velocity", Me.P(dir1Velocity))
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "startID", Me.P(startID))
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "manPtcAlignment", Main.TextBox_Align_X.Text & ";" & Main.TextBox_Align_Y.Text & ";" & Main.TextBox_Align_Z.Text)
        If Me.particleNameByRow = 0 Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "ptcNamingType", "same")
        ElseIf Me.particleNameByRow = 1 Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "ptcNamingType", "alternating")
        ElseIf Me.particleNameByRow = 2 Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "ptcNamingType", "different")
        End If
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Branedex\BeltConverter", "additionalSettings", "a;" & Me.P(Me.roundReadValues) & ";" & Me.P(Me.roundWriteValues) & ";" & Me.P(Me.roundVektorSumme) & ";" & Main.TextBox_SmallQuatAngles.Text & ";" & Me.P(Me.minQuaternionAbweichung))
        On Error GoTo 0

        ' Scripting.FileSystemObject's OpenTextFile with mode 2 opens for writing and replaces
        ' existing content, and True creates the file if missing.
        demswrite = CreateObject("Scripting.FileSystemObject").OpenTextFile(pfadSave, 2, True)
        demswrite.WriteLine("////////////////////////////////////// BeltConverter SETTINGS //////////////////////////////////////")
        demswrite.WriteLine("")
        If Me.unitConvert = 1 Then
            demswrite.WriteLine("// BC_stlFileUnits='m'")
        ElseIf Me.unitConvert = 1000 Then
            demswrite.WriteLine("// BC_stlFileUnits='mm'")
        End If
        If Me.switchDir = False Then
            demswrite.WriteLine("// BC_switchLengthWidth='0'")
        Else
            demswrite.WriteLine("// BC_switchLengthWidth='1'")
        End If
        If Me.createRowAsRope = 0 Then
            demswrite.WriteLine("// BC_createAsRopeWithNr='0;" & Me.P(Me.createRowAsRopeSettings) & "'")
        Else
            demswrite.WriteLine("// BC_createAsRopeWithNr='1;" & Me.P(Me.createRowAsRopeSettings) & "'")
        End If
        If Me.bondNullInPercent = False Then
            demswrite.WriteLine("// BC_elongType='absolut'")
        Else
            demswrite.WriteLine("// BC_elongType='relative'")
        End If
        demswrite.WriteLine("// BC_elongAbsLengthWidth='" & Me.P(laengeBondDir1ForSettings) & ";" & Me.P(laengeBondDir2ForSettings) & "'")
        demswrite.WriteLine("// BC_elongRelLengthWidth='" & Me.P(mittlereProzentDir1 * 100) & ";" & Me.P(mittlereProzentDir2 * 100) & "'")
        demswrite.WriteLine("// BC_velocity='" & Me.P(dir1Velocity) & "'")
        demswrite.WriteLine("// BC_startID='" & Me.P(startID) & "'")
        demswrite.WriteLine("// BC_manPtcAlignment='" & Main.TextBox_Align_X.Text & ";" & Main.TextBox_Align_Y.Text & ";" & Main.TextBox_Align_Z.Text & "'")
        If Me.particleNameByRow = 0 Then
            demswrite.WriteLine("// BC_ptcNamingType='same'")
        ElseIf Me.particleNameByRow = 1 Then
            demswrite.WriteLine("// BC_ptcNamingType='alternating'")
        ElseIf Me.particleNameByRow = 2 Then
            demswrite.WriteLine("// BC_ptcNamingType='different'")
        End If
        demswrite.WriteLine("// BC_additionalSettings='a;" & Me.P(Me.roundReadValues) & ";" & Me.P(Me.roundWriteValues) & ";" & Me.P(Me.roundVektorSumme) & ";" & Main.TextBox_SmallQuatAngles.Text & ";" & Me.P(Me.minQuaternionAbweichung) & "'")
        demswrite.WriteLine("")
        demswrite.WriteLine("////////////////////////////////// BeltConverter CONVERSION INFO ///////////////////////////////////")
        demswrite.WriteLine("")
        demswrite.WriteLine("// BELTCONVERTER - by BRANEDEX - " & Main.versionname & " - " & Main.builddate)
        demswrite.WriteLine("")
        ' Keeps the part of the input path after its last '/'.
        demswrite.WriteLine("// Filename:             " & Right(pfadOpen, Len(pfadOpen) - InStrRev(pfadOpen, "/")))
        demswrite.WriteLine("// Conversion date:      " & DateTime.Now.ToString)
        demswrite.WriteLine("")
        If createRowAsRope = 0 Then
            demswrite.WriteLine("// Belt is endless:     " & infoEndless)
            demswrite.WriteLine("")
            demswrite.WriteLine("// Particles - sum:     " & UBound(nd) + 1)
            ' Particles along the length are the columns, N divided by the row count; width bonds
            ' are rows minus one per column, and the rest are length bonds.
            demswrite.WriteLine("// Particles - length:  " & (UBound(nd) + 1) / (UBound(rowParticleName) + 1))
            demswrite.WriteLine("// Particles - width:   " & UBound(rowParticleName) + 1)
            demswrite.WriteLine("")
            demswrite.WriteLine("// Bondings - sum:      " & infoBondsGesamt)
            demswrite.WriteLine("// Bondings - length:   " & infoBondsGesamt - (UBound(rowParticleName) * ((UBound(nd) + 1) / (UBound(rowParticleName) + 1))))
            demswrite.WriteLine("// Bondings - width:    " & UBound(rowParticleName) * ((UBound(nd) + 1) / (UBound(rowParticleName) + 1)))
            demswrite.WriteLine("")
            demswrite.WriteLine("// Bond-length - avg:   " & Me.P(infoMittlereDehnungDir1))
            demswrite.WriteLine("// Bond-length - max:   " & Me.P(infoMaxDehnungDir1))
            demswrite.WriteLine("// Bond-length - min:   " & Me.P(infoMinDehnungDir1))
            demswrite.WriteLine("// Bond-width  - avg:   " & Me.P(infoMittlereDehnungDir2))
            demswrite.WriteLine("// Bond-width  - max:   " & Me.P(infoMaxDehnungDir2))
            demswrite.WriteLine("// Bond-width  - min:   " & Me.P(infoMinDehnungDir2))
            demswrite.WriteLine("")
            demswrite.WriteLine("// Length - edge 1:     " & Me.P(infoLenEdge1))
            demswrite.WriteLine("// Length - edge 2:     " & Me.P(infoLenEdge2))
            demswrite.WriteLine("// Length - middle:     " & Me.P(infoLenMiddle))
            demswrite.WriteLine("")
            demswrite.WriteLine("// Dim.-X - min / max:   " & Me.P(infoXmin) & " / " & Me.P(infoXmax))
            demswrite.WriteLine("// Dim.-Y - min / max:   " & Me.P(infoYmin) & " / " & Me.P(infoYmax))
            demswrite.WriteLine("// Dim.-Z - min / max:   " & Me.P(infoZmin) & " / " & Me.P(infoZmax))
            demswrite.WriteLine("")
            demswrite.WriteLine("// First ID:             " & startID)
            ' Ids run from startID to startID + N - 1.
            demswrite.WriteLine("// Last ID:              " & startID + UBound(ndIDList))
        Else
            demswrite.WriteLine("// Rope is endless:      " & infoEndless)
            demswrite.WriteLine("")
            ' In rope mode one row is written, so particles and bonds are the belt figures divided
            ' by the row count and the last id is startID + columns - 1.
            demswrite.WriteLine("// Particles:            " & (UBound(nd) + 1) / (UBound(rowParticleName) + 1))
            demswrite.WriteLine("// Bondings:             " & (infoBondsGesamt - (UBound(rowParticleName) * ((UBound(nd) + 1) / (UBound(rowParticleName) + 1)))) / (UBound(rowParticleName) + 1))
            demswrite.WriteLine("")
            demswrite.WriteLine("// Bond-length - avg:    " & Me.P(infoMittlereDehnungDir1))
            demswrite.WriteLine("// Bond-length - max:    " & Me.P(infoMaxDehnungDir1))
            demswrite.WriteLine("// Bond-length - min:    " & Me.P(infoMinDehnungDir1))
            demswrite.WriteLine("")
            demswrite.WriteLine("// Length - rope:        " & Me.P(infoLenRope))
            demswrite.WriteLine("")
            demswrite.WriteLine("// Dim.-X - min / max:   " & Me.P(infoXmin) & " / " & Me.P(infoXmax))
            demswrite.WriteLine("// Dim.-Y - min / max:   " & Me.P(infoYmin) & " / " & Me.P(infoYmax))
            demswrite.WriteLine("// Dim.-Z - min / max:   " & Me.P(infoZmin) & " / " & Me.P(infoZmax))
            demswrite.WriteLine("")
            demswrite.WriteLine("// First ID:             " & startID)
            demswrite.WriteLine("// Last ID:              " & startID + ((UBound(ndIDList) + 1) / (UBound(rowParticleName) + 1)) - 1)
        End If
        demswrite.WriteLine("")
        demswrite.WriteLine("////////////////////////////////// BeltConverter CONVERSION DATA ///////////////////////////////////")
        demswrite.WriteLine("")

        Dim ndIDListEinzel As Long
        Dim ndSortedID As Long
        Dim thisVector As Vector3

        For pcount2 = 0 To UBound(ndIDList)
            ndIDListEinzel = ndIDList(pcount2)
            ' Rows without a name are skipped.
            If Me.rowParticleName(nd(ndIDListEinzel).row) <> "" Then

                If Me.rowParticleName(nd(ndIDListEinzel).row) = "rope_ptc" Then
                    ' Rope particles get consecutive ids: with R rows, column c's node in row k
                    ' has id c·R + k, so subtracting k = createRowAsRope - 1 and dividing by R
                    ' gives c. Example: 3 rows and rope row 2 turn ids 1, 4, 7 into 0, 1, 2 plus
                    ' startID.
                    ndSortedID = (nd(ndIDListEinzel).id - (createRowAsRope - 1)) / (UBound(rowParticleName) + 1) + startID
                Else
                    ndSortedID = nd(ndIDListEinzel).id + startID
                End If

                ' The translational velocity points along the node's length direction, scaled by
                ' dir1Velocity.
                thisVector = SkalarMalV(dir1Velocity, nd(ndIDListEinzel).orientationVektor1)

                ' Positions are divided by unitConvert: 1500 with unitConvert 1000 is written as
                ' 1.5.
                demswrite.WriteLine("*manualBondingGeneration, particle='" & Me.rowParticleName(nd(ndIDListEinzel).row) & "', ID(" & ndSortedID & "), position(" & Me.P(nd(ndIDListEinzel).pos.X / Me.unitConvert) & ";" & Me.P(nd(ndIDListEinzel).pos.Y / Me.unitConvert) & ";" & Me.P(nd(ndIDListEinzel).pos.Z / Me.unitConvert) & "), transVelocity(" & Me.P(thisVector.X) & ";" & Me.P(thisVector.Y) & ";" & Me.P(thisVector.Z) & "), rotVelocity(0;0;0), quaternion(" & Me.P(nd(ndIDListEinzel).orientationQuaternion.X) & ";" & Me.P(nd(ndIDListEinzel).orientationQuaternion.Y) & ";" & Me.P(nd(ndIDListEinzel).orientationQuaternion.Z) & ";" & Me.P(nd(ndIDListEinzel).orientationQuaternion.W) & ")")
            End If
        Next

        demswrite.WriteLine("// X-Bondings")

        Dim ppIDListEinzel As Long
        Dim ppSortedID1 As Long
        Dim ppSortedID2 As Long

        For pcount2 = 0 To UBound(ppIDList)
            ppIDListEinzel = ppIDList(pcount2)
            ' A bond is written only when both its nodes lie in named rows; in rope mode that is
            ' the rope row alone, so only its length bonds are written.
            If Me.rowParticleName(nd(pp(ppIDListEinzel).p1id).row) <> "" And Me.rowParticleName(nd(pp(ppIDListEinzel).p2id).row) <> "" Then

                If Me.rowParticleName(nd(pp(ppIDListEinzel).p1id).row) = "rope_ptc" And Me.rowParticleName(nd(pp(ppIDListEinzel).p2id).row) = "rope_ptc" Then
                    ppSortedID1 = (nd(pp(ppIDListEinzel).p1id).id - (createRowAsRope - 1)) / (UBound(rowParticleName) + 1) + startID
                    ppSortedID2 = (nd(pp(ppIDListEinzel).p2id).id - (createRowAsRope - 1)) / (UBound(rowParticleName) + 1) + startID
                Else
                    ppSortedID1 = nd(pp(ppIDListEinzel).p1id).id + startID
                    ppSortedID2 = nd(pp(ppIDListEinzel).p2id).id + startID
                End If

                If pp(ppIDListEinzel).direction = 1 Or pp(ppIDListEinzel).direction = 2 Then
                    ' ppIDList holds length bonds first, so the Y marker appears once, before bond
                    ' id beginQuerBondsID.
                    If pcount2 = beginQuerBondsID Then
                        demswrite.WriteLine("// Y-Bondings")
                    End If

                    ' positionA0 is node A's own position; positionB0 is not node B's position but
                    ' A's position plus the configured bond length along A's frame axis for this
                    ' direction.
                    pVector.X = nd(pp(ppIDListEinzel).p1id).pos.X
                    pVector.Y = nd(pp(ppIDListEinzel).p1id).pos.Y
                    pVector.Z = nd(pp(ppIDListEinzel).p1id).pos.Z

                    If pp(ppIDListEinzel).direction = 1 Then
                        pVector2 = VektorPlusVektor(pVector, SkalarMalV(Me.laengeBondDir1, nd(pp(ppIDListEinzel).p1id).orientationVektor1))
                    ElseIf pp(ppIDListEinzel).direction = 2 Then
                        pVector2 = VektorPlusVektor(pVector, SkalarMalV(Me.laengeBondDir2, nd(pp(ppIDListEinzel).p1id).orientationVektor2))
                    End If

                    pquat = nd(pp(ppIDListEinzel).p1id).orientationQuaternion

                    ' quaternionB0 is A's quaternion when isSmallQuaternion accepts it against
                    ' B's; otherwise a -2 pi turn about A's vector part is concatenated, and if
                    ' the check still fails the program ends.
                    If Me.isSmallQuaternion(nd(pp(ppIDListEinzel).p2id).orientationQuaternion, pquat) Then
                        pquat2 = pquat
                    Else
                        pquat2 = Quaternion.Concatenate(pquat, Quaternion.CreateFromAxisAngle(New Vector3(pquat.X, pquat.Y, pquat.Z), -2 * Math.PI))
                        If Not Me.isSmallQuaternion(nd(pp(ppIDListEinzel).p2id).orientationQuaternion, pquat2) Then
                            pquat2 = Quaternion.Concatenate(pquat, Quaternion.CreateFromAxisAngle(New Vector3(pquat.X, pquat.Y, pquat.Z), -2 * Math.PI))
                            If Not Me.isSmallQuaternion(nd(pp(ppIDListEinzel).p2id).orientationQuaternion, pquat2) Then
                                MsgBox("360 Grad-Drehung bei Quaternionen-Position-B0-Berechnung fehlgeschlagen...")
                                End
                            End If
                        End If
                    End If

                End If

                demswrite.WriteLine("*addBonding, IDA(" & ppSortedID1 & "), IDB(" & ppSortedID2 & "), positionA0(" & Me.P(pVector.X / Me.unitConvert) & ";" & Me.P(pVector.Y / Me.unitConvert) & ";" & Me.P(pVector.Z / Me.unitConvert) & "), positionB0(" & Me.P(pVector2.X / Me.unitConvert) & ";" & Me.P(pVector2.Y / Me.unitConvert) & ";" & Me.P(pVector2.Z / Me.unitConvert) & "), quaternionA0(" & Me.P(pquat.X) & ";" & Me.P(pquat.Y) & ";" & Me.P(pquat.Z) & ";" & Me.P(pquat.W) & "), quaternionB0(" & Me.P(pquat2.X) & ";" & Me.P(pquat2.Y) & ";" & Me.P(pquat2.Z) & ";" & Me.P(pquat2.W) & ")")

            End If
        Next

        demswrite.WriteLine("")
        demswrite.WriteLine("//////////////////////////////////////// BeltConverter END /////////////////////////////////////////")
        demswrite.WriteLine("")
        demswrite.close()
    End Sub

    ''' <summary>
    ''' 2·acos(w) of the relative rotation is below pi exactly when w is positive: w = 0.5 gives
    ''' 2pi/3 (True) and w = -0.5 gives 4pi/3 (False). Otherwise the pair still counts as small when
    ''' q1's vector part is below minQuaternionAbweichung on all three axes.
    ''' </summary>
    Private Function isSmallQuaternion(q1 As Quaternion, q2 As Quaternion) As Boolean
        Dim qDifference = Quaternion.Normalize(Quaternion.Multiply(Quaternion.Inverse(q1), q2))

        If Math.Abs(2 * Math.Acos(qDifference.W)) < Math.PI Then
            isSmallQuaternion = True
        ElseIf Math.Abs(q1.X) < minQuaternionAbweichung And Math.Abs(q1.Y) < minQuaternionAbweichung And Math.Abs(q1.Z) < minQuaternionAbweichung Then
            isSmallQuaternion = True
        Else
            isSmallQuaternion = False
        End If
    End Function

    ''' <summary>
    ''' Converts a quaternion to heading, attitude and bank in radians, returned as X, Y and Z;
    ''' unit, the squared norm, lets non-normalised input work. When test passes ±0.499 of unit the
    ''' attitude is taken as ±pi/2, heading comes from atan2(x, w) alone and bank is 0.
    ''' </summary>
    Private Function quaternionToEuler(q1 As Quaternion) As Vector3
        Dim sqw As Double = q1.W * q1.W
        Dim sqx As Double = q1.X * q1.X
        Dim sqy As Double = q1.Y * q1.Y
        Dim sqz As Double = q1.Z * q1.Z
        Dim unit As Double = sqx + sqy + sqz + sqw 'if normalised is one, otherwise is correction factor
        Dim test As Double = q1.X * q1.Y + q1.Z * q1.W
        Dim heading As Double
        Dim attitude As Double
        Dim bank As Double

        If test > 0.499 * unit Then 'singularity at north pole
            heading = 2 * Math.Atan2(q1.X, q1.W)
            attitude = Math.PI / 2
            bank = 0
        Else
            If test < -0.499 * unit Then 'singularity at south pole
                heading = -2 * Math.Atan2(q1.X, q1.W)
                attitude = -Math.PI / 2
                bank = 0
            Else
                heading = Math.Atan2(2 * q1.Y * q1.W - 2 * q1.X * q1.Z, sqx - sqy - sqz + sqw)
                attitude = Math.Asin(2 * test / unit)
                bank = Math.Atan2(2 * q1.X * q1.W - 2 * q1.Y * q1.Z, -sqx + sqy - sqz + sqw)
            End If
        End If

        quaternionToEuler.X = heading
        quaternionToEuler.Y = attitude
        quaternionToEuler.Z = bank
    End Function

    ''' <summary>
    ''' Rounds to roundWriteValues places and converts to Decimal, whose ToString never uses
    ''' exponent notation, then replaces a comma decimal separator from the current culture by a
    ''' dot. Example with 3 places: 1234.56789 is written as 1234.568. A result of '-0' is written
    ''' as '0'.
    ''' </summary>
    Private Function P(D As Double) As String
        P = Replace(CDec(Math.Round(D, roundWriteValues)).ToString(), ",", ".")
        If P = "-0" Then P = "0"
    End Function

    ''' <summary>
    ''' Quadrant-aware arctangent of y/x: for x &lt; 0 pi is added toward y's sign, and y = 0 then
    ''' gives pi. Example: x = -1, y = 1 gives -pi/4 + pi = 3pi/4; x = 0 gives ±pi/2, or 0 when y is
    ''' 0.
    ''' </summary>
    Function ArcTan2(x As Double, y As Double) As Double
        If x > 0 Then
            ArcTan2 = Math.Atan(y / x)
        ElseIf x < 0 Then
            ArcTan2 = Math.Atan(y / x) + Math.PI * Math.Sign(y)
            If y = 0.0 Then ArcTan2 = ArcTan2 + Math.PI
        Else
            ArcTan2 = (0.5 * Math.PI) * Math.Sign(y)
        End If
    End Function

    ''' <summary>
    ''' Radians to degrees: pi gives 180.
    ''' </summary>
    Private Function RadToDegree(x As Double)
        RadToDegree = x * 180 / Math.PI
    End Function

    ''' <summary>
    ''' Unit vector along v; a zero vector gives NaN components, since 1/0 is infinity and infinity
    ''' times 0 is NaN.
    ''' </summary>
    Private Function NormV(v As Vector3) As Vector3
        NormV = SkalarMalV(1 / AbsV(v), v)
    End Function

    Private Function VMinusV(v1 As Vector3, v2 As Vector3) As Vector3
        VMinusV.X = v1.X - v2.X
        VMinusV.Y = v1.Y - v2.Y
        VMinusV.Z = v1.Z - v2.Z
    End Function

    Private Function VMalV(v1 As Vector3, v2 As Vector3) As Double
        VMalV = v1.X * v2.X + v1.Y * v2.Y + v1.Z * v2.Z
    End Function

    ''' <summary>
    ''' Squared length, without the square root.
    ''' </summary>
    Private Function AbsVsq(v As Vector3) As Double
        AbsVsq = v.X * v.X + v.Y * v.Y + v.Z * v.Z
    End Function

    Private Function AbsV(v As Vector3) As Double
        AbsV = Math.Sqrt(v.X * v.X + v.Y * v.Y + v.Z * v.Z)
    End Function

    Private Function SkalarMalV(s As Double, v As Vector3) As Vector3
        SkalarMalV.X = s * v.X
        SkalarMalV.Y = s * v.Y
        SkalarMalV.Z = s * v.Z
    End Function

    ''' <summary>
    ''' Angle in radians between two vectors; Arccos clamps the cosine so rounding just past ±1
    ''' gives 0 or pi instead of NaN.
    ''' </summary>
    Private Function WinkelZwischenVektoren(v1 As Vector3, v2 As Vector3) As Double
        WinkelZwischenVektoren = Arccos(VMalV(v1, v2) / (AbsV(v1) * AbsV(v2)))
    End Function

    ''' <summary>
    ''' Projects v2 onto v1 and reports True when the projection points the same way as v1, each
    ''' unit-vector component within 0.01. An opposite projection differs in sign and gives False;
    ''' perpendicular vectors give a zero projection whose normalised components are NaN, which also
    ''' gives False.
    ''' </summary>
    Private Function VektorenOnSameSide(v1 As Vector3, v2 As Vector3) As Boolean
        Dim vs, vu, vt As Vector3
        vs = SkalarMalV(VMalV(v1, v2) / AbsVsq(v1), v1)
        vu = Vector3.Normalize(vs)
        vt = Vector3.Normalize(v1)
        If vt.X <= vu.X + 0.01 And vt.X >= vu.X - 0.01 And vt.Y <= vu.Y + 0.01 And vt.Y >= vu.Y - 0.01 And vt.Z <= vu.Z + 0.01 And vt.Z >= vu.Z - 0.01 Then
            VektorenOnSameSide = True
        Else
            VektorenOnSameSide = False
        End If
    End Function

    ''' <summary>
    ''' Acos with its input clamped to the range -1 to 1.
    ''' </summary>
    Private Function Arccos(x As Double)
        If x >= 1 Then
            Arccos = 0
        ElseIf x <= -1 Then
            Arccos = Math.PI
        Else
            Arccos = Math.Acos(x)
        End If
    End Function

    ''' <summary>
    ''' Euclidean length, returned as an Object holding a Double because no return type is declared.
    ''' </summary>
    Private Function LaengeVektor(v As Vector3)
        LaengeVektor = Math.Sqrt(v.X * v.X + v.Y * v.Y + v.Z * v.Z)
    End Function

    ''' <summary>
    ''' Difference of two nodes' positions, v1 minus v2, the vector from v2 to v1.
    ''' </summary>
    Private Function VektorMinusVektor(v1 As Node, v2 As Node) As Vector3
        VektorMinusVektor.X = (v1.pos.X - v2.pos.X)
        VektorMinusVektor.Y = (v1.pos.Y - v2.pos.Y)
        VektorMinusVektor.Z = (v1.pos.Z - v2.pos.Z)
    End Function

    Private Function VektorPlusVektor(v1 As Vector3, v2 As Vector3) As Vector3
        VektorPlusVektor.X = (v1.X + v2.X)
        VektorPlusVektor.Y = (v1.Y + v2.Y)
        VektorPlusVektor.Z = (v1.Z + v2.Z)
    End Function

    ''' <summary>
    ''' Cross product v1 × v2; with v1 = X and v2 = Y it gives Z.
    ''' </summary>
    Private Function VektorKreuzVektor(v1 As Vector3, v2 As Vector3) As Vector3
        VektorKreuzVektor.X = v1.Y * v2.Z - v1.Z * v2.Y
        VektorKreuzVektor.Y = v1.Z * v2.X - v1.X * v2.Z
        VektorKreuzVektor.Z = v1.X * v2.Y - v1.Y * v2.X
    End Function

    ''' <summary>
    ''' Distance between an edge's two nodes, whatever the edge's stored direction.
    ''' </summary>
    Private Function PointPairLength(ppid As Long)
        Dim x As Double = nd(pp(ppid).p1id).pos.X - nd(pp(ppid).p2id).pos.X
        Dim y As Double = nd(pp(ppid).p1id).pos.Y - nd(pp(ppid).p2id).pos.Y
        Dim z As Double = nd(pp(ppid).p1id).pos.Z - nd(pp(ppid).p2id).pos.Z

        PointPairLength = Math.Sqrt(x * x + y * y + z * z)
    End Function
End Class
