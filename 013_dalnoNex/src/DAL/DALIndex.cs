/*
 * Describes one database index for COM clients through an AutoDual class interface. It holds a
 * name, four flags (foreign, primary, required, unique) that all start false, and a VBA Collection
 * of fields obtained from a COM collection factory. DalIndexes stores these objects keyed by their
 * Name.
 */
using System.Runtime.InteropServices;

namespace dalnoNex.DAL
{
	[ClassInterface(ClassInterfaceType.AutoDual)]
	internal class DalIndex
	{
		public const int IX_UNIQUE = 2;
		public const int IX_PRIMARY = 2048;
		private VBACollectionFactory.CollectionFactory CF;
		private VBA.Collection _Fields;
		private bool _Foreign;
		private string _Name;
		private bool _Primary;
		private bool _Required;
		private bool _Unique;

		public DalIndex()
		{
			// Each instance gets its own empty collection from the factory, so Fields is not
			// shared between indexes and stays non-null until it is replaced.
			this.CF = new VBACollectionFactory.CollectionFactoryClass();
			this._Fields = ((VBACollectionFactory._CollectionFactory)this.CF).NewVBACollection();
			this._Foreign = false;
			this._Name = "";
			this._Primary = false;
			this._Required = false;
			this._Unique = false;
		}

		public DalIndex(string pvsName)
			: this()
		{
			// The chained constructor runs first, so the fields collection and flags are already
			// set when the name is assigned.
			this.Name = pvsName;
		}

		public VBA.Collection Fields
		{
			get
			{
				return this._Fields;
			}
			set
			{
				this._Fields = value;
			}
		}

		public bool Foreign
		{
			get
			{
				return this._Foreign;
			}
			set
			{
				this._Foreign = value;
			}
		}

		public string Name
		{
			get
			{
				return this._Name;
			}
			set
			{
				this._Name = value;
			}
		}

		public bool Primary
		{
			get
			{
				return this._Primary;
			}
			set
			{
				this._Primary = value;
			}
		}

		public bool Required
		{
			get
			{
				return this._Required;
			}
			set
			{
				this._Required = value;
			}
		}

		public bool Unique
		{
			get
			{
				return this._Unique;
			}
			set
			{
				this._Unique = value;
			}
		}
	}
}
