using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace ThermalFix
{
    [StandardModule]
    public sealed class ListExtensions
    {
        /// <summary>
        /// Returns the first frontier in list order that touches nodeNumber, or null when none
        /// does. Its second node is tested before its first, so a frontier holding the node at both
        /// ends reports false.
        /// </summary>
        public static VoidFrontier LookForNextFaceWithNodeNumber(List<VoidFrontier> theList, int nodeNumber, ref bool firstOtherThanSecondNode)
        {
            foreach (VoidFrontier let in theList)
            {
                VoidFrontier localLet = let;
                bool flag2 = nodeNumber == localLet.GetSecondNodeOfFrontier();
                if (flag2)
                {
                    firstOtherThanSecondNode = false;
                    return localLet;
                }
                bool flag3 = nodeNumber == localLet.GetFirstNodeOfFrontier();
                if (flag3)
                {
                    firstOtherThanSecondNode = true;
                    return localLet;
                }
            }
            return null;
        }
    }
}
