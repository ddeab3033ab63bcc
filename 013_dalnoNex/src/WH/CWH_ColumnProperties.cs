/*
 * Removes every WH_ColumnProperties row for one table through the given provider. A null name
 * becomes empty, single quotes are doubled inside the SQL literal, and any failure is silently
 * swallowed.
 */
using System;

using dalnoNex.IDAL;
namespace dalnoNex.WH
{
    class CWH_ColumnProperties
    {
        public static void TableDelete(IRALProvider proProvider, string pvsTableName)
        {
            try
            {
                // Doubling quotes keeps the name inside the literal, so Cust'X becomes 'Cust''X'.
                string qry = "DELETE FROM WH_ColumnProperties WHERE TableName = '" + (pvsTableName ?? "").Replace("'", "''") + "'";
                proProvider.Execute(qry);
            }
            catch { }           
        }
    }
}
