/*
 * Runs the TorToTemFix entry point on a sect.gid folder holding a coefficient file, a torsion
 * result (sect-1.t0r) and a sect.in that names the mode, then checks how the .tem files are
 * rewritten. The tests expect the w block from the .t0r, followed by GJ scaled by reduction_coeff,
 * to be inserted before particular lines of the .tem files.
 */
using System;
using System.Globalization;
using System.IO;
using Xunit;

namespace TorToTemFix.Tests
{
    public class TorToTemFixTests
    {
        /// <summary>
        /// GJ 2000 is the value each test scales, while the w lines are expected to be copied
        /// verbatim.
        /// </summary>
        const string T0r = " TORSION\n NODE 1 0.0\n w\n   1  0.001\n   2  0.002\n GJ  2000.\n END\n";

        /// <summary>
        /// Writes sect-1.dat headed by the coefficient line, sect-1.t0r and sect.in in a new temporary
        /// folder sect.gid, then each further file as name and text, and runs the entry point on it.
        /// </summary>
        static string Run(string coefficientLine, string inText, params string[] files)
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "sect.gid");
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "sect-1.dat"), coefficientLine + "\n NMAT 1\n");
            File.WriteAllText(Path.Combine(dir, "sect-1.t0r"), T0r);
            File.WriteAllText(Path.Combine(dir, "sect.in"), inText);
            // The extra files arrive as name and text pairs, so they must be passed two at a time.
            for (int f = 0; f < files.Length; f += 2)
                File.WriteAllText(Path.Combine(dir, files[f]), files[f + 1]);
            typeof(BeamElement).Assembly.EntryPoint.Invoke(null, new object[] { new[] { dir } });
            return dir;
        }

        [Fact]
        public void ScaledTorsionBlockInsertedBeforeEveryFireLine()
        {
            string tem = " NODES 9\n HOT\n 1\n CFD\n LOCAFI\n HASEMI\n";
            string dir = Run("reduction_coeff 0.8", " MAKE.TEM\n", "sect.tem", tem);
            string block = " w\n   1  0.001\n   2  0.002\n     GJ=  1600\n";
            // The block is expected before HOT, CFD, LOCAFI and HASEMI but not before NODES or
            // "1". GJ is 2000 × 0.8 = 1600, written with no decimals.
            Assert.Equal(" NODES 9\n" + block + " HOT\n 1\n" + block + " CFD\n" + block + " LOCAFI\n" + block + " HASEMI\n",
                File.ReadAllText(Path.Combine(dir, "sect.tem")));

            dir = Run("reduction_coeff 1.5", " MAKE.TEM\n", "sect.tem", " HOT\n");
            // A coefficient of 1.5 still gives 2000, not 3000.
            Assert.Contains("     GJ=  2000\n HOT", File.ReadAllText(Path.Combine(dir, "sect.tem")));

            // GJ keeps a dot decimal where the culture's decimal is a comma.
            CultureInfo previous = CultureInfo.CurrentCulture;
            // 2000 × 0.00075 = 1.5, which must be written "1.5" and not "1,5".
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try { dir = Run("reduction_coeff 0.00075", " MAKE.TEM\n", "sect.tem", " HOT\n"); }
            finally { CultureInfo.CurrentCulture = previous; }
            Assert.Contains("     GJ=  1.5\n HOT", File.ReadAllText(Path.Combine(dir, "sect.tem")));
        }

        [Fact]
        public void MultipleSectionBlockGoesToTheFirstBeamOfTheSection()
        {
            // The last column gives each element's section: element 1 uses section 1, and elements
            // 2 and 3 use section 2.
            string frameIn = " ELEMENTS\n BEAM 3 2\n END_ELEM\n NODOFBEAM\nsec1.tem\n TRANSLATE 1 1\nEND_TRANS\nsec2.tem\nEND_TRANS\n" +
                "      ELEM   1    1    2    3    9    1\n      ELEM   2    3    4    5    9    2\n      ELEM   3    3    6    7    8    2\n";
            string dir = Run("reduction_coeff 0.5", " MAKE.TEMCD\n frame.in\n BEAM_TYPE 2\n",
                "frame.in", frameIn, "b0001_1.tem", " HOT\n", "b0002_1.tem", " HOT\n", "b0003_1.tem", " HOT\n");
            Assert.Equal(" HOT\n", File.ReadAllText(Path.Combine(dir, "b0001_1.tem")));
            // Only b0002, the first beam of BEAM_TYPE 2, gets the block, with GJ 2000 × 0.5 =
            // 1000. b0003 has the same section and b0001 another, and both are expected to stay
            // unchanged.
            Assert.Equal(" w\n   1  0.001\n   2  0.002\n     GJ=  1000\n HOT\n", File.ReadAllText(Path.Combine(dir, "b0002_1.tem")));
            Assert.Equal(" HOT\n", File.ReadAllText(Path.Combine(dir, "b0003_1.tem")));
        }
    }
}
