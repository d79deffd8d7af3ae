/*
 * Rewrites a text input file into a sibling ".in" file, copying lines through in order except for
 * three changes: void frontier lists are reordered into a connected chain, USER1 materials are
 * expanded from an external file, and the FRTIERVOID header gets a computed value. Main runs
 * CorrectFile on the main ".dat" file first, and that call sets the shared doTorsionalAnalysis
 * flag from the first line; only afterwards can Main decide whether to process the "-1.dat"
 * torsion file as well. Counts read from header lines drive how many lines the later blocks
 * consume, so those headers must come before their blocks.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Globalization;
using StructuralFix;
namespace ThermalFix
{
	static class Module1
	{
		/// <summary>
		/// Shared between the two CorrectFile calls; only a call with checkAutotorIndication set
		/// writes it.
		/// </summary>
		static bool doTorsionalAnalysis = false;
		static CultureInfo cult = CultureInfo.InvariantCulture;
		// args[0] is the project folder; folder "sect.gid" holds "sect.dat" and, for autotor,
		// the torsion input "sect-1.dat".
		static void Main(string[] args)
		{
			string dirName = new DirectoryInfo(args[0]).Name;
			// Remove(Length - 4) drops the last four characters of the folder name, so "sect.gid"
			// gives the base name "sect".
			string name = args[0] + "\\" + dirName.Remove(dirName.Length - 4);
			CorrectFile(name + ".dat", true, false);
			if (doTorsionalAnalysis)
				CorrectFile(name + "-1.dat", false, true);
		}
		static void CorrectFile(string origFile, bool checkAutotorIndication, bool isTorsionalInputFile)
		{
			string[] fileLines = File.ReadAllLines(origFile);
			List<string> allLines = new List<string>();
			int numberOfMaterials = 0, numberOfDimensions = 0, FRTIERVOID = 0, numberOfNodes = 0;
			List<Entity3D> allNodes = new List<Entity3D>();
			int numberOfSolidElements = 0;
			List<SolidElement> allSolidElemsTemp = new List<SolidElement>();
			if (checkAutotorIndication)
				if (fileLines[0].ToLower().Contains("autotor"))
					doTorsionalAnalysis = true;
				else
					doTorsionalAnalysis = false;
			int i = (fileLines[0].ToLower().Contains("autotor") | fileLines[0].ToLower().Contains("reduction_coeff")) ? 1 : 0;
			for (; i <= (fileLines.Length - 1); i++)
			{
                // Keyword tests run in this order and the first hit wins; lines with no keyword
                // are copied unchanged by the final else.
                if (fileLines[i].Contains("NNODE"))
				{
					string nodeString = Utils.SplitArg(fileLines[i])[1];
					numberOfNodes = int.Parse(nodeString, cult);
					allLines.Add(fileLines[i]);
				}
                else if (fileLines[i].Contains("NDIM"))
				{
					string dimensionString = Utils.SplitArg(fileLines[i])[1];
					numberOfDimensions = int.Parse(dimensionString, cult);
					allLines.Add(fileLines[i]);
				}
                else if (fileLines[i].Contains("ELEMENTS"))
				{
					allLines.Add(fileLines[i]);
					i++;
					// Copies the element block up to END_ELEM, picking up the solid element count
					// from a SOLID line on the way.
					for (; !fileLines[i].Contains("END_ELEM"); i++)
					{
						if (fileLines[i].Contains("SOLID"))
						{
							string EltString = Utils.SplitArg(fileLines[i])[1];
							numberOfSolidElements = int.Parse(EltString, cult);
						}
						allLines.Add(fileLines[i]);
					}
					allLines.Add(fileLines[i]);
				}
                else if (fileLines[i].Contains("NMAT"))
				{
					string numOfMatString = Utils.SplitArg(fileLines[i])[1];
					numberOfMaterials = int.Parse(numOfMatString);
					allLines.Add(fileLines[i]);
				}
                else if (fileLines[i].Contains("NODES"))
				{
					allLines.Add(fileLines[i]);
					// Consumes exactly numberOfNodes lines, so NNODE must come earlier; columns 2
					// and 3, plus 4 in 3D, are coordinates, and z is 0 when NDIM is 2.
					for (int j = 0; j < numberOfNodes; j++)
					{
						i++;
						string[] nodeDefs = Utils.SplitArg(fileLines[i]);
						Entity3D nodeTemp;
						if (numberOfDimensions == 2)
						{
							nodeTemp = new Entity3D(double.Parse(nodeDefs[2], cult), double.Parse(nodeDefs[3], cult), 0d);
						}
						else
						{
							nodeTemp = new Entity3D(double.Parse(nodeDefs[2], cult), double.Parse(nodeDefs[3], cult), double.Parse(nodeDefs[4], cult));
						}
						allNodes.Add(nodeTemp);
						allLines.Add(fileLines[i]);
					}
				}
                else if (fileLines[i].Contains("NODOFSOLID"))
				{
					allLines.Add(fileLines[i]);
					for (int j = 0; j < numberOfSolidElements; j++)
					{
						i++;
						string[] solidDefs = Utils.SplitArg(fileLines[i]);
						SolidElement elem = new SolidElement();
						elem.elemNumber = int.Parse(solidDefs[1], cult);
						elem.node1 = int.Parse(solidDefs[2], cult);
						elem.node2 = int.Parse(solidDefs[3], cult);
						elem.node3 = int.Parse(solidDefs[4], cult);
						elem.node4 = int.Parse(solidDefs[5], cult);
						// A zero fourth node marks a three-node element; this count later picks
						// the edge table in VoidFrontier.
						if (elem.node4 == 0)
							elem.numberOfNodes = 3;
						else
							elem.numberOfNodes = 4;
						elem.mat = int.Parse(solidDefs[6], cult);
						elem.epsrsolid = double.Parse(solidDefs[7], cult);
						allSolidElemsTemp.Add(elem);
						allLines.Add(fileLines[i]);
					}
				}
                else if (fileLines[i].Contains("VOID"))
				{
					allLines.Add(fileLines[i]);
					i++;
					List<VoidFrontier> theListOfVoids = new List<VoidFrontier>();
					int numOfVoids = 0;
					// Each line up to END_VOID names a solid element and one of its frontiers; the
					// element is found at its number minus one, so solid elements must be numbered
					// from 1 in listing order.
					for (; !fileLines[i].Contains("END_VOID"); i++)
					{
						numOfVoids++;
						string[] voidDefs = Utils.SplitArg(fileLines[i]);
						VoidFrontier vf = new VoidFrontier();
						int SolidElemNum = int.Parse(voidDefs[1], cult);
						vf.solidElement = allSolidElemsTemp[SolidElemNum - 1];
						vf.frontier = int.Parse(voidDefs[2], cult);
						theListOfVoids.Add(vf);
					}
					int numberOfFrontiers = theListOfVoids.Count;
					// An empty block makes this index throw. The first entry is written unchanged
					// and the walk starts from its first node.
					VoidFrontier anyVoid = theListOfVoids[0];
					int nextNode = anyVoid.GetFirstNodeOfFrontier();
					string newVoidString = "    ELEM    " + anyVoid.solidElement.elemNumber + "    " + anyVoid.frontier;
					allLines.Add(newVoidString);
					theListOfVoids.Remove(anyVoid);
					var altLines = new List<string>();
					// Each step takes a remaining frontier touching nextNode and moves to its
					// opposite end. Example: a start frontier spanning nodes 5 to 6 gives nextNode
					// 5; a frontier spanning 7 to 5 matches on its second node, so nextNode
					// becomes 7. If nothing touches nextNode, the lookup returns null and the next
					// dereference throws.
					for (int j = 2; j <= numberOfFrontiers; j++)
					{
						bool currentIndicatesFirstNode = false;
						anyVoid = ListExtensions.LookForNextFaceWithNodeNumber(theListOfVoids, nextNode, ref currentIndicatesFirstNode);
						if (currentIndicatesFirstNode)
							nextNode = anyVoid.GetSecondNodeOfFrontier();
						else
							nextNode = anyVoid.GetFirstNodeOfFrontier();
						// Remove goes through VoidFrontier.Equals, so the matched entry cannot be
						// picked again.
						theListOfVoids.Remove(anyVoid);
						newVoidString = "    ELEM    " + anyVoid.solidElement.elemNumber + "    " + anyVoid.frontier;
						allLines.Add(newVoidString);
						altLines.Add(newVoidString);
						// The side file, e.g. "secttemp.txt" for "sect.dat", is rewritten every
						// step and ends holding every chained line except the first; with a single
						// frontier it is never written.
						string altPath = Path.ChangeExtension(origFile, null) + "temp.txt";
						File.WriteAllLines(altPath, altLines);
					}
					allLines.Add(fileLines[i]);
					// FRTIERVOID keeps the largest entry count seen in any void block.
					if (numOfVoids > FRTIERVOID)
						FRTIERVOID = numOfVoids;
				}
                else if (fileLines[i].Contains("MATERIALS"))
				{
					allLines.Add(fileLines[i]);
					for (int j = 0; j < numberOfMaterials; j++)
					{
						i++;
						string[] matDefs = Utils.SplitArg(fileLines[i]);
						// A USER1 material is replaced by the non-blank lines of its file, each
						// prefixed with two tabs, plus a count header. For torsional input, or when
						// no User_Mat_File follows, the two lines are copied unchanged.
						if (matDefs[0].Contains("USER1") & !isTorsionalInputFile)
						{
							i++;
							string[] matString = Utils.SplitArg(fileLines[i]);
							if (matString[0].Contains("User_Mat_File"))
							{
								string matFile = matString[1];
								// The material file name is resolved against the folder of the
								// file being corrected.
								string MatFilePath = Path.GetDirectoryName(origFile) + "\\" + matFile;
								string[] onlyMatLines = File.ReadAllLines(MatFilePath);
								var matLines = new List<string>();
								int cnt = 0;
								for (int j2 = 0; j2 < onlyMatLines.Length; j2++)
								{
									if (!string.IsNullOrWhiteSpace(onlyMatLines[j2]))
									{
										cnt++;
										matLines.Add("\t\t" + onlyMatLines[j2]);
									}
								}
								allLines.Add("USER1  " + cnt);
								foreach (string oml in matLines)
									allLines.Add(oml);
							}
							else
							{
								allLines.Add(fileLines[i - 1]);
								allLines.Add(fileLines[i]);
							}
						}
						else
						{
							// Non-USER1 materials are likewise two lines, both copied.
							allLines.Add(fileLines[i]);
							i++;
							allLines.Add(fileLines[i]);
						}
					}
				}
				else
					allLines.Add(fileLines[i]);
			}
			List<string> finalLines = new List<string>();
			for (int i2 = 0; i2 < allLines.Count; i2++)
			{
                // The header is rewritten only after every void block has been read, since its
                // value depends on them. Example: a largest block of 37 entries gives 100, the
                // floor; 150 gives 150.
                if (allLines[i2].Contains("FRTIERVOID"))
				{
					if (FRTIERVOID < 100)
						FRTIERVOID = 100;
					string voids = "      FRTIERVOID     " + FRTIERVOID;
					finalLines.Add(voids);
				}
				else
					finalLines.Add(allLines[i2]);
			}
			// Output goes beside the input with the extension swapped, e.g. "sect.dat" to
			// "sect.in".
			string newInFile = Path.ChangeExtension(origFile, ".in");
			File.WriteAllLines(newInFile, finalLines);
		}
	}
}
