/*
 * Finds a remaining void frontier that touches a given node, letting Module1 chain the edges of a
 * void into order.
 */
using System.Collections.Generic;

namespace ThermalFix
{
    public static class ListExtensions
    {
        public static VoidFrontier LookForNextFaceWithNodeNumber(List<VoidFrontier> theList, int nodeNumber, ref bool firstOtherThanSecondNode)
        {
            foreach (VoidFrontier frontier in theList)
            {
                // The second node is tested before the first; the flag tells which end matched,
                // and null means no frontier touches the node.
                if (nodeNumber == frontier.GetSecondNodeOfFrontier())
                {
                    firstOtherThanSecondNode = false;
                    return frontier;
                }
                if (nodeNumber == frontier.GetFirstNodeOfFrontier())
                {
                    firstOtherThanSecondNode = true;
                    return frontier;
                }
            }
            return null;
        }
    }
}
