Imports System.IO
Imports System.Globalization

Module Module1

    ''' <summary>
    ''' Invariant culture is used for every number parse, so a decimal point is read the same way on
    ''' any machine; "2.5" always parses as two and a half.
    ''' </summary>
    Dim cult As CultureInfo = CultureInfo.InvariantCulture

    Sub Main(ByVal args As String())
        ' The working folder comes from the first command-line argument, and only its top-level
        ' files are examined.
        Dim workingDir As String = args(0)

        ' Iterate all files
        Dim files As String() = Directory.GetFiles(workingDir + "\", "*.*")
        ' Only a .dat file whose name matches the folder stem is corrected; any other file is left
        ' untouched and gets no output.
        For Each filename As String In files
            ' if file is .dat...
            If filename.ToLower.EndsWith(".dat") Then
                ' And have some name that matches the parent folder name...
                Dim thisFileName As String = Path.GetFileNameWithoutExtension(filename).ToLower
                Dim thisDir As String = New DirectoryInfo(workingDir).Name.ToLower
                ' The expected file name is the folder name without its last four characters. For
                ' a folder named Frame_001 the stem is "frame", so Frame.dat is corrected and
                ' Frame.in is written. A folder name shorter than four characters makes Remove
                ' throw.
                Dim thisDirApart As String = thisDir.Remove(thisDir.Length - 4)
                ' Both names were lowercased first, so the match ignores letter case.
                If String.Compare(thisFileName, thisDirApart) = 0 Then
                    ' Then, the file is main structural file. Correct it
                    CorrectFile(filename)
                End If
            End If

            ' On Error Resume Next
        Next

    End Sub

    ''' <summary>
    ''' Reads the whole .dat file and builds the corrected lines in newFil during one forward pass,
    ''' with an index that the block handlers advance by hand. A second pass over those lines then
    ''' rewrites NNODE, the NODES block and HYDROST. The result is written with an .in extension
    ''' beside the input, replacing any file of that name. A short or malformed line makes a parse
    ''' or an index throw, and then nothing is written.
    ''' </summary>
    Private Sub CorrectFile(ByVal origFile As String)

        ' Read all lines of the file
        Dim allLines() As String = IO.File.ReadAllLines(origFile)

        ' Lines of the new file to write
        Dim newFil As New List(Of String)

        ' Lines to process again when writing the NODES section
        Dim nodFile As New List(Of String)

        ' Counts read from header lines. Each block reads a fixed number of lines from counts set
        ' earlier in the file, so a count still at zero makes its dependent loop read nothing.
        Dim numLoad As Integer, numBeams As Integer, numBeamDefs As Integer, numShells As Integer,
            numShellDefs As Integer, numTrusses As Integer, numTrussDefs As Integer, numNodes As Integer,
            numDims As Integer, numWaterTables As Integer, numHydros As Integer

        ' How to store values founded in ELEMENTS section
        Dim beamDefs As New List(Of String)
        ' Beams in output order: position k holds the beam renumbered k+1, with node1 and node3 as
        ' they stand after any swap. Trapezoidal loads read their end nodes from here.
        Dim beams As New List(Of BeamElement)
        ' Distinct shell section-name lines in first-seen order; a shell's section number is its
        ' 1-based position here.
        Dim shellDefs As New List(Of String)
        ' Distinct truss sections, compared through Equals and numbered by their 1-based position.
        Dim trussSections As New List(Of TrussSection)
        ' Original element numbers in output order, so FindIndex + 1 maps an input number to its
        ' new number. Beams read as 10, 20, 30 become 1, 2, 3, and a load on element 20 is written
        ' for element 2; an unknown number maps to 0.
        Dim beamNumbers As New List(Of Integer)
        Dim shellNumbers As New List(Of Integer)
        Dim trussNumbers As New List(Of Integer)
        ' All nodes: the original ones first in file order, then each fourth node created for a 3D
        ' beam. Node numbers in element lines are used as 1-based positions in this list.
        Dim nodes As New List(Of Node)
        ' Local axes sets in file order, addressed by a beam's 1-based localAxesNumber.
        Dim localAxes As New List(Of LocalAxes)

        Dim trapLoads As New Dictionary(Of Integer, TrapLoad)
        Dim shellTrapLoads As New Dictionary(Of Integer, TrapLoad)
        Dim waterTablesFunctions As New List(Of HydroFunction)
        ' Maps each new beam number to its water table function; Dictionary.Add throws if two
        ' entries name the same beam.
        Dim waterTablesHydros As New Dictionary(Of Integer, HydroFunction)

        ' Original numbers of 3D beams whose node1 and node3 were swapped. Relaxations and
        ' trapezoidal loads on these beams are reversed, so they still apply to the same physical
        ' ends.
        Dim rev_beams As New List(Of Integer)

        ' Iterate
        For i As Integer = 0 To allLines.Length - 1

            ' The first Case whose substring test is true wins, and the tests are case-sensitive.
            ' Block handlers move i forward themselves, so lines inside a block are never
            ' dispatched again; the loop's own increment then steps past the last line a handler
            ' consumed.
            Select Case True

                Case allLines(i).Contains("NNODE")
                    Dim vals As String() = SplitArg(allLines(i))
                    ' The node count sets how many lines the NODES block holds. The header is
                    ' copied here and rewritten in the second pass with the final total.
                    numNodes = Integer.Parse(vals(1), cult)
                    newFil.Add(allLines(i))

                Case allLines(i).Contains("NDIM")
                    Dim vals As String() = SplitArg(allLines(i))
                    numDims = Integer.Parse(vals(1), cult)
                    newFil.Add(allLines(i))

                Case allLines(i).Contains("NLOAD")
                    Dim vals As String() = SplitArg(allLines(i))
                    numLoad = Integer.Parse(vals(1), cult)
                    newFil.Add(allLines(i))

                Case allLines(i).Contains("HYDROST")
                    Dim vals As String() = SplitArg(allLines(i))
                    ' The number of WATERTABLE entries to read. The copied line is rewritten later
                    ' with the number of distinct functions.
                    numHydros = Integer.Parse(vals(1), cult)
                    newFil.Add(allLines(i))

                Case allLines(i).Contains("ELEMENTS")
                    ' Copies the whole ELEMENTS block, including END_ELEM, while reading per-type
                    ' counts: token 1 is the element count and token 2 the definition count. Both
                    ' are parsed as Double and rounded with CInt, so "3.0" gives 3.
                    While Not allLines(i).Contains("END_ELEM")

                        If allLines(i).Contains("BEAM") Then
                            Dim vals As String() = SplitArg(allLines(i))
                            numBeams = CInt(Double.Parse(vals(1), cult))
                            numBeamDefs = CInt(Double.Parse(vals(2), cult))
                        End If
                        If allLines(i).Contains("SHELL") Then
                            Dim vals As String() = SplitArg(allLines(i))
                            numShells = CInt(Double.Parse(vals(1), cult))
                            numShellDefs = CInt(Double.Parse(vals(2), cult))
                        End If
                        If allLines(i).Contains("TRUSS") Then
                            Dim vals As String() = SplitArg(allLines(i))
                            numTrusses = CInt(Double.Parse(vals(1), cult))
                            numTrussDefs = CInt(Double.Parse(vals(2), cult))
                        End If
                        newFil.Add(allLines(i))

                        i += 1
                    End While
                    newFil.Add(allLines(i))

                ' Node lines are consumed here but not copied, because the second pass regenerates
                ' this block from nodes. Coordinates start at token 2; in 2D only two are read and
                ' z is 0.
                Case allLines(i).Contains("NODES")
                    newFil.Add(allLines(i))
                    For j As Integer = 0 To numNodes - 1
                        i += 1
                        Dim vals As String() = SplitArg(allLines(i))
                        Dim nod As Node
                        If numDims = 2 Then
                            nod = New Node(Double.Parse(vals(2), cult), Double.Parse(vals(3), cult), 0)
                        Else
                            nod = New Node(Double.Parse(vals(2), cult), Double.Parse(vals(3), cult), Double.Parse(vals(4), cult))
                        End If
                        nodes.Add(nod)
                    Next

                ' Each beam contributes a section-name line, a line with a count n, and n
                ' transformation lines. Only the first occurrence of each section-name line is
                ' written, with its transformation lines and END_TRANS in place of the count line;
                ' repeats are skipped whole. Beams with sections A, B, A give two blocks, A then
                ' B, and beamDefs becomes A, B.
                Case allLines(i).Contains("NODOFBEAM")

                    newFil.Add(allLines(i))
                    ' Iterate beams defs. Create and store new NODOFBEAM definitions for each beam
                    For j = 0 To numBeams - 1
                        Dim newDef As Boolean = True

                        ' Secnames (second line)
                        i += 1
                        Dim str As String = allLines(i)

                        ' Check if sec has already been added

                        If beamDefs.Contains(str) Then
                            ' This element definition has already been added
                            newDef = False
                        Else
                            ' Store element definition
                            beamDefs.Add(allLines(i))
                        End If

                        If newDef Then newFil.Add(allLines(i))

                        ' nodes trans
                        i += 1
                        Dim trsncnt As Integer = Integer.Parse(allLines(i), cult)
                        For k = 0 To trsncnt - 1
                            i += 1
                            If newDef Then newFil.Add(allLines(i))
                        Next
                        If newDef Then newFil.Add("END_TRANS")
                    Next

                    ' Steps onto the line after the last definition, where the optional blocks
                    ' begin.
                    i += 1
                    ' Local axes
                    If allLines(i).Contains("BEGIN_LOCAL_AXES") Then
                        i += 1
                        ' Each local axes entry spans five lines: a node line, a reference line,
                        ' then the x, y and z vectors, each with three components in tokens 1 to
                        ' 3. The axes are appended in entry order.
                        While Not allLines(i).Contains("END_LOCAL_AXES")
                            ' Node
                            Dim vals As String() = SplitArg(allLines(i))
                            ' Reference
                            i += 1
                            vals = SplitArg(allLines(i))
                            Dim reference As New Vector(Double.Parse(vals(1), cult), Double.Parse(vals(2), cult), Double.Parse(vals(3), cult))
                            Dim ax As New LocalAxes
                            ' x
                            i += 1
                            vals = SplitArg(allLines(i))
                            ax.x = New Vector(Double.Parse(vals(1), cult), Double.Parse(vals(2), cult), Double.Parse(vals(3), cult))
                            ' y
                            i += 1
                            vals = SplitArg(allLines(i))
                            ax.y = New Vector(Double.Parse(vals(1), cult), Double.Parse(vals(2), cult), Double.Parse(vals(3), cult))
                            ' z
                            i += 1
                            vals = SplitArg(allLines(i))
                            ax.z = New Vector(Double.Parse(vals(1), cult), Double.Parse(vals(2), cult), Double.Parse(vals(3), cult))
                            ' End while
                            localAxes.Add(ax)
                            i += 1
                        End While
                        ' Steps past END_LOCAL_AXES so the disconnect checks see the next line.
                        i += 1
                    End If

                    ' disconnect beams
                    If allLines(i).Contains("begin_disconnect_beams") Then
                        ' Disconnect blocks, marked in lowercase unlike the other keywords, are
                        ' consumed without being copied.
                        While Not allLines(i).Contains("end_disconnect_beams")
                            ' Currently unused
                            i += 1
                        End While
                        i += 1
                    End If

                    ' disconnect shell
                    If allLines(i).Contains("begin_disconnect_shell") Then
                        While Not allLines(i).Contains("end_disconnect_shell")
                            ' Currently unused
                            i += 1
                        End While
                        i += 1
                    End If

                    ' And iterate number of elements of type beam
                    For j = 0 To numBeams - 1

                        ' The first element line is the current line, with no prior increment.
                        ' Tokens 1 to 4 are the element number and three node numbers. In 2D they
                        ' are followed by the section; in 3D by the local axes number, then the
                        ' section.
                        Dim beam As New BeamElement
                        Dim vals As String() = SplitArg(allLines(i))
                        beam.elemNumber = Integer.Parse(vals(1), cult)
                        beam.node1 = Integer.Parse(vals(2), cult)
                        beam.node2 = Integer.Parse(vals(3), cult)
                        beam.node3 = Integer.Parse(vals(4), cult)
                        ' Check if is VOFIA_2D or VOFIA_3D
                        If numDims = 2 Then
                            ' VOFIA_2D doesn't have local axes number, uses section and has less parameters
                            beam.sectionName = vals(5)

                        Else
                            ' VOFIA_3d have local axes number, make adaptations
                            beam.localAxesNumber = Integer.Parse(vals(5), cult)
                            beam.sectionName = vals(6)

                            ' And add a node if necessary only in VOFIA_3D (anyway, x axis is not orthogonal in VOFIA_2D)
                            ' If there not exists a node founded at elemNode1 + localAxes
                            Dim a As Vector = New Vector(nodes(beam.node1 - 1), nodes(beam.node3 - 1))
                            Dim b As Vector = localAxes(beam.localAxesNumber - 1).x
                            ' Must be defined as a Boolean type, but used as a variable
                            Dim sameDirection As Boolean = False
                            ' node1 and node3 are swapped only when the call returns True and
                            ' leaves sameDirection False.
                            If a.HasTheSameDirectionAs(b, sameDirection) Then
                                ' In fact, need exchange nodes only if a has different direction than b, but need to memo if a & b have the same direction,
                                ' or a different one. Function HasTheSameDirectionAs above does it in variable sameDirection
                                If Not sameDirection Then
                                    ' If vectors a & b, corresponded to local x axis and straight node 1/node3 line
                                    ' doesn't have the same direction, switch node1 and node3
                                    Dim tmpint As Integer = beam.node1
                                    beam.node1 = beam.node3
                                    beam.node3 = tmpint
                                    ' Need re-exchange ipoints on time
                                    rev_beams.Add(beam.elemNumber)
                                End If
                            End If
                            ' The fourth-node candidate is derived from node 2 and the local y
                            ' axis of this beam's axes set.
                            Dim newNode As Node = nodes(beam.node2 - 1).Clone
                            newNode.AddVector(localAxes(beam.localAxesNumber - 1).y)
                            ' Check if node already exists

                            Dim nodeAdded As Boolean = False
                            Dim nodeFound As Integer
                            Dim nodeCount As Integer = 1
                            ' Iterate read nodes. Objects, such structures, are typed as references (so Node1 = Node2 isn't copies the original data;
                            ' just copy the memory location). With this property beware, is possible that code changes Node 1, also changes Node2
                            For Each iternode In nodes
                                ' nodeCount tracks the 1-based position, so a match with the third
                                ' node in the list gives nodeFound = 3.
                                If iternode.Equals(newNode) Then
                                    nodeAdded = True
                                    nodeFound = nodeCount
                                    Exit For
                                Else
                                    nodeCount += 1
                                End If
                            Next

                            ' Research in created New nodes (to improve)
                            If Not nodeAdded Then
                                ' search in added beamsnodes
                                For Each beam2 In beams

                                    Dim elem1Node1 As Node = nodes(beam2.node1 - 1)
                                    Dim elem1Node3 As Node = nodes(beam2.node3 - 1)

                                    Dim elem2Node1 As Node = nodes(beam.node1 - 1)
                                    Dim elem2Node3 As Node = nodes(beam.node3 - 1)

                                    ' Fallback: an earlier beam with the same local axes number
                                    ' lends its node4 when both end nodes of this beam are
                                    ' collinear with that beam's node1 and node3. Collinear beams
                                    ' on one axes set therefore share a single fourth node.
                                    If beam.localAxesNumber = beam2.localAxesNumber And elem2Node1.IsNodeCollinearWith(elem1Node1, elem1Node3) And elem2Node3.IsNodeCollinearWith(elem1Node1, elem1Node3) Then
                                        nodeAdded = True
                                        nodeFound = beam2.node4
                                        Exit For
                                    End If
                                Next
                            End If

                            If Not nodeAdded Then
                                ' If the node hasn't already been added, append it to nodes vector and change number of new nodes
                                nodes.Add(newNode)
                                ' The appended node's number is the new list length, e.g. 12 after
                                ' eleven nodes; NNODE is later rewritten to include it.
                                nodeFound = nodes.Count
                            End If

                            beam.node4 = nodeFound

                        End If

                        ' Create string and append it
                        ' Memo number of element
                        Dim numelem As Integer = Integer.Parse(vals(1), cult)
                        ' The original number is stored at the same position the beam takes in
                        ' beams, keeping the two lists aligned for later lookups.
                        beamNumbers.Add(numelem)

                        ' Find section number and store it
                        Dim sectName As String = beam.sectionName
                        ' Gives the 1-based section index; FindIndex returns -1 for an unknown
                        ' name, which gives 0.
                        Dim secNum As Integer = beamDefs.FindIndex(Function(secname As String) secname = sectName) + 1
                        beam.sectionNumber = secNum
                        beams.Add(beam)

                        ' Write element
                        Dim str As String = "      ELEM   "
                        ' Elements are renumbered from 1 in read order. The line lists node1 to
                        ' node3, node4 only in 3D, and then the section number.
                        str += (j + 1).ToString
                        str += "    " + (beam.node1).ToString
                        str += "    " + (beam.node2).ToString
                        str += "    " + (beam.node3).ToString
                        If numDims = 3 Then str += "    " + (beam.node4).ToString
                        str += "    " + (beam.sectionNumber).ToString
                        ' i advances only between elements, so after the last one it is still on
                        ' the last element line. The outer loop's increment then moves on to the
                        ' following line; advancing after every element would skip one.
                        newFil.Add(str)

                        ' If this is not the last element...
                        If j < numBeams - 1 Then i += 1

                    Next
                    ' if NODOFSHELL
                Case allLines(i).Contains("NODOFSHELL")

                    ' Shell definitions are deduplicated the same way as beam definitions, with
                    ' the count line replaced by END_TRANS.
                    newFil.Add(allLines(i))
                    ' Iterate shell defs. Create and store new NODOFSHELL definitions for each shell
                    For j = 0 To numShells - 1
                        Dim newDef As Boolean = True

                        ' Secnames (second line)
                        i += 1
                        Dim str As String = allLines(i)

                        ' Check if sec has already been added
                        If shellDefs.Contains(str) Then
                            ' This element definition has already been added
                            newDef = False
                        Else
                            ' Store element definition
                            shellDefs.Add(str)
                        End If

                        If newDef Then newFil.Add(allLines(i))

                        ' nodes trans
                        i += 1
                        Dim trsncnt As Integer = Integer.Parse(allLines(i), cult)
                        For k = 0 To trsncnt - 1
                            i += 1
                            If newDef Then newFil.Add(allLines(i))
                        Next
                        If newDef Then newFil.Add("END_TRANS")
                    Next

                    ' And iterate number of elements of type shell
                    For j = 0 To numShells - 1
                        ' Unlike beams, each shell element line is reached by incrementing first,
                        ' because i still points at the last definition line.
                        i += 1
                        Dim vals As String() = SplitArg(allLines(i))
                        Dim elname As Integer = Integer.Parse(vals(1), cult)
                        shellNumbers.Add(elname)

                        ' The section name is the last token, and tokens 2 up to the
                        ' second-to-last are copied unchanged. "ELEM 7 1 2 3 4 S1" becomes ELEM j
                        ' 1 2 3 4 followed by the section number of S1.
                        Dim sectName As String = vals(vals.Length - 1)

                        Dim shellSecNum As Integer = shellDefs.FindIndex(Function(secname As String) secname = sectName) + 1

                        Dim str As String = "      ELEM   " + (j + 1).ToString

                        For k = 2 To vals.Length - 2
                            str += "    " + vals(k)
                        Next
                        str += "    " + shellSecNum.ToString
                        newFil.Add(str)
                    Next
                    ' if NODOFTRUSS
                Case allLines(i).Contains("NODOFTRUSS")
                    ' Each truss has one definition line: a name and three numeric tokens. The
                    ' line is written as read only when its section is new; later equal sections
                    ' are dropped.
                    newFil.Add(allLines(i))

                    For j = 0 To numTrusses - 1
                        Dim newDef As Boolean = True
                        ' Defs
                        i += 1
                        Dim vals As String() = SplitArg(allLines(i))
                        Dim str As String = vals(0)
                        ' Parsing followed by CStr normalizes the numbers, so "1.50" and "1.5"
                        ' give the same section. Duplicates are found through TrussSection.Equals.
                        Dim newSec As New TrussSection(vals(0), CStr(Double.Parse(vals(1), cult)), CStr(Double.Parse(vals(2), cult)), CStr(CInt(Double.Parse(vals(3), cult))))
                        If trussSections.Contains(newSec) Then
                            newDef = False
                        Else
                            trussSections.Add(newSec)
                        End If
                        If newDef Then newFil.Add(allLines(i))
                    Next

                    For j = 0 To numTrusses - 1
                        i += 1
                        Dim vals As String() = SplitArg(allLines(i))
                        Dim elname As Integer = Integer.Parse(vals(1), cult)
                        trussNumbers.Add(elname)
                        ' Tokens 4 to 7 of the element line repeat a section, normalized the same
                        ' way as the definitions so that it matches through Equals. Tokens 2 and 3
                        ' are copied, followed by the section number.
                        Dim sec As New TrussSection(vals(4), CStr(Double.Parse(vals(5), cult)), CStr(Double.Parse(vals(6), cult)), CStr(CInt(Double.Parse(vals(7), cult))))

                        Dim trussSecNum As Integer = trussSections.FindIndex(Function(secname As TrussSection) secname.Equals(sec)) + 1

                        Dim str As String = "      ELEM   " + (j + 1).ToString
                        For p As Integer = 2 To 3
                            str += "    " + vals(p)
                        Next
                        str += "    " + trussSecNum.ToString
                        newFil.Add(str)
                    Next

                ' RELAX_ELEM may hold a BEAMS block. The line after that block, or the next line
                ' when there is no block, is copied as is without being dispatched.
                Case allLines(i).Contains("RELAX_ELEM")
                    newFil.Add(allLines(i))
                    i += 1
                    If allLines(i).Contains("BEAMS") Then
                        newFil.Add(allLines(i))
                        i += 1
                        While Not allLines(i).Contains("END_BEAMS")
                            Dim vals As String() = SplitArg(allLines(i))
                            ' Token 1 is the original beam number, which is mapped to its new
                            ' number.
                            Dim elem As Integer = Integer.Parse(vals(1), cult)
                            ' Find elem
                            Dim beamNum As Integer = beamNumbers.FindIndex(Function(elemNumb) elemNumb = elem) + 1

                            Dim noderelax1, noderelax2 As NodeRelaxation
                            ' Each end has three relaxation values in 2D (tokens 2 to 4 and 5 to
                            ' 7) and seven in 3D (tokens 2 to 8 and 9 to 15).
                            If numDims = 2 Then
                                noderelax1 = New NodeRelaxation _
                                             (Double.Parse(vals(2), cult),
                                              Double.Parse(vals(3), cult),
                                              Double.Parse(vals(4), cult))
                                noderelax2 = New NodeRelaxation _
                                             (Double.Parse(vals(5), cult),
                                              Double.Parse(vals(6), cult),
                                              Double.Parse(vals(7), cult))
                            Else
                                noderelax1 = New NodeRelaxation _
                                             (Double.Parse(vals(2), cult),
                                              Double.Parse(vals(3), cult),
                                              Double.Parse(vals(4), cult),
                                              Double.Parse(vals(5), cult),
                                              Double.Parse(vals(6), cult),
                                              Double.Parse(vals(7), cult),
                                              Double.Parse(vals(8), cult))
                                noderelax2 = New NodeRelaxation _
                                             (Double.Parse(vals(9), cult),
                                              Double.Parse(vals(10), cult),
                                              Double.Parse(vals(11), cult),
                                              Double.Parse(vals(12), cult),
                                              Double.Parse(vals(13), cult),
                                              Double.Parse(vals(14), cult),
                                              Double.Parse(vals(15), cult))
                            End If
                            ' Relax
                            Dim relax As New BeamRelaxation(noderelax1, noderelax2, numDims, beamNum)
                            ' A beam whose ends were swapped gets its relaxations swapped too. A
                            ' line is written only when some degree of freedom is relaxed, so
                            ' entries with none are dropped.
                            If rev_beams.Contains(elem) Then relax.ReverseNodes()
                            If relax.HasSomeDOFsRelaxed() Then
                                Dim str As String = relax.ToString
                                newFil.Add(str)
                            End If
                            i += 1
                        End While
                        newFil.Add(allLines(i))
                        i += 1
                    End If
                    newFil.Add(allLines(i))

                    ' LOADS block
                Case allLines(i).Contains("LOADS")

                    ' Copies the LOADS block line by line. j counts load definitions and rises on
                    ' each END_LOAD line, so the loop stops right after the numLoad-th one.
                    newFil.Add(allLines(i))

                    ' Iterate for the number of load definitions
                    i += 1

                    Dim j As Integer = 0
                    While j < numLoad
                        ' Beam loads
                        If allLines(i).Contains("DISTRBEAM") Or allLines(i).Contains("GDISTRBEAM") Then
                            ' Obtain elem
                            Dim vals As String() = SplitArg(allLines(i))
                            ' The DISTRBEAM test also matches GDISTRBEAM. The element token is
                            ' replaced by the new beam number and the remaining tokens are kept.
                            Dim elem As Integer = Integer.Parse(vals(1), cult)
                            ' Find elem
                            Dim num As Integer = beamNumbers.FindIndex(Function(elemNumb) elemNumb = elem) + 1
                            Dim lin As String = " " + vals(0) + "    " + num.ToString
                            For k = 2 To vals.Length - 1
                                lin += "    " + vals(k)
                            Next
                            newFil.Add(lin)
                            ' end loop if DISTRBEAM
                        ElseIf allLines(i).Contains("TRAPLOCBM") Or allLines(i).Contains("TRAPGLOBM") Then
                            ' Add a trapezoidal beam
                            Dim vals As String() = SplitArg(allLines(i))
                            Dim beamN As Integer = Integer.Parse(vals(1), cult)
                            Dim num As Integer = beamNumbers.FindIndex(Function(elemNumb) elemNumb = beamN) + 1
                            ' The load's start and end nodes come from node1 and node3 of the
                            ' renumbered beam. The values have two components per end in 2D
                            ' (tokens 2 and 3, then 4 and 5) and three in 3D (tokens 2 to 4, then
                            ' 5 to 7).
                            Dim bm As BeamElement = beams(num - 1)
                            Dim nodtmpbeam1 As Integer = bm.node1
                            Dim nodtmpbeam2 As Integer = bm.node3
                            Dim valInit As Vector
                            Dim valFin As Vector
                            If numDims = 2 Then
                                valInit = New Vector(Double.Parse(vals(2), cult), Double.Parse(vals(3), cult), 0)
                                valFin = New Vector(Double.Parse(vals(4), cult), Double.Parse(vals(5), cult), 0)
                            Else
                                valInit = New Vector(Double.Parse(vals(2), cult), Double.Parse(vals(3), cult), Double.Parse(vals(4), cult))
                                valFin = New Vector(Double.Parse(vals(5), cult), Double.Parse(vals(6), cult), Double.Parse(vals(7), cult))
                            End If
                            Dim trapload As New TrapLoad
                            trapload.nodeInit = nodes(nodtmpbeam1 - 1)
                            trapload.valueLoadInit = valInit
                            trapload.nodeFinal = nodes(nodtmpbeam2 - 1)
                            trapload.valueLoadFinal = valFin

                            ' When the beam's ends were swapped, nodes and values are reversed so
                            ' the start value stays with the same physical end.
                            If rev_beams.Contains(beamN) Then trapload.ReverseNodesAndValues()

                            Dim str As String = vals(0) + "     " +
                                       num.ToString + " "

                            If numDims = 2 Then
                                str += " " +
                                       trapload.valueLoadInit.ToString(False) + " " +
                                       trapload.valueLoadFinal.ToString(False)
                            Else
                                str += " " +
                                       trapload.valueLoadInit.ToString(True) + " " +
                                       trapload.valueLoadFinal.ToString(True)
                            End If
                            newFil.Add(str)

                            ' end loop if TRAPLOC
                        ElseIf allLines(i).Contains("DISTRSH") Or allLines(i).Contains("GDISTRSH") Then

                            Dim vals As String() = SplitArg(allLines(i))

                            Dim elem As Integer = Integer.Parse(vals(1), cult)
                            Dim num As Integer = shellNumbers.FindIndex(Function(elemNumb) elemNumb = elem) + 1
                            Dim lin As String = " " + vals(0) + "    " + num.ToString
                            For k = 2 To vals.Length - 1
                                lin += "    " + vals(k)
                            Next
                            newFil.Add(lin)
                        Else
                            ' Any other line, including load headers and END_LOAD, is copied
                            ' unchanged.
                            newFil.Add(allLines(i))
                            If allLines(i).Contains("END_LOAD") Then j = j + 1
                            ' end loop if Plates
                        End If
                        i += 1
                    End While
                    ' Steps back onto the last END_LOAD so the outer loop's increment lands on the
                    ' line after it. With numLoad at 0 the loop never runs, and this returns to
                    ' the LOADS line, leaving the next line to normal dispatch.
                    i -= 1
                ' WATERTABLE
                Case allLines(i).Contains("WATERTABLE")
                    ' Each of the numHydros entries spans three lines, starting at the current
                    ' WATERTABLE line. They hold the function name, the specific weight and the
                    ' element, each in token 1. The input lines are not copied; the entries are
                    ' regrouped by function below.
                    For j = 0 To numHydros - 1

                        Dim vals As String() = SplitArg(allLines(i))
                        Dim hydroname As String = vals(1)

                        i += 1
                        vals = SplitArg(allLines(i))
                        Dim specificWeight As Double = Double.Parse(vals(1), cult)

                        Dim hydro As New HydroFunction(hydroname, specificWeight)
                        ' Contains relies on HydroFunction equality, so a repeated function is
                        ' stored once, in first-seen order.
                        If Not waterTablesFunctions.Contains(hydro) Then
                            waterTablesFunctions.Add(hydro)
                        End If

                        ' Element line
                        i += 1
                        vals = SplitArg(allLines(i))
                        Dim elemNum As Integer = Integer.Parse(vals(1), cult)
                        Dim hydroBeamNum As Integer = beamNumbers.FindIndex(Function(elemNumb) elemNumb = elemNum) + 1
                        waterTablesHydros.Add(hydroBeamNum, hydro)

                        i += 1
                    Next
                    ' WATERTABLE END
                    i -= 1
                    ' i was stepped back to the last entry line so the outer increment reaches the
                    ' next line. Entries with functions F1, F2, F1 on beams 1, 2, 3 give two
                    ' groups: F1 with HYDROBM 1 and 3, then F2 with HYDROBM 2, and HYDROST later
                    ' becomes 2.
                    numWaterTables = waterTablesFunctions.Count
                    For Each iteratedhydro In waterTablesFunctions

                        newFil.Add(" WATERTABLE " + iteratedhydro.name)
                        ' The specific weight is written with invariant culture, so it keeps the
                        ' same decimal point as the parse.
                        newFil.Add(" SPECWEIGHT " + iteratedhydro.specificWeight.ToString(cult))

                        For Each beamHydro In waterTablesHydros

                            Dim elem As Integer = beamHydro.Key
                            Dim hydro As HydroFunction = beamHydro.Value
                            If iteratedhydro.Equals(hydro) Then
                                newFil.Add(" HYDROBM " + elem.ToString)
                            End If

                        Next

                        ' Add the hydros
                        newFil.Add(" END_HYDRO")
                    Next

                ' Copies the MASS block up to and including END_MASS, replacing the element number
                ' on beam and shell mass lines with the new number. The M_BEAM test also matches
                ' GM_BEAM, and M_SHELL matches GM_SHELL.
                Case allLines(i).Contains("MASS")

                    While Not allLines(i).Contains("END_MASS")
                        If allLines(i).Contains("M_BEAM") Or allLines(i).Contains("GM_BEAM") Then

                            ' if is a beam
                            Dim vals As String() = SplitArg(allLines(i))
                            Dim elem As Integer = Integer.Parse(vals(1), cult)

                            ' Find elem
                            Dim num As Integer = beamNumbers.FindIndex(Function(elemNumb) elemNumb = elem) + 1

                            ' Store lin
                            Dim lin As String = "    " + vals(0) + "    " + num.ToString
                            For k = 2 To vals.Length - 1
                                lin += "    " + vals(k)
                            Next
                            newFil.Add(lin)

                        ElseIf allLines(i).Contains("M_SHELL") Or allLines(i).Contains("GM_SHELL") Then

                            ' if is a shell
                            Dim vals As String() = SplitArg(allLines(i))
                            Dim elem As Integer = Integer.Parse(vals(1), cult)

                            ' Find elem
                            Dim num As Integer = shellNumbers.FindIndex(Function(elemNumb) elemNumb = elem) + 1

                            ' Store lin
                            Dim lin As String = "    " + vals(0) + "    " + num.ToString
                            For k = 2 To vals.Length - 1
                                lin += "    " + vals(k)
                            Next
                            newFil.Add(lin)

                        Else
                            newFil.Add(allLines(i))

                        End If
                        i += 1
                    End While
                    newFil.Add(allLines(i))

                Case Else
                    newFil.Add(allLines(i))

            End Select

        Next

        ' And Correct NNODE value
        nodFile = newFil
        ' Second pass over the corrected lines: newFil starts empty again, and only NNODE, NODES
        ' and HYDROST lines are changed.
        newFil = New List(Of String)
        For i As Integer = 0 To nodFile.Count - 1

            Select Case True

                Case nodFile(i).Contains("NNODE")
                    ' NNODE now counts the original nodes plus any fourth nodes added for 3D
                    ' beams.
                    Dim str As String = "      NNODE     " + nodes.Count.ToString
                    newFil.Add(str)

                Case nodFile(i).Contains("NODES")
                    newFil.Add(nodFile(i))
                    Dim num As Integer = 1
                    ' Nodes are written numbered from 1 in list order, matching the 1-based
                    ' positions used by the element lines.
                    For Each nod As Node In nodes
                        Dim str As String = "      NODE     " + num.ToString + " " + nod.ToString
                        newFil.Add(str)
                        num += 1
                    Next

                Case nodFile(i).Contains("HYDROST")
                    ' HYDROST becomes the number of distinct water table functions; it is 0 when
                    ' no WATERTABLE block was read.
                    Dim str As String = "      HYDROST     " + numWaterTables.ToString
                    newFil.Add(str)

                Case Else
                    newFil.Add(nodFile(i))
            End Select

        Next

        ' Output file with .in extension
        Dim newFile As String = Path.ChangeExtension(origFile, ".in")

        ' And write in file
        IO.File.WriteAllLines(newFile, newFil)

    End Sub

    ''' <summary>
    ''' Splits a line into its non-empty tokens. Tabs and line feeds count as spaces, and runs of
    ''' spaces yield no empty tokens, so a line of spaces, NNODE, a tab and 12 gives NNODE and 12. A
    ''' blank line returns a one-element array whose element is Nothing.
    ''' </summary>
    Public Function SplitArg(ByVal txt As String) As String()
        ' Replace tabs and line feeds with spaces
        txt = Replace(txt, vbTab, " ")
        txt = Replace(txt, vbLf, " ")
        ' Trim leading and trailing spaces
        txt = LTrim(txt)
        txt = RTrim(txt)
        Dim argar(0) As String
        ' Number of parameters
        Dim argno = 0
        ' Split txt by spaces
        For Each Z As String In txt.Split(" ")
            If Trim(Z) = Z And Z <> "" Then
                If argno > 0 Then
                    ' The array grows by one slot per token after the first, since argar starts
                    ' with room for one.
                    ReDim Preserve argar(argno)
                End If
                ' Not a space. Set to arg(argno)
                argar(argno) = Z
                ' Next argument
                argno += 1
            End If
        Next
        ' Return arg. Array
        SplitArg = argar
    End Function


End Module
