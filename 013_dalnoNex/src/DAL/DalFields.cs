/*
 * Keeps DalField objects in a VBA collection made through the collection factory, keyed by field
 * name.
 */
using System;
using System.Runtime.InteropServices;

namespace dalnoNex.DAL
{
	/// <summary>
	/// Summary description for DalFields.
	/// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class DalFields
    {
        VBACollectionFactory.CollectionFactory CF;
        VBA.Collection _Items;
        public VBA.Collection Items
        {
            get { return _Items; }
            set { _Items = value; }
        }
        public int Count
        {
            // Count asks the collection itself, so it follows whatever collection was last
            // assigned through Items.
            get { return _Items.Count(); }
        }
        public DalFields()
        {
            CF = new VBACollectionFactory.CollectionFactoryClass();
            _Items = CF.NewVBACollection();
        }
        /// <summary>
        /// Appends at the end with the field's name as key. A second field with the same name is
        /// rejected by the collection and rethrown wrapped.
        /// </summary>
        public void Append(DalField pvoField)
        {
            try
            {
                Object oVar = pvoField;
                Object oVar2 = pvoField.Name;
                Object oParam1 = Type.Missing;
                Items.Add(ref oVar, ref oVar2, ref oParam1, ref oParam1);
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }
    }
}
