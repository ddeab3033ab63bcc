/*
 * COM-visible schema descriptions. CDAL_Table holds a name and a VBA Collection of indexes;
 * CDAL_Relation holds a name, table, foreign table and a VBA Collection of fields; CDAL_Relations
 * keeps relations in a VBA Collection keyed by name. Each constructor gets fresh VBA collections
 * from CollectionFactory and starts string properties at "". CDAL_Relations also implements
 * IEnumerable, and its enumerator turns a zero-based position into the one-based index that VBA
 * collections use.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using VBACollectionFactory;
using VBA;

namespace dalnoNex.IDAL
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CDAL_Table
    {
        #region Variables
        /// <summary>
        /// Kept as a field, though only the constructor uses it, to create _Indexes.
        /// </summary>
        private CollectionFactory CF;
        #endregion

        #region Properties
        private VBA.Collection _Indexes;
        public VBA.Collection Indexes
        {
            get { return _Indexes; }
            set { _Indexes = value; }
        }

        private string _Name;
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }
        #endregion

        /// <summary>
        /// The one-argument constructor chains here first, so Indexes holds a collection after
        /// construction unless replaced through its setter.
        /// </summary>
        public CDAL_Table()
        {
            CF = new CollectionFactory();
            _Indexes = CF.NewVBACollection();
            _Name = "";
        }

        /// <summary>
        /// Parameterized constructor to initialize different properties with the provided values
        /// </summary>
        /// <param name="pvsName">string</param>
        public CDAL_Table(string pvsName)
            : this()
        {
            this.Name = pvsName;
        }

    }

    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CDAL_Relation
    {
        #region Variables
        private CollectionFactory _CF;
        #endregion

        #region Properties
        private VBA.Collection _Fields;
        public VBA.Collection Fields
        {
            get { return _Fields; }
            set { _Fields = value; }
        }

        private string _ForeignTable;
        public string ForeignTable
        {
            get { return _ForeignTable; }
            set { _ForeignTable = value; }
        }

        private string _Name;
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        private string _Table;
        public string Table
        {
            get { return _Table; }
            set { _Table = value; }
        }
        #endregion

        public CDAL_Relation()
        {
            _CF = new CollectionFactory();
            // Fields starts as an empty collection.
            _Fields = _CF.NewVBACollection();

            _ForeignTable = "";
            _Name = "";
            _Table = "";
        }

        /// <summary>
        /// Parameterized constructor to initialize different properties with the provided values
        /// </summary>
        /// <param name="pvsName">string</param>
        public CDAL_Relation(string pvsName)
            : this()
        {
            // Sets the field directly, while the three-argument constructor goes through the
            // properties; both reach the same values.
            _Name = pvsName;
        }

        /// <summary>
        /// Parameterized constructor to initialize different properties with the provided values
        /// </summary>
        /// <param name="pvsName">string</param>
        /// <param name="pvsTable">string</param>
        /// <param name="pvsForeignTable">string</param>
        public CDAL_Relation(string pvsName, string pvsTable, string pvsForeignTable)
            : this()
        {
            this.Name = pvsName;
            this.Table = pvsTable;
            this.ForeignTable = pvsForeignTable;
        }
    }

    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CDAL_Relations : System.Collections.IEnumerable
    {
        #region Properties
        private VBA.Collection _Items;
        public VBA.Collection Items
        {
            get { return _Items; }
            set { _Items = value; }
        }

        public int Count
        {
            // Asks the VBA Collection on each call, so the count includes items appended later.
            get { return _Items.Count(); }
        }
        #endregion

        public CDAL_Relations()
        {
            CollectionFactory CF = new CollectionFactory();
            _Items = CF.NewVBACollection();
        }

        /// <summary>
        /// Adds the relation keyed by its Name. A VBA Collection refuses a key it already holds, so
        /// appending a second relation with the same Name raises an error, which comes back
        /// rewrapped with this method's name.
        /// </summary>
        public void Append(CDAL_Relation pvoRelation)
        {
            try
            {
                // Item and key are boxed into object locals because the interop Add takes every
                // argument by ref.
                object Item = (CDAL_Relation)pvoRelation;
                object strRelationName = pvoRelation.Name;
                // Missing.Value fills the optional Before and After arguments, so the relation is
                // appended at the end.
                object missing = System.Reflection.Missing.Value;

                Items.Add(ref Item, ref strRelationName, ref missing, ref missing);
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        /// <summary>
        /// Implemented explicitly, so foreach works even though GetEnumerator is not a public
        /// member of CDAL_Relations.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return new CDAL_RelationsEnumerator(this);
        }

        public class CDAL_RelationsEnumerator : System.Collections.IEnumerator
        {
            private VBA.Collection _Items;
            /// <summary>
            /// -1 places the enumerator before the first item until MoveNext is called.
            /// </summary>
            private int _pos = -1;

            /// <summary>
            /// Leaves _Items null, so MoveNext on an instance made this way fails.
            /// </summary>
            public CDAL_RelationsEnumerator()
            {
            }

            public CDAL_RelationsEnumerator(CDAL_Relations pvoCollection)
            {
                // Holds the same collection object, so items appended during enumeration are seen
                // by later MoveNext calls.
                _Items = pvoCollection._Items;
            }

            ~CDAL_RelationsEnumerator()
            {
                _Items = null;
                GC.Collect();
            }

            public object Current
            {
                get
                {
                    // VBA Collection indexes start at 1: position 0 reads Item(1), and position 2
                    // reads Item(3).
                    object index = _pos + 1;
                    return _Items.Item(ref index);
                }
            }

            public bool MoveNext()
            {
                try
                {
                    _pos++;
                    // Count is re-read on each call; with 2 items, MoveNext returns true at
                    // positions 0 and 1 and false at 2.
                    return _pos < _Items.Count();
                }
                catch (Exception ex)
                {
                    throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
                }
            }

            public void Reset()
            {
                _pos = -1;
            }
        }
    }
}
