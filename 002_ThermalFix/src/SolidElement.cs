/*
 * Holds one solid element parsed from a NODOFSOLID line: its number, up to four node numbers, a
 * material number and a double value. Its value equality is what VoidFrontier.Equals builds on,
 * and List.Remove in Module1 goes through it.
 */
using Microsoft.VisualBasic.CompilerServices;
namespace ThermalFix
{
    public class SolidElement
    {
        
        /// <summary>
        /// Typed object; Module1 stores a boxed 3 or 4, and VoidFrontier compares it to 3
        /// late-bound.
        /// </summary>
        private object _numberOfNodes;
        private int _elemNumber;
        private int _node1;
        private int _node2;
        private int _node3;
        /// <summary>
        /// Zero here means the element has three nodes.
        /// </summary>
        private int _node4;
        /// <summary>
        /// Material number from column 6 of the element line.
        /// </summary>
        private int _mat;
        /// <summary>
        /// Parsed from column 7 with the invariant culture.
        /// </summary>
        private double _epsrsolid;
        public SolidElement()
        {
        }

        public object numberOfNodes
        {
            get
            {
                return _numberOfNodes;
            }

            set
            {
                _numberOfNodes = value;
            }
        }

        public int elemNumber
        {
            get
            {
                return _elemNumber;
            }

            set
            {
                _elemNumber = value;
            }
        }

        public int node1
        {
            get
            {
                return _node1;
            }

            set
            {
                _node1 = value;
            }
        }

        public int node2
        {
            get
            {
                return _node2;
            }

            set
            {
                _node2 = value;
            }
        }

        public int node3
        {
            get
            {
                return _node3;
            }

            set
            {
                _node3 = value;
            }
        }

        public int node4
        {
            get
            {
                return _node4;
            }

            set
            {
                _node4 = value;
            }
        }

        public int mat
        {
            get
            {
                return _mat;
            }

            set
            {
                _mat = value;
            }
        }

        public double epsrsolid
        {
            get
            {
                return _epsrsolid;
            }

            set
            {
                _epsrsolid = value;
            }
        }

        /// <summary>
        /// Any object that is not a SolidElement, including null, is unequal; two elements parsed
        /// from identical lines compare equal even as distinct objects.
        /// </summary>
        public override bool Equals(object obj)
        {
            SolidElement castExisting = obj as SolidElement;
            if (castExisting == null)
                return false;
            // Non-short-circuit AND over every field. numberOfNodes is compared late-bound, and an
            // unset numberOfNodes compares as Nothing.
            if (Operators.ConditionalCompareObjectEqual(castExisting.numberOfNodes, numberOfNodes, false) & castExisting.elemNumber == elemNumber & castExisting.node1 == node1 & castExisting.node2 == node2 & castExisting.node3 == node3 & castExisting.node4 == node4 & castExisting.mat == mat & castExisting.epsrsolid == epsrsolid)
                return true;
            return false;
        }
    }
}
