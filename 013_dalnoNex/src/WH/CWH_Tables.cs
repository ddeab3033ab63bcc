/*
 * Deletes a table's WH_Tables row after CWH_TableColumns.TableDelete clears its column records;
 * any exception is caught and discarded.
 */
using System;
using VBA;
using VBACollectionFactory;

namespace dalnoNex.WH
{
    class CWH_Tables
    {

        public static void TableDelete(dalnoNex.IDAL.IRALProvider proProvider, string pvsTableName){
            try{
                CWH_TableColumns.TableDelete(proProvider, pvsTableName);

                // A null name becomes empty, and single quotes are doubled so the name stays one
                // SQL string literal.
                string lvsSql = "DELETE FROM WH_Tables WHERE TableName = '" + (pvsTableName ?? "").Replace("'", "''") + "'";
                proProvider.Execute(lvsSql);
            }catch(Exception e){; }
        }
    }
}
