/*
 * Scales a section's torsional stiffness GJ by a reduction coefficient and splices it into a
 * thermal .tem file. Main derives file names from the project folder and reads the coefficient
 * into redCoeffForTor before CopyTorFileToTemFile collects a block from the '-1.t0r' file and
 * inserts it ahead of each HOT, CFD, LOCAFI or HASEMI line of the .tem file, rewriting it in
 * place. GetNameOfTEMFile chooses that file from keywords in the '.in' file and, for multi-section
 * runs, from a beam list in a title file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Globalization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace TorToTemFix
{
    static class Module1
    {

        private static string workingDirectory;
        /// <summary>
        /// Stays 1, leaving GJ unchanged, unless the .dat file's first line gives a value in (0,
        /// 1].
        /// </summary>
        private static double redCoeffForTor = 1;
        /// <summary>
        /// Makes '0.8' parse with a dot on any locale.
        /// </summary>
        private static CultureInfo cult = CultureInfo.InvariantCulture;

        /// <summary>
        /// args[0] is the project folder; its files are named after the folder less its last four
        /// characters, so folder "sect.gid" gives "sect-1.dat" and "sect-1.t0r".
        /// </summary>
        static void Main(string[] args)
        {
            // Without an argument this throws, so the folder path is required.
            workingDirectory = args[0];
            string dirName = new DirectoryInfo(workingDirectory).Name;
            string name = workingDirectory + "\\" + dirName.Remove(dirName.Length - 4);
            // Must run first, because the copy step multiplies GJ by redCoeffForTor.
            ReadReductionCoeffForTorsion(name + "-1.dat");
            CopyTorFileToTemFile(name + "-1.t0r");
        }

        private static void ReadReductionCoeffForTorsion(string filePath)
        {
            string[] redCoeffForTorLines = File.ReadAllLines(filePath);

            // Only the first line is checked; its second token holds the value.
            if (redCoeffForTorLines[0].Contains("reduction_coeff"))
            {
                // torsiyonel reduksiyon okunur
                redCoeffForTor = Convert.ToDouble(decimal.Parse(Utils.SplitArgs(redCoeffForTorLines[0])[1], cult));

                // 0 or 1.2 fall back to 1, while 0.8 is kept.
                if (redCoeffForTor <= 0 | redCoeffForTor > 1)
                    redCoeffForTor = 1;
            }
        }

        private static void CopyTorFileToTemFile(string origFile)
        {
            string[] torFileLines;
            torFileLines = File.ReadAllLines(origFile);
            List<string> newTorLines = new List<string>();
            List<string> newTemLines = new List<string>();
            bool addFirstHalfOfTor = false;
            string nameOfTem;

            // A block starts at a line containing ' w', that line included, and ends at the next
            // 'GJ' line; every GJ line, in a block or not, is replaced by a rewritten one.
            for (int l = 0; l <= torFileLines.Length - 1; l++)
            {
                if (torFileLines[l].Contains(" w"))
                    addFirstHalfOfTor = true;

                if (torFileLines[l].Contains("GJ"))
                {
                    // Example: GJ 2000 with a coefficient of 0.8 gives GJ 1600.
                    double gj = (double.Parse(Utils.SplitArgs(torFileLines[l])[1],cult)) * redCoeffForTor;
                    string newGjLine = "     GJ=  " + gj.ToString(cult);
                    newTorLines.Add(newGjLine);
                    // Keeps the original GJ line out and skips lines until another ' w' line
                    // appears.
                    addFirstHalfOfTor = false;
                }

                if (addFirstHalfOfTor)
                    newTorLines.Add(torFileLines[l]);
            }

            // SingSection is only a fallback; GetNameOfTEMFile replaces it when the .in file has a
            // MAKE.TEM* keyword.
            nameOfTem = GetNameOfTEMFile(origFile, Enums.AnalysisType.SingSection);
            torFileLines = File.ReadAllLines(nameOfTem); //-1.tem

            for (int l = 0; l <= torFileLines.Length - 1; l++)
            {
                // SplitArgs always returns at least one element; for a blank line arr[0] is null
                // and matches nothing.
                string[] arr = Utils.SplitArgs(torFileLines[l]);

                // tem analizi kesit zorlamalari
                if (arr[0] == "HOT" | arr[0] == "CFD" | arr[0] == "LOCAFI" | arr[0] == "HASEMI")
                {
                    // Each matching line gets a full copy of the block before it.
                    foreach (string aLine in newTorLines)
                        newTemLines.Add(aLine);
                }

                newTemLines.Add(torFileLines[l]);
            }

            // The file is overwritten in place, so a second run inserts the block again.
            File.Delete(nameOfTem);

            // yeni tem dosyasi olustur
            File.WriteAllLines(nameOfTem, newTemLines);
        }

        private static string GetNameOfTEMFile(string torFile, Enums.AnalysisType aType)
        {
            int bElemNumber = 0;
            // Turns 'Sect-1.t0r' into 'sect.in' in the same folder.
            string origSAPFile = torFile.ToLower().Replace("-1.t0r", ".in");
            string temFile = "";

            string titleLine = "";
            int beamType = 0;

            // Later MAKE and BEAM_TYPE lines override earlier ones; beamType stays 0 if none
            // appears.
            string[] allLines = File.ReadAllLines(origSAPFile);
            for (int l = 0; l <= allLines.Length - 1; l++)
            {
                string[] arr = Utils.SplitArgs(allLines[l]);

                if (arr[0] == "MAKE.TEM")
                {
                    aType = Enums.AnalysisType.SingSection;
                }
                else if (arr[0] == "MAKE.TEMCD" | arr[0] == "MAKE.TEMHA" | arr[0] == "MAKE.TEMLF")
                {
                    aType = Enums.AnalysisType.MultipleSection;

                    // sonrausatirda tem dosyasinin ismi var
                    l = l + 1;

                    arr = Utils.SplitArgs(allLines[l]);
                    titleLine = arr[0];
                }

                if (arr[0] == "BEAM_TYPE")
                {
                    beamType = Conversions.ToInteger(arr[1]);
                }
            }

            // secim durumlarina gore bakilir
            switch (aType)
            {
                case Enums.AnalysisType.SingSection:
                    temFile = torFile.ToLower().Replace("-1.t0r", ".tem");
                    break;
                case Enums.AnalysisType.MultipleSection:
                    string[] temTitleLines = File.ReadAllLines(workingDirectory + "\\" + titleLine);
                    int beamCount = 0;
                    int transCount = 0;
                    List<string> beamNodeNumbers = new List<string>();
                    List<BeamElement> beamElements = new List<BeamElement>();

                    for (int l = 0; l <= temTitleLines.Length - 1; l++)
                    {
                        if (temTitleLines[l].Contains("ELEMENTS") == true)
                        {
                            // Beam and transition counts are the rounded second and third tokens
                            // of a BEAM line between ELEMENTS and END_ELEM.
                            while (temTitleLines[l].Contains("END_ELEM") == false)
                            {
                                if (temTitleLines[l].Contains("BEAM"))
                                {
                                    // BEAM_COUNT=1   TRANS_COUNT=2
                                    string[] arr = Utils.SplitArgs(temTitleLines[l]);

                                    beamCount = (int)Math.Round(double.Parse(arr[1],cult));
                                    transCount = (int)Math.Round(double.Parse(arr[2], cult));
                                }
                                l = l + 1;
                            }
                        }
                        else if (temTitleLines[l].Contains("NODOFBEAM") == true)
                        {
                            l = l + 1;

                            // Each transition block adds its first line to beamNodeNumbers once,
                            // then l moves past its END_TRANS.
                            for (int i = 0; i <= (transCount - 1); i++)
                            {
                                string aText = temTitleLines[l];

                                if (!beamNodeNumbers.Contains(aText))
                                    beamNodeNumbers.Add(aText);

                                l = l + 1; // END_PROP atlanir
                                while ((Utils.SplitArgs(temTitleLines[l])[0] != "END_TRANS")) // END_TRANS aramak için
                                {
                                    l = l + 1;
                                }

                                l = l + 1; // END_TRANS atlanir
                            }

                            // her çubuğun belge numaralarına göre beam_type ı
                            // bulduktan sonra şu çubuğun file numarasını bulacağız
                            for (int i = 0; i <= beamCount - 1; i++)
                            {
                                // Token 1 is the element number and token 6 the beam type; the
                                // first beam whose type numerically equals beamType ('3.0' matches
                                // 3) is chosen.
                                string[] arr = Utils.SplitArgs(temTitleLines[l]);
                                string whichBEAM = arr[1]; //SAP2000 element belge numarası
                                string whichBeamType = arr[6];

                                if (beamType == Conversions.ToDouble(whichBeamType))
                                {
                                    bElemNumber = Conversions.ToInteger(whichBEAM);
                                    break;
                                }
                                l = l + 1;
                            }
                            
                            // Element 12 gives 'b0012_1.tem'; with no match bElemNumber is 0,
                            // giving 'b0000_1.tem'.
                            string whichElem = bElemNumber.ToString().PadLeft(4, '0');

                            temFile = workingDirectory + "\\b" + whichElem + "_1.tem";

                            // Only the first NODOFBEAM section is used; without one, a
                            // multi-section temFile stays empty.
                            break;
                        }
                    }
                    break;
                default:
                    temFile = "";
                    break;

            }
            return temFile;
        }

    }
}
