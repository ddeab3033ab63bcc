/*
 * Keeps DalIndex objects in a VBA Collection keyed by index name; the collection is created empty
 * in the constructor, and Count reads its size through the COM interface.
 */
using System.Runtime.InteropServices;
using System.Reflection;
using System;

namespace dalnoNex.DAL
{
	[ClassInterface(ClassInterfaceType.AutoDual)]
	internal class DalIndexes
	{
		private VBA.Collection _Items;

		public VBA.Collection Items
		{
			get
			{
				return this._Items;
			}
			set
			{
				this._Items = value;
			}
		}

		public int Count
		{
			get
			{
				return ((VBA._Collection)this._Items).Count();
			}
		}

		public DalIndexes()
		{
			VBACollectionFactory.CollectionFactory collectionFactory = new VBACollectionFactory.CollectionFactoryClass();
			this._Items = ((VBACollectionFactory._CollectionFactory)collectionFactory).NewVBACollection();
		}

		public void Append(DalIndex pvoIndex)
		{
			try
			{
				// Before and After are passed as Missing.Value so the item goes to the end. Adding
				// a second index whose Name is already used as a key makes the collection raise an
				// error, which is rethrown as "Error in Append : ..." followed by the message.
				object Item = pvoIndex;
				object Key = pvoIndex.Name;
				object Before = Missing.Value;
				object After = Missing.Value;
				((VBA._Collection)this._Items).Add(ref Item, ref Key, ref Before, ref After);
			}
			catch (Exception exception)
			{
				throw new Exception("Error in " + MethodBase.GetCurrentMethod().Name + " : " + exception.Message);
			}
		}
	}
}
