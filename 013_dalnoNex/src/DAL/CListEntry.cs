/*
 * A name and integer ID pair exposed to COM through an automatically generated dual interface, so
 * both early- and late-bound COM clients can read and set either property.
 */
using System.Runtime.InteropServices;

namespace dalnoNex.DAL
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CListEntry
    {
        #region Class Member Declarations

        private string _name;
        private int _ID;

        #endregion Class Member Declarations


        #region Public Properties

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        public int ID
        {
            get { return _ID; }
            set { _ID = value; }
        }

        #endregion Public Properties


        #region Constructors

        /// <summary>
        /// The parameterless form produces an 'empty' entry: Name is null and ID is -1.
        /// </summary>
        public CListEntry()
        {
            this.Name = null;
            this.ID = -1;
        }
        public CListEntry(string pvsName, int priID)
        {
            this.Name = pvsName;
            this.ID = priID;
        }

        #endregion Constructors
    }
}
