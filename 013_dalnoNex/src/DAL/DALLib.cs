/*
 * Provides static helpers that turn schema metadata rows into COM collections and that build SQL
 * text. BuildTableIndexes and BuildRelations walk a DataTable whose rows are grouped by table and
 * index, or by relation. They fold consecutive rows into VBA collections of IDAL table, index,
 * relation and field objects, each keyed by name. The SQL helpers format literal values, column
 * type definitions and delimited lists. The SQL_ constants carry their own spaces so they can be
 * joined directly. Every method that catches an exception rethrows a plain Exception prefixed with
 * its own name.
 */
using System;
using System.Data.OleDb;
using System.Globalization;


namespace dalnoNex.DAL
{
    public class DALLib
    {
        //============================================================
        //CONSTANTS
        internal static String SQL_AND = " AND ";
        /// <summary>
        /// Keywords carry the spaces they need. For example, SQL_SELECT + "Name" + SQL_FROM + "T" +
        /// SQL_WHERE + "Id = 1" yields "SELECT Name FROM T WHERE Id = 1" with no separators added.
        /// </summary>
        internal static String SQL_CREATE = "CREATE ";
        internal static String SQL_DATABASE = "DATABASE ";
        internal static String SQL_DELETE = "DELETE FROM ";
        internal static String SQL_DROP = "DROP ";  
        internal static String SQL_FROM = " FROM ";
        internal static String SQL_INSERT = "INSERT INTO ";  
        internal static String SQL_LIKE = " LIKE "; 
        /// <summary>
        /// The % wildcard, for building a pattern to put after SQL_LIKE, such as " LIKE 'ab%'".
        /// </summary>
        internal static String SQL_LIKE_ALL = "%"; 
        internal static String SQL_OR = " OR "; 
        internal static String SQL_SELECT = "SELECT "; 
        internal static String SQL_SET = " SET ";   
        internal static String SQL_TABLE = "TABLE "; 
        internal static String SQL_UPDATE = "UPDATE ";
        internal static String SQL_VALUES = " VALUES ";
        internal static String SQL_WHERE = " WHERE "; 

        /// <summary>
        /// ToSqlType tests this bit in a field's attributes to decide on IDENTITY and NOT NULL.
        /// </summary>
        private const int DB_AUTO_INCR_FIELD = 16;

        //============================================================

        public static VBA.Collection BuildTableIndexes(System.Data.DataTable oDataTable)
        {
            // Expects each row to hold the table name in column 0, the index name in 1, index
            // flags in 2, the field name in 3 and field order flags in 4. Rows of one table, and
            // within it rows of one index, must be consecutive. A table or index is only closed
            // and added when the next row's name differs. A table name that reappears later
            // therefore starts a second table with the same key, which the returned collection
            // rejects as a duplicate.
            try
            {
                VBACollectionFactory.CollectionFactory CF = new VBACollectionFactory.CollectionFactoryClass();
                VBA.Collection Temp;
                Temp = CF.NewVBACollection();
                dalnoNex.IDAL.CDAL_Field oField = new dalnoNex.IDAL.CDAL_Field();
                dalnoNex.IDAL.CDAL_Index oIndex = new dalnoNex.IDAL.CDAL_Index();
                dalnoNex.IDAL.CDAL_Table oTable = new dalnoNex.IDAL.CDAL_Table();
                int Flags = 0;
                string IndexName = ""; String TableName = "";
                object vntIndex, vntName, vntKey, vntBefore;
                // Both trailing Add arguments are Type.Missing, filling Add's Before and After
                // slots, so each Add below appends at the end with the item's name as its key.
                vntKey = Type.Missing; vntBefore = Type.Missing;
                // With no rows, the loop is skipped and an empty collection is returned. The
                // closing Adds after the loop must not run then, since no table or index was
                // started.
                if (oDataTable.Rows.Count > 0)
                {
                    foreach( System.Data.DataRow oRow in oDataTable.Rows )
                    {
                        // A new table name closes the previous table: its open index is added to
                        // it, and the table is added to Temp under its name. The TableName check
                        // skips this on the first row, when nothing is open yet.
                        if (oRow.ItemArray[0].ToString() != TableName)
                        {
                            if (TableName != "")
                            {
                                //add this index to the indexes collection for the open table
                                vntIndex = oIndex; vntName = oIndex.Name;
                                oTable.Indexes.Add(ref vntIndex, ref vntName, ref vntKey, ref vntBefore);
                                //add this table item to the tableDef collection
                                vntIndex = oTable; vntName = oTable.Name;
                                Temp.Add(ref vntIndex, ref vntName, ref vntKey, ref vntBefore);
                            }
                            //First get the next Table Name and start with a new table
                            TableName = oRow.ItemArray[0].ToString();
                            //Create a new instance of the table
                            oTable = new dalnoNex.IDAL.CDAL_Table(TableName);
                            //store the next index name
                            IndexName = oRow.ItemArray[1].ToString();
                            //create a new index for this table
                            oIndex = new dalnoNex.IDAL.CDAL_Index(IndexName);
                            //set key properties for this index
                            Flags = (int)oRow.ItemArray[2];
                            // The unboxing casts need columns 2 and 4 to hold Int32 values. Flag
                            // bit 0x800 marks Primary and 0x02 marks Unique, so a value of 0x802
                            // sets both.
                            if ((Flags & 0x800) > 0)
                                oIndex.Primary = true;
                            if ((Flags & 0x02) > 0)
                                oIndex.Unique = true;
                            //Add the first field to the index collection for this index
                            oField = new dalnoNex.IDAL.CDAL_Field(oRow.ItemArray[3].ToString());
                            //set the Order property
                            Flags = (int)oRow.ItemArray[4];

                            // Any non-zero order value sets the field's Attributes to 1; zero
                            // leaves the field as constructed.
                            if (Flags != 0)
                                oField.Attributes = 1;

                            //Append a new field to the index's field collection
                            vntIndex = oField; vntName = oField.Name;
                            oIndex.Fields.Add(ref vntIndex, ref vntName, ref vntKey, ref vntBefore);

                        }//finished with a new table name and index, first field entry


                        else
                        {
                            // Same table but a different index name: the open index is added to
                            // the table and a new one is started. The field from this row then
                            // joins whichever index is open.
                            if (oRow.ItemArray[1].ToString() != IndexName)
                            {
                                if (IndexName != "")
                                {
                                    //add this index to the indexes collection for the open table
                                    vntIndex = oIndex; vntName = oIndex.Name;
                                    oTable.Indexes.Add(ref vntIndex, ref vntName, ref vntKey, ref vntBefore);
                                }
                                //store the next index name
                                IndexName = oRow.ItemArray[1].ToString();
                                //create a new index for this table
                                oIndex = new dalnoNex.IDAL.CDAL_Index(IndexName);
                                //set key properties for this index
                                Flags = (int)oRow.ItemArray[2];

                                if ((Flags & 0x800) > 0)
                                    oIndex.Primary = true;

                                if ((Flags & 0x02) > 0)
                                    oIndex.Unique = true;

                              

                            }
                            //add a new field to this index every loop   
                            oField = new dalnoNex.IDAL.CDAL_Field(oRow.ItemArray[3].ToString());
                            //set the Order property
                            Flags = (int)oRow.ItemArray[4];

                            if (Flags != 0)
                                oField.Attributes = 1;

                            //Append a new field to the index's field collection
                            vntIndex = oField; vntName = oField.Name;
                            oIndex.Fields.Add(ref vntIndex, ref vntName, ref vntKey, ref vntBefore);
                        }//Added another field to the index collection


                    }//finished with the foreach statement

                    //add the last index to the collection
                    vntIndex = oIndex; vntName = oIndex.Name;
                    // For example, rows (T1,PK,ID), (T1,PK,Code), (T1,IX,Name), (T2,PK,ID) give T1
                    // with PK[ID,Code] and IX[Name], then T2 with PK[ID]. T1 was added when T2's
                    // first row arrived, but T2's index and table are only added here.
                    oTable.Indexes.Add(ref vntIndex, ref vntName, ref vntKey, ref vntBefore);

                    //add the last tabledef to the collection
                    vntIndex = oTable; vntName = oTable.Name;
                    Temp.Add(ref vntIndex, ref vntName, ref vntKey, ref vntBefore);

                }//finished, if there are rows

                //Collection object to return to calling method
                return Temp;

            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }

        
        /// <summary>
        /// Folds rows into CDAL_Relation objects. Column 0 holds the relation name, 1 the foreign
        /// table and 3 the table, and columns 2 and 4 build each field. Rows of one relation must
        /// be consecutive, because a relation is appended only when the next row carries a
        /// different name, or after the loop for the last one.
        /// </summary>
        public static VBA.Collection BuildRelations(System.Data.DataTable pvoRelationsTable)
        {
            try
            {
                VBACollectionFactory.CollectionFactory CF = new VBACollectionFactory.CollectionFactoryClass();
                VBA.Collection Coll,ReturnColl;
                Coll = CF.NewVBACollection();
                dalnoNex.IDAL.CDAL_Relation oRelation = new dalnoNex.IDAL.CDAL_Relation();
                String VarRelationName = "";
                object vntName, vntRelationKey;
                object vntKey = Type.Missing; object vntBefore = Type.Missing;
                dalnoNex.IDAL.CDAL_Field oField;
                // An empty table skips the loop and returns an empty collection.
                if (pvoRelationsTable.Rows.Count > 0)
                {
                    foreach( System.Data.DataRow oRow in pvoRelationsTable.Rows)
                    {
                        if (oRow.ItemArray[0].ToString() != VarRelationName)
                        {
                            // On the first row, VarRelationName is still "", so there is no
                            // relation to append yet.
                            if (VarRelationName != "")
                            {
                                //append the newly created relation
                                vntName = oRelation; vntRelationKey = VarRelationName;
                                Coll.Add(ref vntName, ref vntRelationKey, ref vntKey, ref vntBefore);
                            }
                            //get the new relation name
                            VarRelationName = oRow.ItemArray[0].ToString();
                            //create a new instance of a relation - initialize with reference + foreigntable name
                            oRelation = new dalnoNex.IDAL.CDAL_Relation(VarRelationName);
                            oRelation.Table = oRow.ItemArray[3].ToString();
                            oRelation.ForeignTable = oRow.ItemArray[1].ToString();
                            //append the first field to the relation
                            oField = new dalnoNex.IDAL.CDAL_Field(oRow.ItemArray[2].ToString(), oRow.ItemArray[4].ToString());
                            vntName = oField; object strTemp = oField.Name;
                            oRelation.Fields.Add(ref vntName, ref strTemp, ref vntKey, ref vntBefore);
                        }
                        else
                        {
                            //add a new field to relation + keep looping
                            oField = new dalnoNex.IDAL.CDAL_Field(oRow.ItemArray[2].ToString(), oRow.ItemArray[4].ToString());
                            vntName = oField; object strTemp = oField.Name;
                            oRelation.Fields.Add(ref vntName, ref strTemp, ref vntKey, ref vntBefore);
                        }
                    }//end foreach

                    //append the last relation
                    vntName = oRelation; vntRelationKey = oRelation.Name;
                    // The final relation is only appended here, since no later row triggers the
                    // change-of-name branch for it.
                    Coll.Add(ref vntName, ref vntRelationKey, ref vntKey, ref vntBefore);
                }

                // ReturnColl refers to the same collection as Coll; no copy is made.
                ReturnColl = Coll;
                return ReturnColl;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }


        /// <summary>
        /// Date and time in the US order (month/day/year) that the database reads, whatever the thread's culture.
        /// </summary>
        public static string ToSqlDate(DateTime pvdValue)
        {
            // InvariantCulture fixes the "/" and ":" separators and the AM/PM designator. M, d and
            // h drop leading zeros, while mm and ss keep two digits.
            return pvdValue.ToString("M/d/yyyy h:mm:ss tt", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Turns a value into SQL literal text, checking the types in order: bool, string,
        /// DateTime, then anything else.
        /// </summary>
        public static string ToSqlParam(object pvoValue)
        {
            try
            {
                if (pvoValue is bool)
                {
                    // Booleans become the numbers 1 and 0, not words.
                    if ((bool)pvoValue)
                        return "1";
                    else
                        return "0";
                }
                if (pvoValue is string)
                    return "'" + pvoValue.ToString().Replace("'", "''") + "'";
                if (pvoValue is DateTime)
                    return "#" + ToSqlDate((DateTime)pvoValue) + "#";
                // Other types, numbers included, use their own ToString() without quotes. A null
                // value fails here and comes back as the wrapped exception.
                return pvoValue.ToString();
            }
            catch(Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }

        /// <summary>
        /// Builds a column definition in this order: type, then IDENTITY, then NULL or NOT NULL,
        /// then an optional DEFAULT clause. For example, dbLong with the auto-increment bit set and
        /// an empty default gives "[int] IDENTITY(1,1)  NOT NULL ", because auto-increment also
        /// forces NOT NULL.
        /// </summary>
        public static string ToSqlType(
            Constants.DataTypeEnum pveDaoDataType,
            int pviSize,
            int pviAttributes,
            bool pvbRequired,
            object pvoDefaultValue)
        {
            string pvoDefault;
            try
            {
                string strSqlType = "";            
                //Type
                switch( (int) pveDaoDataType)
                {
                    case (int) Constants.DataTypeEnum.dbBoolean:
                        strSqlType = "[bit] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbDateTime:
                        strSqlType = "[datetime] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbDouble:
                        strSqlType = "[float] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbInteger:
                        strSqlType = "[smallint] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbLong:
                        strSqlType = "[int] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbLongBinary:
                        strSqlType = "[image] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbMemo:
                        strSqlType = "[ntext] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbSingle:
                        strSqlType = "[real] ";
                        break;
                    case (int) Constants.DataTypeEnum.dbText:
                        // Only text columns use the size. Size 50 gives "[nvarchar] (50)" with no
                        // trailing space, and the NULL clause that follows starts with its own
                        // space.
                        strSqlType= "[nvarchar] (" + pviSize.ToString() + ")";
                        break;
                    default:
                        // Type codes outside the listed ones still produce text, "[unknown] ",
                        // instead of an exception.
                        strSqlType = "[unknown] ";
                        break;
                }

                //Autoincrement
                if ((pviAttributes & DB_AUTO_INCR_FIELD) > 0)
                    strSqlType += "IDENTITY(1,1) ";

                //Required
                if ( pvbRequired || (pviAttributes & DB_AUTO_INCR_FIELD) > 0)
                    strSqlType += " NOT NULL ";
                else
                    strSqlType += " NULL ";

                //DefaultValue
                if ((string)pvoDefaultValue != "")
                {
                    // The cast in the test above requires pvoDefaultValue to be a string, and ""
                    // means no DEFAULT clause at all.
                    pvoDefault = pvoDefaultValue.ToString();
                    strSqlType += "DEFAULT (";
                    switch((int) pveDaoDataType)
                    {
                        case (int) Constants.DataTypeEnum.dbBoolean:
                            // Double quotes are stripped first. Only "0" gives (0); any other
                            // default, such as "True" or "-1", gives (1).
                            if(pvoDefault.Replace("\"","") == "0")
                                strSqlType += "(0)";
                            else
                                strSqlType += "(1)";
                            break;
                        case (int) Constants.DataTypeEnum.dbDateTime:
                            // Date, memo and text defaults are quoted after removing double quotes
                            // and doubling single quotes.
                            strSqlType += "'" + pvoDefault.Replace("\"","").Replace("'", "''") + "'";
                            break;
                        case (int) Constants.DataTypeEnum.dbDouble:
                            // Numeric defaults get their own parentheses inside DEFAULT's, so "5"
                            // yields "DEFAULT ((5))".
                            strSqlType += "(" + pvoDefault.Replace("\"","") + ")";
                            break;
                        case (int) Constants.DataTypeEnum.dbInteger:
                            strSqlType += "(" + pvoDefault.Replace("\"","") + ")";
                            break;
                        case (int) Constants.DataTypeEnum.dbLong:
                            strSqlType += "(" + pvoDefault.Replace("\"","") + ")";
                            break;
                        case (int) Constants.DataTypeEnum.dbMemo:
                            strSqlType += "'" + pvoDefault.Replace("\"","").Replace("'", "''") + "'";
                            break;
                        case (int) Constants.DataTypeEnum.dbSingle:
                            strSqlType += "(" + pvoDefault.Replace("\"","") + ")";
                            break;
                        case (int) Constants.DataTypeEnum.dbText:
                            strSqlType += "'" + pvoDefault.Replace("\"","").Replace("'", "''") + "'";
                            break;
                    }
                    // For example, dbText with size 50, not required, and the default abc in
                    // double quotes gives "[nvarchar] (50) NULL DEFAULT ('abc')".
                    strSqlType += ")";
                }
                return strSqlType;
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }

        /// <summary>
        /// Wraps the ToDelimList result in parentheses with one space inside each, so a and b with
        /// delimiter ", " become "( a, b )".
        /// </summary>
        public static string ToParenList(System.Collections.ArrayList pvsArray, string pvsDelim)
        {
            System.Text.StringBuilder osTemp = new System.Text.StringBuilder(255);
            try
            {
                osTemp.Append("( ");
                osTemp.Append(ToDelimList(pvsArray, pvsDelim));
                osTemp.Append(" )");
                return osTemp.ToString();
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
        }

        /// <summary>
        /// No spaces are added, so a and b give "a,b".
        /// </summary>
        public static string ToCommaList(System.Collections.ArrayList pvsArray)
        {
            return ToDelimList(pvsArray, ",");
        }


        /// <summary>
        /// Puts the delimiter only between items: an empty list gives "" and a single item gives
        /// just that item.
        /// </summary>
        public static string ToDelimList(System.Collections.ArrayList pvsArray, string pvsDelim)
        {
            bool bFirst = true;
            System.Text.StringBuilder osTemp = new System.Text.StringBuilder(255);
            try
            {
                // The foreach casts each element to String; any other element type throws, and the
                // catch rethrows it with the method name.
                foreach(String sTemp in pvsArray)
                {
                    if(bFirst)
                    {
                        osTemp.Append(sTemp);
                        bFirst = false;
                    }
                    else
                    {
                        osTemp.Append(pvsDelim + sTemp);
                    }
                }
            }
            catch (Exception e)
            {
                throw new Exception("Error in " + System.Reflection.MethodInfo.GetCurrentMethod().Name + " : " + e.Message);
            }
            return osTemp.ToString();
        }

        
    }
}
