/*
 * Keeps DalTabledef objects in a VBA Collection created through a COM collection factory, and
 * reads them back either by string key or by zero-based integer position. Append stores each
 * definition under its own Name. The Add overloads pass System.Reflection.Missing.Value for the
 * COM optional arguments they leave out.
 */
using System;
using VBA;
using VBACollectionFactory;

namespace dalnoNex.DAL
{
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    internal class DalTabledefs
    {
        internal Collection _Items;

        public DalTabledef Item(object pvoItemIndex)
        {
            // Types are matched exactly, so only string and int are accepted: a long or short
            // index reaches the NotSupportedException, and a null index fails on GetType.
            if (pvoItemIndex.GetType() == Type.GetType("System.String"))
            {
                return (DalTabledef)_Items.Item(ref pvoItemIndex);
            }
            else if(pvoItemIndex.GetType() == Type.GetType("System.Int32"))
            {
                // The VBA Collection counts from 1, so the zero-based index is shifted by one:
                // index 0 reads item 1, and index 2 reads item 3.
                int i = (int)pvoItemIndex+1;
                object o = i;
                return (DalTabledef)_Items.Item(ref o);
            }else
            {
                throw new NotSupportedException("Cannot Index collection by " + pvoItemIndex.GetType().ToString());
            }
        }
        public DalTabledefs()
        {
            CollectionFactory CF;
            CF = new CollectionFactoryClass();
            _Items = CF.NewVBACollection();
        }
        public void Add(ref object proItem)
        {
            object oKey = System.Reflection.Missing.Value;
            object oBeforeIndex = System.Reflection.Missing.Value;
            object oAfterIndex = System.Reflection.Missing.Value;

            _Items.Add(ref proItem, ref oKey, ref oBeforeIndex, ref oAfterIndex);
        }

        public void Add(ref DalTabledef proItem, string pvsItemKey)
        {
            object oBeforeIndex = System.Reflection.Missing.Value;
            object oAfterIndex = System.Reflection.Missing.Value;
            object oItem = (object)proItem;
            object oKey = (object)pvsItemKey;
            _Items.Add(ref oItem, ref oKey, ref oBeforeIndex, ref oAfterIndex);
        }

        public void Append(DalTabledef pvoTabledef)
        {
            try
            {
                // The Name becomes the collection key, so two definitions with the same name
                // cannot both be appended; the collection's error is rethrown with its message
                // placed before the method name.
                Add(ref pvoTabledef, pvoTabledef.Name);
            }
            catch (System.Exception ex)
            {
                throw new Exception("Error:" + ex.Message + " : " + System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
    }
}
