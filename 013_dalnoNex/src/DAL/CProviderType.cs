/*
 * Converts between provider-type enum values and their names for COM callers. One direction maps
 * an integer to the upper-cased enum name. The other matches a string against every enum name,
 * ignoring case, and returns NONE when nothing matches. Any failure is rethrown as a plain
 * Exception that carries the method name.
 */
using System;
using System.Runtime.InteropServices;

namespace dalnoNex.DAL
{
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class CProviderType
    {
         #region Static Functions
		// ==============================
		// Public Static Methods
		// ==============================
        public static string ProviderTypeToString(int pviProviderType)
        {
            try
            {
                // The cast accepts any int. For a value that is not defined in the enum, GetName
                // returns null and ToUpper then throws, which the catch reports as an error.
                Constants.ProviderTypes x_PType = (Constants.ProviderTypes) pviProviderType;
                return System.Enum.GetName(typeof(Constants.ProviderTypes), x_PType).ToUpper();
            }
            catch(Exception oException)
            {
                throw new Exception("Error in ProviderTypeToString: " + oException.Message);
            }
        }
        public static Constants.ProviderTypes ProviderTypeFromString(string pvsProviderType)
        {
            string x_sName = "SQLSERVER";
            Constants.ProviderTypes x_PType;
            try
            {
                if (!string.IsNullOrEmpty(pvsProviderType))
                {
                    foreach (Constants.ProviderTypes PType in Enum.GetValues(typeof(Constants.ProviderTypes)))
                    {
                        x_sName = System.Enum.GetName(typeof(Constants.ProviderTypes), PType);
                        // The comparison ignores case, so "odbc", "ODBC" and "Odbc" all return
                        // ProviderTypes.ODBC; the first matching enum name wins.
                        if (string.Compare(pvsProviderType, x_sName, true) == 0)
                        {
                            return PType;
                        }
                    }
                }
                 // Reached for a null or empty input as well as for an unrecognised name, so
                 // callers receive NONE rather than an exception.
                 return Constants.ProviderTypes.NONE;
            }
            catch (Exception oException)
            {
                throw new Exception("Error in ProviderTypeFromString(" + pvsProviderType +  "): " + oException.Message);
            }
         }
 
        #endregion Static Functions
	}
}
