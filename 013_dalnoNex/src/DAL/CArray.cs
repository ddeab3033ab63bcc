/*
 * Provides a resize for string arrays that keeps existing elements, and a name/value pair class
 * exposed to COM through an automatically generated dual interface.
 */
using System;

namespace dalnoNex.DAL
{
    class CArray
    {
        /// <summary>
        /// Allocates a new array of pviNewSize and copies pvsArray in from index 0, so resizing a
        /// 3-element array to 5 gives the three strings followed by two nulls; a size below the
        /// source length makes CopyTo throw, and that error is rethrown with the method name.
        /// </summary>
        public string[] ReDimPreserve(string[] pvsArray, int pviNewSize)
        {
            string[] sReturn = new string[0];
            try
            {
                sReturn = new string[pviNewSize];
                pvsArray.CopyTo(sReturn, 0);
                return sReturn;
            }
            catch (Exception ex)
            {
                throw new Exception("Error in " + System.Reflection.MethodBase.GetCurrentMethod().Name +
                    " : " + ex.Message);
            }
        }
        public CArray()
        {

        }

    }

    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class CParamValuePair
    {
        private string _Name;
        private string _Value;

        public CParamValuePair()
        {
            
        }

        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }
        public string Value
        {
            get { return _Value; }
            set { _Value = value; }
        }
    }
}
