/*
 * Pairs a text label with an integer data value as a plain item with two settable properties.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;


namespace dalnoNex.DAL
{
    /// <summary>
    /// Summary description for CFlexListEntry.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CFlexListEntry
    {
        //members for our class
        private String _label;
        private int _data;

        public String Label
        {
            get { return _label; }
            set { _label = value; }
        }

        public int Data
        {
            get { return _data; }
            set { _data = value; }
        }

        /// <summary>
        /// Without arguments, the entry has a null label and data -1.
        /// </summary>
        public CFlexListEntry()
        {
            Label = null;
            Data = -1; 
        }

        public CFlexListEntry( String pvsLabel, int priData )
        {
            Label = pvsLabel;
            Data = priData; 
        }

    }
}
