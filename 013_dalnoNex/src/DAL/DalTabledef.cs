/*
 * Describes one table as a name plus its field and index collections; the default constructor
 * creates both collections empty, so Fields and Indexes are non-null unless a caller assigns null.
 */
namespace dalnoNex.DAL
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    class DalTabledef
    {
        private DalFields _Fields;
        private DalIndexes _Indexes;
        private string _Name;

        public DalFields Fields
        {
            get { return _Fields; }
            set { _Fields = value; }
        }
        public DalIndexes Indexes
        {
            get { return _Indexes; }
            set { _Indexes = value; }
        }

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public DalTabledef()
        {
            _Fields = new DalFields();
            _Indexes = new DalIndexes();
            _Name = "";
        }

        /// <summary>
        /// Chains to the parameterless constructor first, so the collections exist before the name
        /// is set.
        /// </summary>
        public DalTabledef(string pvsName) : this()
        {
            Name = pvsName;
        }
    }
}
