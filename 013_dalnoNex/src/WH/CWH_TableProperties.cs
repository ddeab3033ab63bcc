/*
 * Removes a table's WH_TableColumns rows and then its WH_TableProperties row. Names are quoted the
 * same way as in the other WH helpers, and every exception is discarded so the caller never sees
 * an error.
 */
using System;

using System.Windows.Forms;

using dalnoNex.IDAL;

namespace dalnoNex.WH
{
    class CWH_TableProperties
    {

        #region Public Functions

        public static void TableDelete(IRALProvider proProvider, string pvsTableName)
        {
            try
            {
                // The column rows go first. Because that helper swallows its own errors, the
                // WH_TableProperties delete still runs even if this one fails. WH_ColumnProperties
                // rows are not touched here.
                CWH_TableColumns.TableDelete(proProvider, pvsTableName);

                string qry = "DELETE FROM WH_TableProperties WHERE TableName = '" + (pvsTableName ?? "").Replace("'", "''") + "'";
                proProvider.Execute(qry);
            }
            catch { }           
        }

        #endregion Public Functions
    }
}
