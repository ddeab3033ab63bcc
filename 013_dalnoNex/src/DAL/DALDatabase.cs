/*
 * Groups a fields, an indexes and a tabledefs collection; of these, only Tabledefs can be reached
 * from outside the class.
 */
namespace dalnoNex.DAL
{
	/// <summary>
	/// Summary description for DALDatabase.
	/// </summary>	
    internal class DalDatabase
    {
        private DalFields _Fields;
        private DalIndexes _Indexes;
        private DalTabledefs _Tabledefs;
        private DalFields Fields
        {
            get { return _Fields; }
            set { _Fields = value; }
        }
        private DalIndexes Indexes
        {
            get { return _Indexes; }
            set { _Indexes = value; }
        }
        public DalTabledefs Tabledefs
        {
            get { return _Tabledefs; }
            set { _Tabledefs = value; }
        }
        /// <summary>
        /// The constructor leaves all three collections null until they are assigned.
        /// </summary>
        public DalDatabase()
        {
        }
    }
}
