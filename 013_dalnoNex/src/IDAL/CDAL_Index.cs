/*
 * Describes one database index for COM clients: its name, the fields it covers (held in a VBA
 * Collection), and flags for foreign, primary, required and unique. The default constructor
 * creates the empty field collection through the VBA collection factory. The named constructor
 * chains to it, so every instance starts with a usable, empty Fields collection and all flags
 * false.
 */
using System.Runtime.InteropServices;

using VBA;
using VBACollectionFactory;

namespace dalnoNex.IDAL
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CDAL_Index
    {
        #region Public Const's

        /// <summary>
        /// Public numeric flag values offered alongside the boolean properties; this class never
        /// reads them itself.
        /// </summary>
        public const int IX_UNIQUE = 2;
        public const int IX_PRIMARY = 2048;

        #endregion Public Const's
        #region Class Members

        /// <summary>
        /// Kept on the instance after construction; it is only used to create the initial Fields
        /// collection.
        /// </summary>
        private CollectionFactory CF;
        private Collection _Fields;
        private bool _Foreign;
        private string _Name;
        private bool _Primary;
        private bool _Required;
        private bool _Unique;

        #endregion Class Members
        #region Properties

        //  Jet only -----------------
        public Collection Fields
        {
            get { return _Fields; }
            set { _Fields = value; }
        }
        //  Jet only -----------------
        public bool Foreign
        {
            get { return _Foreign; }
            set { _Foreign = value; }
        }

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        public bool Primary
        {
            get { return _Primary; }
            set { _Primary = value; }
        }

        // Always true in Oracle.
        // True | False
        // Default = False
        public bool Required
        {
            get { return _Required; }
            set { _Required = value; }
        }

        public bool Unique
        {
            get { return _Unique; }
            set { _Unique = value; }
        }


        #endregion Properties
        #region Constructors

        public CDAL_Index()
        {
            // The factory is needed because the VBA Collection is a COM object; it supplies the
            // empty collection that Fields starts with.
            CF = new CollectionFactoryClass();
            _Fields = CF.NewVBACollection();
            _Foreign = false;
            _Name = "";
            _Primary = false;
            _Required = false;
            _Unique = false;
        }

        // Initializes a new instance of class with specified name.
        public CDAL_Index(string pvsName) : this()
        {
            // Runs after the chained default constructor, so Fields is already an empty collection
            // and the flags are already false when the name is set.
            this.Name = pvsName;
        }

        #endregion Constructors
    }
}
