Imports System.Linq

''' <summary>
''' Each test writes .dat text to disk, runs the program's entry point on it and checks lines of the
''' .in file it writes; Frame3D is the input for most tests, and each test runs it afresh.
''' </summary>
Public Class StructuralFixTests

    ' Beam 20 runs against the local x axis of axes 1 and lies on the line of beam 10; beam 30 is a
    ' column whose orientation node (node 6 moved along y of axes 2) is the existing node 8.
    Const Frame3D As String = "      NNODE     8
      NDIM      3
      NLOAD     1
      HYDROST   3
 ELEMENTS
      BEAM   3   2
      SHELL  3   2
      TRUSS  3   2
 END_ELEM
 NODES
      NODE  1  0.0 0.0 0.0
      NODE  2  0.5 0.0 0.0
      NODE  3  1.0 0.0 0.0
      NODE  4  1.5 0.0 0.0
      NODE  5  2.0 0.0 0.0
      NODE  6  1.0 0.0 0.5
      NODE  7  1.0 0.0 1.0
      NODE  8  2.0 0.0 0.5
 NODOFBEAM
sec1.tem
1
 TRANSLATE 1 1
sec1.tem
1
 TRANSLATE 1 1
sec2.tem
1
 TRANSLATE 1 2
BEGIN_LOCAL_AXES
 AXES 1
 REF 0 1 0
 X 1 0 0
 Y 0 1 0
 Z 0 0 1
 AXES 2
 REF 1 0 0
 X 0 0 1
 Y 1 0 0
 Z 0 -1 0
END_LOCAL_AXES
      ELEM  10  1  2  3  1  sec1.tem
      ELEM  20  5  4  3  1  sec1.tem
      ELEM  30  3  6  7  2  sec2.tem
 NODOFSHELL
slab.tsh
0
wall.tsh
1
 TRANSLATE 1 2
slab.tsh
0
      ELEM  40  1  3  7  6  slab.tsh
      ELEM  50  3  5  8  6  wall.tsh
      ELEM  55  1  2  6  6  slab.tsh
 NODOFTRUSS
bar.tem 0.0010 355000000 1
rod.tem 0.002 235000000 1
bar.tem 0.001 355000000 1
      ELEM  60  1  6  bar.tem 0.001 355000000 1
      ELEM  70  5  8  rod.tem 0.002 235000000 1
      ELEM  80  2  6  bar.tem 0.0010 355000000 1
 RELAX_ELEM
 BEAMS
      ELEM  20  1 1 1 1 1 1 1   0 0 1 1 1 1 1
      ELEM  10  1 1 1 1 1 1 1   1 1 1 1 1 1 1
      ELEM  30  0 1 1 1 1 1 1   1 1 1 1 1 1 1
 END_BEAMS
 END_RELAX
 LOADS
 FUNCTION F1
   NODELOAD 7 0 0 -5000 0 0 0 0
   DISTRBEAM 20 0 0 -1000
   GDISTRBEAM 30 0 0 -500
   TRAPLOCBM 20  0 0 -1 0 0 -2
   TRAPGLOBM 10  0 0 -3 0 0 -4
   DISTRSH 50 0 0 -100
   GDISTRSH 55 0 0 -200
 END_LOAD
 WATERTABLE WT1
 SPECWEIGHT 9810
 HYDROBM 10
 WATERTABLE WT2
 SPECWEIGHT 10000
 HYDROBM 20
 WATERTABLE WT1
 SPECWEIGHT 9810
 HYDROBM 30
 MASS
   M_BEAM 30 100 0 0 0 0 0 0
   M_SHELL 55 200
 END_MASS"

    ''' <summary>
    ''' Writes name.gid/name.dat in a new temporary folder, whose name holds ".dat", runs the
    ''' program's entry point on the folder, under the given culture if any, and returns the lines
    ''' of name.in with their blanks folded to single spaces.
    ''' </summary>
    Private Shared Function Run(name As String, dat As String, Optional culture As String = Nothing) As String()
        ' A new random outer folder for each call keeps runs, even with the same name, from
        ' reading each other's files; the input sits at <temp>\<guid>.data\name.gid\name.dat.
        Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".data", name & ".gid")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, name & ".dat"), dat)
        ' The culture is saved before it is changed, and the Finally block restores it even when
        ' the run throws, so a failed de-DE run cannot change how later tests parse or format
        ' numbers.
        Dim previous As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        If culture IsNot Nothing Then Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo(culture)
        Try
            ' The entry point is Shared, so the target is Nothing; its single argument is a string
            ' array holding the folder path. Any exception it throws reaches the test wrapped in a
            ' TargetInvocationException.
            GetType(Node).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {dir}})
        Finally
            Globalization.CultureInfo.CurrentCulture = previous
        End Try
        ' Splitting on spaces and tabs with empty entries removed also drops the indent, so "
        ' NNODE     8" compares as "NNODE 8".
        Return File.ReadAllLines(Path.Combine(dir, name & ".in")).Select(
            Function(l) String.Join(" ", l.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries))).ToArray()
    End Function

    ''' <summary>
    ''' Only the first line that exactly equals header is found. If no line matches, IndexOf gives
    ''' -1 and the slice starts at the first line.
    ''' </summary>
    Private Shared Function After(lines As String(), header As String, count As Integer) As String()
        Return lines.Skip(Array.IndexOf(lines, header) + 1).Take(count).ToArray()
    End Function

    ''' <summary>
    ''' Axes 1 put the orientation node one unit along y from node 2, giving new node 9 at (0.5, 1,
    ''' 0), shared by beams 10 and 20. For beam 30, node 6 plus y of axes 2 is (2, 0, 0.5), so
    ''' existing node 8 is used and NNODE only goes from 8 to 9.
    ''' </summary>
    <Fact>
    Public Sub Frame3DGetsOrientationNodesAndRenumberedBeams()
        Dim out As String() = Run("frame", Frame3D)
        Assert.Equal("NNODE 9", out(0))
        Assert.Equal({"NODE 8 2.00000000E+000 0.00000000E+000 5.00000000E-001",
                      "NODE 9 5.00000000E-001 1.00000000E+000 0.00000000E+000", "NODOFBEAM"}, After(out, "NODES", 10).Skip(7))
        Assert.Equal({"sec1.tem", "TRANSLATE 1 1", "END_TRANS", "sec2.tem", "TRANSLATE 1 2", "END_TRANS",
                      "ELEM 1 1 2 3 9 1", "ELEM 2 3 4 5 9 1", "ELEM 3 3 6 7 8 2", "NODOFSHELL"}, After(out, "NODOFBEAM", 10))
    End Sub

    ''' <summary>
    ''' In two dimensions NNODE stays 5 and nodes gain a zero z. Beam 9 keeps its node order 5 4 3
    ''' and its relaxation row, and its ELEM line has no orientation node.
    ''' </summary>
    <Fact>
    Public Sub Frame2DBeamsHaveNoOrientationNode()
        Dim out As String() = Run("portal", "      NNODE     5
      NDIM      2
      NLOAD     1
 ELEMENTS
      BEAM   2   1
 END_ELEM
 NODES
      NODE  1  0.0 0.0
      NODE  2  0.0 1.5
      NODE  3  0.0 3.0
      NODE  4  1.5 3.0
      NODE  5  3.0 3.0
 NODOFBEAM
ipe.tem
0
ipe.tem
0
      ELEM  7  1  2  3  ipe.tem
      ELEM  9  5  4  3  ipe.tem
 RELAX_ELEM
 BEAMS
      ELEM  9  1 1 0   1 1 1
 END_BEAMS
 END_RELAX
 LOADS
 FUNCTION F1
   TRAPLOCBM 9  0 -1 0 -2
 END_LOAD")
        Assert.Equal("NNODE 5", out(0))
        Assert.Equal({"NODE 5 3.00000000E+000 3.00000000E+000 0.00000000E+000", "NODOFBEAM", "ipe.tem", "END_TRANS",
                      "ELEM 1 1 2 3 1", "ELEM 2 5 4 3 1", "RELAX_ELEM", "BEAMS", "ELEM 2 1 1 0 1 1 1", "END_BEAMS"},
                     After(out, "NODES", 14).Skip(4))
        ' The trapezoidal values are rewritten in two-digit exponent form, and their order is
        ' unchanged.
        Assert.Equal("TRAPLOCBM 2 0.00E+000 -1.00E+000 0.00E+000 -2.00E+000", After(out, "FUNCTION F1", 1)(0))
    End Sub

    ''' <summary>
    ''' "bar.tem 0.0010" and "bar.tem 0.001" count as one truss definition, and the first text is
    ''' kept. Element 80 therefore gets index 1 like element 60.
    ''' </summary>
    <Fact>
    Public Sub ShellAndTrussDefinitionsWrittenOnce()
        Dim out As String() = Run("frame", Frame3D)
        Assert.Equal({"slab.tsh", "END_TRANS", "wall.tsh", "TRANSLATE 1 2", "END_TRANS",
                      "ELEM 1 1 3 7 6 1", "ELEM 2 3 5 8 6 2", "ELEM 3 1 2 6 6 1", "NODOFTRUSS",
                      "bar.tem 0.0010 355000000 1", "rod.tem 0.002 235000000 1",
                      "ELEM 1 1 6 1", "ELEM 2 5 8 2", "ELEM 3 2 6 1", "RELAX_ELEM"}, After(out, "NODOFSHELL", 15))
        ' Dot decimals are read the same where the culture's decimal is a comma.
        Assert.Equal({"bar.tem 0.0010 355000000 1", "rod.tem 0.002 235000000 1", "ELEM 1 1 6 1", "ELEM 2 5 8 2", "ELEM 3 2 6 1"},
                     After(Run("frame", Frame3D, "de-DE"), "NODOFTRUSS", 5))
    End Sub

    ''' <summary>
    ''' Beam 20 becomes element 2 with its node order reversed, so its two seven-flag end blocks
    ''' trade places. Beam 10's all-ones row does not appear after BEAMS.
    ''' </summary>
    <Fact>
    Public Sub RelaxationsFollowRenumberedAndSwappedBeams()
        Dim out As String() = Run("frame", Frame3D)
        Assert.Equal({"ELEM 2 0 0 1 1 1 1 1 1 1 1 1 1 1 1", "ELEM 3 0 1 1 1 1 1 1 1 1 1 1 1 1 1", "END_BEAMS", "END_RELAX"},
                     After(out, "BEAMS", 4))
    End Sub

    ''' <summary>
    ''' Only the reversed beam 20 has its start and end trapezoidal values exchanged (-1 and -2).
    ''' TRAPGLOBM on beam 10 keeps -3 then -4, and shell loads follow the new numbers 50→2 and 55→3.
    ''' </summary>
    <Fact>
    Public Sub LoadsFollowRenumberedAndSwappedBeams()
        Dim out As String() = Run("frame", Frame3D)
        Assert.Equal({"NODELOAD 7 0 0 -5000 0 0 0 0", "DISTRBEAM 2 0 0 -1000", "GDISTRBEAM 3 0 0 -500",
                      "TRAPLOCBM 2 0.00E+000 0.00E+000 -2.00E+000 0.00E+000 0.00E+000 -1.00E+000",
                      "TRAPGLOBM 1 0.00E+000 0.00E+000 -3.00E+000 0.00E+000 0.00E+000 -4.00E+000",
                      "DISTRSH 2 0 0 -100", "GDISTRSH 3 0 0 -200", "END_LOAD"}, After(out, "FUNCTION F1", 8))
    End Sub

    ''' <summary>
    ''' Two WT1 entries with equal weight 9810 merge, so HYDROST drops from 3 to 2 and beams 1 and 3
    ''' are listed under one table. Under de-DE, 10000.5 is still written with a dot.
    ''' </summary>
    <Fact>
    Public Sub WaterTablesGatheredByNameAndWeight()
        Dim out As String() = Run("frame", Frame3D)
        Assert.Equal("HYDROST 2", out(3))
        Assert.Equal({"WATERTABLE WT1", "SPECWEIGHT 9810", "HYDROBM 1", "HYDROBM 3", "END_HYDRO",
                      "WATERTABLE WT2", "SPECWEIGHT 10000", "HYDROBM 2", "END_HYDRO", "MASS"}, After(out, "END_LOAD", 10))
        Assert.Equal("SPECWEIGHT 10000.5", After(Run("frame", Frame3D.Replace("10000", "10000.5"), "de-DE"), "WATERTABLE WT2", 1)(0))
    End Sub

    <Fact>
    Public Sub MassesFollowRenumberedElements()
        Dim out As String() = Run("frame", Frame3D)
        Assert.Equal({"M_BEAM 3 100 0 0 0 0 0 0", "M_SHELL 3 200", "END_MASS"}, After(out, "MASS", 3))
    End Sub

    ''' <summary>
    ''' For (1,0,0), ab = (2,2,0) and ap = (1,0,0) give the cross product (0,0,-2), of length 2,
    ''' which is above the tolerance. (3,3,0) lies beyond b and still counts.
    ''' </summary>
    <Fact>
    Public Sub NodeIsCollinearOnTheWholeLineThroughTwoNodes()
        Dim a As New Node(0, 0, 0), b As New Node(2, 2, 0)
        Assert.True(New Node(1, 1, 0).IsNodeCollinearWith(a, b))
        Assert.True(New Node(3, 3, 0).IsNodeCollinearWith(a, b))
        Assert.False(New Node(1, 0, 0).IsNodeCollinearWith(a, b))
    End Sub

    ''' <summary>
    ''' (1,0,0) is a quarter of the way along the four-unit beam, so x = 10 + 0.25 × (20 − 10) =
    ''' 12.5. The point off the beam's line returns Nothing.
    ''' </summary>
    <Fact>
    Public Sub TrapLoadInterpolatesOnlyAlongItsBeam()
        Dim load As New TrapLoad With {.nodeInit = New Node(0, 0, 0), .nodeFinal = New Node(4, 0, 0),
                                       .valueLoadInit = New Vector(10, 0, 0), .valueLoadFinal = New Vector(20, 0, 0)}
        Assert.Equal(12.5, load.getValueAtPosition(New Node(1, 0, 0)).x)
        Assert.Null(load.getValueAtPosition(New Node(1, 1, 0)))
    End Sub

End Class
