/*
 * Represents one entry of a void block: an edge, or frontier, of a solid element, addressed by its
 * index within that element. The two getters turn the index into the edge's end nodes, which
 * ListExtensions and Module1 use to walk the void boundary from edge to edge. Equals lets
 * List.Remove drop a matched entry.
 */
using Microsoft.VisualBasic.CompilerServices;

namespace ThermalFix
{
    public class VoidFrontier
    {
        
        /// <summary>
        /// Edge index read from the void line; 1 to 3 for three-node elements and 1 to 4 otherwise,
        /// with any other value yielding node 0.
        /// </summary>
        private int _frontier;
        private SolidElement _solidElement;
        public VoidFrontier()
        {
        }

        public int frontier
        {
            get
            {
                return _frontier;
            }

            set
            {
                _frontier = value;
            }
        }

        public SolidElement solidElement
        {
            get
            {
                return _solidElement;
            }

            set
            {
                _solidElement = value;
            }
        }

        /// <summary>
        /// Frontier k starts at node k; for example, frontier 2 of any element returns node2.
        /// </summary>
        public int GetFirstNodeOfFrontier()
        {
            int currentNodeNumber;
            // Any numberOfNodes value other than 3 takes the four-node branch.
            if (Operators.ConditionalCompareObjectEqual(solidElement.numberOfNodes, 3, false))
            {
                if (frontier == 1)
                    currentNodeNumber = solidElement.node1;
                else if (frontier == 2)
                    currentNodeNumber = solidElement.node2;
                else if (frontier == 3)
                    currentNodeNumber = solidElement.node3;
                else
                {
                    currentNodeNumber = 0;
                }
            }
            else
            {
                if (frontier == 1)
                    currentNodeNumber = solidElement.node1;
                else if (frontier == 2)
                    currentNodeNumber = solidElement.node2;
                else if (frontier == 3)
                    currentNodeNumber = solidElement.node3;
                else if (frontier == 4)
                    currentNodeNumber = solidElement.node4;
                else
                {
                    currentNodeNumber = 0;
                }
            }
            return currentNodeNumber;
        }

        /// <summary>
        /// Frontier k ends at node k+1, wrapping to node1 after the last node: frontier 3 of a
        /// three-node element returns node1, while frontier 3 of a four-node element returns node4
        /// and its frontier 4 returns node1.
        /// </summary>
        public int GetSecondNodeOfFrontier()
        {
            int nextDirectionNodeNumber;
            if (Operators.ConditionalCompareObjectEqual(solidElement.numberOfNodes, 3, false))
            {
                if (frontier == 1)
                    nextDirectionNodeNumber = solidElement.node2;
                else if (frontier == 2)
                    nextDirectionNodeNumber = solidElement.node3;
                else if (frontier == 3)
                    nextDirectionNodeNumber = solidElement.node1;
                else
                {
                    nextDirectionNodeNumber = 0;
                }
            }
            else
            {
                if (frontier == 1)
                    nextDirectionNodeNumber = solidElement.node2;
                else if (frontier == 2)
                    nextDirectionNodeNumber = solidElement.node3;
                else if (frontier == 3)
                    nextDirectionNodeNumber = solidElement.node4;
                else if (frontier == 4)
                    nextDirectionNodeNumber = solidElement.node1;
                else
                {
                    nextDirectionNodeNumber = 0;
                }
            }
            return nextDirectionNodeNumber;
        }

        /// <summary>
        /// Equal when the frontier index matches and the elements compare equal by
        /// SolidElement.Equals, so separately parsed entries naming the same element and edge are
        /// equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            VoidFrontier castExisting = obj as VoidFrontier;
            if (castExisting == null)
                return false;
            if (castExisting.frontier == frontier & castExisting.solidElement.Equals(solidElement))
                return true;
            return false;
        }
    }
}
