/*
 * Defines the connection and provider contracts of the RAL layer. Compared with IDALProvider,
 * IRALProvider adds transactions; creating, deleting and renaming databases, tables, columns,
 * indexes and relations; and SQL syntax strings (ParameterPrefix, SqlConcat, SqlLikeAll,
 * SqlLikeOne). Where IDAL uses overloads, this file gives the variants distinct names, such as
 * ConnectString1, ConnectString2 and ConnectStringUP, or SetExtendedProperty1 and
 * SetExtendedProperty2.
 */
using System;
using System.Collections.Generic;

using System.Xml.Serialization;
using dalnoNex.DAL;

using VBA;

namespace dalnoNex.IDAL
{
    /// <summary>
    /// XmlRoot names the root element ralConnection, and XmlIgnore on Provider leaves the provider
    /// out of XML serialization.
    /// </summary>
    [XmlRoot("ralConnection")]
    public interface IRALConnection
    {
        void Close();
        string ConnectionString { get; set; }
        string ConnectStringNet();
        string ConnectStringNet1(string pvsServer);
        string ConnectStringNet2(string pvsServer, string pvsDatabase);
        string ConnectStringNetUP(string pvsServer, string pvsDatabase, string pvsUserID, string pvsPassword);
        string DatabaseName { get; set; }
        string ServerName { get; set; }
        [XmlIgnore]
        IRALProvider Provider { get; set; }
        /// <summary>
        /// ProviderType is settable on the connection but read-only on IRALProvider.
        /// </summary>
        Constants.ProviderTypes ProviderType { get; set; }
        System.Xml.XmlDocument ToXml();
    }

    public interface IRALProvider
    {
        /// <summary>
        /// Returns a string, while ColumnDelete and ColumnRename return a bool; the new column type
        /// is passed in already written as SQL text.
        /// </summary>
        string AlterTableAlterColumnSQL(string pvsTableName, string pvsColumnName, string pvsColumnTypeSQL);
        /// <summary>
        /// BeginTrans takes a transaction name and returns a bool, while CommitTrans and Rollback
        /// take no arguments and return nothing.
        /// </summary>
        bool BeginTrans(string pvsTransactionName);
        void Close();
        System.Data.DataTable ColumnsOf(string pvsTableName);
        bool ColumnDelete(string pvsTableName, string pvsColumnName);
        bool ColumnRename(string pvsTableName, string pvsOldColumnName, string pvsNewColumnName);
        void CommitTrans();
        string ConnectionString { get; set; }
        string ConnectString();
        string ConnectString1(string pvsServer);
        string ConnectString2(string pvsServer, string pvsDatabaseName);
        string ConnectStringUP(string pvsServer, string pvsDatabaseName, string pvsUserID, string pvsPassword);
        int CurrentIdentity { get; }

        void CursorClose(string pvsCursorName);
        bool CursorOpen(string pvsSelectStatement, string pvsCursorName);
        /// <summary>
        /// Unlike the IDAL version, DatabaseCreate also passes a message string back by reference.
        /// </summary>
        bool DatabaseCreate(string pvsDatabaseName, ref string prsMessage);
        bool DatabaseDelete(string pvsDatabaseName);
        bool DatabaseExists(string pvsDatabaseName);
        bool DatabaseRename(string pvsOldDatabaseName, string pvsNewDatabaseName);
        System.Data.DataSet DataSetFill(string pvsSqlQuery);
        System.Data.DataTable DataTableFill(string pvsSqlQuery);
        void Execute(string pvsCommand);
        /// <summary>
        /// The second Execute overload adds an int options argument.
        /// </summary>
        void Execute(string pvsCommand, int pveOptions);
        void ExecuteWP(string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV);
        System.Data.DataTable ExecuteFetch(string pvsSqlCommand);

        string ExecuteSP(string pvsCommand, ref string[] prsParameterNamesV, ref object[] proParameterValuesV);

        Collection Indexes();
        Collection IndexesOf(string pvsTableName);
        string[] IndexColumns(string pvsTableName, string pvsIndexName);
        /// <summary>
        /// Takes the column names and a bool array of descending flags, both by reference;
        /// TableIndexColumnIsDescending reads one such flag back for a single column.
        /// </summary>
        bool IndexCreate(string pvsTableName, string pvsIndexName, bool pvbIsUnique, 
            ref string[] pvsColumnNames, ref bool[] pvbDescendingFlags);
        bool IndexDelete(string pvsTableName, string pvsIndexName);
        bool IndexRename(string pvsTableName, string pvsOldIndexName, string pvsNewIndexName);

        void Insert(string pvsTableName, ref string[] prsColumnNames, ref object[] proColumnValues);

        System.Data.DataTable ListColumns();
        string[] ListColumnNames(string pvsSchemaName, string pvsTableName);
        System.Data.DataTable ListIndexes();
        System.Data.DataTable ListIndexes(string pvsTableName);
        System.Data.DataTable ListRelations();
        string[] ListTables(string pvsSchemaName);

        System.Collections.ArrayList ListTablesFX(string pvsSchemaName);
        System.Collections.ArrayList ListViews(string pvsSchemaName);

        bool Open();
        string ParameterPrefix { get; }
        Constants.ProviderTypes ProviderType { get; }
        int RecordCount { get; }
        Collection Relations { get; }
        CDAL_Relations RelationsDAO { get; }
        /// <summary>
        /// Takes the columns on each side as separate name arrays, one for the table and one for
        /// the foreign table.
        /// </summary>
        bool RelationAdd(string pvsTableName, string pvsRelationName, 
            ref string[] pvsTableFieldNames, string pvsForeignTableName, 
            ref string[] pvsForeignFieldNames);
        bool RelationDelete(string pvsTableName, string pvsRelationName);
        bool RelationRename(string pvsOldRelationName, string pvsNewRelationName);
        void Rollback();
        string[] Schemas { get; }

        void SetExtendedProperty(string pvsName, string pvsValue,
            string pvsLevel0type, string pvsLevel0name);
        void SetExtendedProperty1(string pvsName, string pvsValue,
            string pvsLevel0type, string pvsLevel0name,
            string pvsLevel1type, string pvsLevel1name);
        void SetExtendedProperty2(string pvsName, string pvsValue,
            string pvsLevel0type, string pvsLevel0name,
            string pvsLevel1type, string pvsLevel1name,
            string pvsLevel2type, string pvsLevel2name);

        int SqlCmdI(string pvsCommand);
        int[] SqlCmdIV(string pvsCommand); //An array of returned ints
        decimal SqlCmdN(string pvsCommand);
        string SqlCmdS(string pvsCommand);
        DateTime SqlCmdDT(string pvsCommand);
        System.Collections.ArrayList SqlCmdA(string pvsCommand);
        System.Collections.ArrayList SqlCmdLE(string pvsCommand);
        System.Collections.ArrayList SqlCmdFX(string pvsCommand);
        System.Collections.SortedList SqlCmdSI(string sCommand);
        System.Collections.SortedList SqlCmdSS(string pvsCommand);
        string SqlConcat { get; }
        string SqlLikeAll { get; }
        string SqlLikeOne { get; }

        bool TableCreate(string pvsTableName);
        bool TableExists(string pvsTableName);
        bool TableDelete(string pvsTableName);
        bool TableRename(string pvsOldTableName, string pvsNewTableName);
        /// <summary>
        /// Returns the column's type as a short rather than as Constants.DataTypeEnum.
        /// </summary>
        short TableColumnDaoDataType(string pvsTableName, string pvsColumnName);
        bool TableIndexColumnIsDescending(string pvsTableName, string pvsIndexName, string pvsColumnName);
        string TableName { get; }
        string[] Tables();

        /// <summary>
        /// Unlike IDALProvider.ToSqlType, this version also passes a bool back by reference;
        /// ToSqlTypeName takes only the type, size and default value.
        /// </summary>
        string ToSqlType(Constants.DataTypeEnum pveDaoDataType, int pviSize, 
            int pviAttributes, bool pvbRequired, object pvoDefaultValue, ref bool pvbIsAutoIncrement);
        string ToSqlTypeName(Constants.DataTypeEnum pveDaoDataType, int pviSize, object pvoDefaultValue);
        string ToSqlName(string pvsObjectName);
        string ToSqlParam(object pvoValue);
        string ToSqlParam(object pvoValue, Constants.DataTypeEnum pveDaoDataType);
        string ToSqlParamName(string pvsParamName);
    }
}
