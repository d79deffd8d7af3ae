/*
 * Runs the ThermalFix program's entry point end to end on small input decks written to temporary
 * folders, then checks the rewritten files line by line. Run builds each folder and invokes the
 * program, Lines collapses whitespace so comparisons ignore column spacing, and After takes the
 * lines that follow a header. Each test calls Run before reading anything, since the files it
 * checks are the ones the entry point writes.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;

namespace ThermalFix.Tests
{
    public class ThermalFixTests
    {
        // Frontiers listed out of order: 2-3, 4-5 (triangle), 1-2, 4-1, 3-6 chain from node 3 as
        // 3-6, 2-3, 1-2, 4-1, 4-5.
        const string Sect = @"      NNODE     9
      NDIM      2
      NMAT      2
 ELEMENTS
      SOLID     3
      FRTIERVOID    5
 END_ELEM
 NODES
      NODE  1  0.0 0.0
      NODE  2  1.0 0.0
      NODE  3  2.0 0.0
      NODE  4  0.0 1.0
      NODE  5  1.0 1.0
      NODE  6  2.0 1.0
      NODE  7  0.0 2.0
      NODE  8  1.0 2.0
      NODE  9  2.0 2.0
 NODOFSOLID
      ELEM  1  1  2  5  4  1  0
      ELEM  2  2  3  6  5  1  0
      ELEM  3  4  5  8  0  2  0
 VOID
      ELEM  2  2
      ELEM  3  1
      ELEM  1  1
      ELEM  1  4
      ELEM  2  1
 END_VOID
 MATERIALS
 USER1
 User_Mat_File steel.txt
 INSULATION
    25.  4.  0.7
 TIME
 END_TIME
";

        /// <summary>
        /// Writes name.gid/name.dat, name-1.dat and steel.txt in a new temporary folder, whose name
        /// holds ".dat", and runs the program's entry point on the folder, which it returns.
        /// </summary>
        static string Run(string name, string dat, string torsionDat = null)
        {
            // The GUID gives each run its own folder, so tests that reuse the name "sect" never
            // share files, and the ".data" parent puts ".dat" into the path ahead of the real file
            // names.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".data", name + ".gid");
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, name + ".dat"), dat);
            if (torsionDat != null)
                File.WriteAllText(Path.Combine(dir, name + "-1.dat"), torsionDat);
            // The blank and whitespace-only lines in steel.txt are left out when the file is
            // inlined: User1MaterialInlinedFromItsFile expects only "k 1 2", "c 3 4" and "rho
            // 7850".
            File.WriteAllText(Path.Combine(dir, "steel.txt"), "k 1 2\n\n  c 3 4\n   \nrho 7850\n");
            // The folder array is wrapped in an object[] so that Main receives it as its single
            // string[] parameter.
            typeof(SolidElement).Assembly.EntryPoint.Invoke(null, new object[] { new[] { dir } });
            return dir;
        }

        static string[] Lines(string dir, string file)
        {
            // Splitting on spaces and tabs with empty entries removed turns "      NODE  1  0.0
            // 0.0" into "NODE 1 0.0 0.0", and a blank line into "".
            return File.ReadAllLines(Path.Combine(dir, file)).Select(l => string.Join(" ",
                l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))).ToArray();
        }

        static string[] After(string[] lines, string header, int count)
        {
            // A missing header gives IndexOf -1 and so Skip(0), so a failing assertion shows the
            // file's first lines instead of throwing.
            return lines.Skip(Array.IndexOf(lines, header) + 1).Take(count).ToArray();
        }

        [Fact]
        public void VoidFrontiersChainedAndFrontierSizeAtLeast100()
        {
            string dir = Run("sect", Sect);
            string[] lines = Lines(dir, "sect.in");
            // Index 5 is the FRTIERVOID line, and its 5 is expected to become 100 because the deck
            // has only five frontiers.
            Assert.Equal("FRTIERVOID 100", lines[5]);
            // Side k of an element runs from its k-th node to the next one, so ELEM 2 2 is 3-6 of
            // element 2 (2 3 6 5). Each expected entry shares a node with the entry before it, and
            // the chain ends on side 4-5 of element 3, the triangle.
            Assert.Equal(new[] { "ELEM 1 1 2 5 4 1 0", "ELEM 2 2 3 6 5 1 0", "ELEM 3 4 5 8 0 2 0", "VOID",
                "ELEM 2 2", "ELEM 2 1", "ELEM 1 1", "ELEM 1 4", "ELEM 3 1", "END_VOID", "MATERIALS" }, After(lines, "NODOFSOLID", 11));
            // secttemp.txt is expected to hold the chained list without its first entry.
            Assert.Equal(new[] { "ELEM 2 1", "ELEM 1 1", "ELEM 1 4", "ELEM 3 1" }, Lines(dir, "secttemp.txt"));
            Assert.Equal("NODE 9 2.0 2.0", After(lines, "NODES", 9)[8]);

            // 101 quadrilaterals in a row, their bottom edges listed from the last one back.
            var big = new StringBuilder(" NMAT 0\n ELEMENTS\n SOLID 101\n FRTIERVOID 5\n END_ELEM\n NODOFSOLID\n");
            // Element k has nodes k, k+1, 1001+k and 1000+k, so its side 1 is the bottom edge k to
            // k+1, and neighbouring elements share node k+1.
            for (int k = 1; k <= 101; k++)
                big.AppendFormat(" ELEM {0} {0} {1} {2} {3} 1 0\n", k, k + 1, 1001 + k, 1000 + k);
            big.Append(" VOID\n");
            for (int k = 101; k >= 1; k--)
                big.AppendFormat(" ELEM {0} 1\n", k);
            big.Append(" END_VOID\n");
            // 101 frontiers give 101 rather than 100, so the expected size is the larger of the
            // frontier count and 100. Index 3 is the FRTIERVOID line because this deck has no
            // NNODE or NDIM lines.
            Assert.Equal("FRTIERVOID 101", Lines(Run("big", big.ToString()), "big.in")[3]);
        }

        [Fact]
        public void User1MaterialInlinedFromItsFile()
        {
            string[] lines = Lines(Run("sect", Sect), "sect.in");
            // "USER1 3" carries the count of inlined lines, which replace the User_Mat_File line.
            Assert.Equal(new[] { "USER1 3", "k 1 2", "c 3 4", "rho 7850", "INSULATION", "25. 4. 0.7", "TIME" },
                After(lines, "MATERIALS", 7));

            // A USER1 material given by its values is copied unchanged.
            lines = Lines(Run("sect", Sect.Replace("User_Mat_File steel.txt", "25. 4. 0.7")), "sect.in");
            // No count is appended when the values are given inline.
            Assert.Equal(new[] { "USER1", "25. 4. 0.7", "INSULATION" }, After(lines, "MATERIALS", 3));
        }

        [Fact]
        public void AutotorAlsoRewritesTheTorsionInput()
        {
            string torsion = "reduction_coeff 0.8\n NMAT 1\n MATERIALS\n USER1\n User_Mat_File steel.txt\n";
            string dir = Run("sect", "autotor\n" + Sect, torsion);
            // The leading "autotor" line is not expected in sect.in, which starts at NNODE.
            Assert.Equal("NNODE 9", Lines(dir, "sect.in")[0]);
            // The reduction_coeff line is dropped from sect-1.in, while its User_Mat_File line is
            // expected to stay as written.
            Assert.Equal(new[] { "NMAT 1", "MATERIALS", "USER1", "User_Mat_File steel.txt" }, Lines(dir, "sect-1.in"));

            dir = Run("sect", Sect, torsion);
            // Without "autotor", no torsion output is expected even when sect-1.dat exists.
            Assert.False(File.Exists(Path.Combine(dir, "sect-1.in")));
        }
    }
}
