/*
 * Holds a set of CDAL_Index objects in a VBA Collection, keyed by each index's name. The
 * constructor creates the empty collection, Count reports its size, and Append adds an index under
 * its Name. Items can also be replaced wholesale through its setter, in which case Count and
 * Append work on the new collection.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;

using VBA;
using VBACollectionFactory;

namespace dalnoNex.IDAL
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CDAL_Indexes
    {
        #region Class Member

        private Collection _Items;

        #endregion Class Member

        #region Properties

        public Collection Items
        {
            get { return _Items; }
            set { _Items = value; }
        }

        public int Count
        {
            // Assigning null to Items makes this throw.
            get { return _Items.Count(); }
        }

        #endregion Properties
        #region Constructors

        public CDAL_Indexes()
        {
            CollectionFactory CF = new CollectionFactory();
            _Items = CF.NewVBACollection();
        }

        #endregion Constructors

        #region Public Functions

        public void Append(CDAL_Index pvoIndex)
        {
            try
            {
                // This allows us to use named indicies.
                //
                // Note that a trappable error will occur if a
                // duplicate name or Key is used.
                object Item = pvoIndex;
                // The index's Name becomes the collection key, so indexes can later be looked up
                // by name. An empty Name is still passed as the key.
                object Key = pvoIndex.Name;
                // Missing.Value for the Before and After arguments makes the COM Add treat them as
                // omitted, so the item goes at the end.
                object arg3 = System.Reflection.Missing.Value;
                object arg4 = System.Reflection.Missing.Value;
                _Items.Add(ref Item, ref Key, ref arg3, ref arg4);
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name + " : " + ex.Message);
            }
        }

        #endregion Public Functions
    }
}
