/*
 * Holds one beam element's record: an element number, four node numbers, a local axes number and a
 * section name and number, each kept in a private field behind a get/set property that stores
 * whatever it is given without checks.
 */
namespace TorToTemFix
{
    public class BeamElement
    {
        private int _elemNumber;
        private int _node1;
        private int _node2;
        private int _node3;
        private int _node4;
        private int _localAxesNumber;
        /// <summary>
        /// sectionName is kept next to sectionNumber with nothing tying the two together; either
        /// can be set alone.
        /// </summary>
        private string _sectionName;
        private int _sectionNumber;

        public int elemNumber
        {
            get { return _elemNumber; }
            set { _elemNumber = value; }
        }

        public int node1
        {
            get { return _node1; }
            set { _node1 = value; }
        }

        public int node2
        {
            get { return _node2; }
            set { _node2 = value; }
        }

        public int node3
        {
            get { return _node3; }
            set { _node3 = value; }
        }

        public int node4
        {
            get { return _node4; }
            set { _node4 = value; }
        }

        public int localAxesNumber
        {
            get { return _localAxesNumber; }
            set { _localAxesNumber = value; }
        }

        public string sectionName
        {
            get { return _sectionName; }
            set { _sectionName = value; }
        }

        public int sectionNumber
        {
            get { return _sectionNumber; }
            set { _sectionNumber = value; }
        }

    }
}
