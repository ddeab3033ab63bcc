' Holds SQL keywords and fragments as string constants so callers can build statements by
' concatenation, plus three database back-end names. Spacing is part of each value: clause
' keywords carry their own padding so pieces join without extra separators, while openers such as
' "IIf(", " IN(" or "TRIM(" leave the argument and closing parenthesis to the caller.
Namespace Constants

    Friend Module x_SQLConsts

#Region "Globally-Used Constants"

        ' This module contains constants that are globally useful

        ' NOTE! Use xSB_Const for constans to be used by thesmodels "SB_" type library.

#End Region

#Region "SQL text constants"
        ''' <summary>
        ''' These three are plain identifiers, not SQL text, so they carry no padding.
        ''' </summary>
        Public Const gs_DB_SQLSERVER As String = "SQLSERVER"
        Public Const gs_DB_MSORACLE As String = "MSORACLE" ' OraOLEDB.Oracle.1;
        Public Const gs_DB_MYSQL As String = "MYSQL"

        ' SQL reserved words
        ' Good reference: http://www.1keydata.com/sql/sqlselect.html

        Public Const gs_Add As String = " ADD "
        ''' <summary>
        ''' Padded on both sides, so "ALTER TABLE " &amp; "T" &amp; gs_AddColumn &amp; "F TEXT"
        ''' gives "ALTER TABLE T ADD COLUMN F TEXT"; gs_AlterTable needs only a trailing space
        ''' because it starts the statement.
        ''' </summary>
        Public Const gs_AddColumn As String = " ADD COLUMN "
        Public Const gs_AlterColumn As String = " ALTER COLUMN "
        Public Const gs_AlterTable As String = "ALTER TABLE "
        Public Const gs_AND As String = " AND "
        Public Const gs_AS As String = " AS "
        Public Const gs_DELETE As String = "DELETE"
        Public Const gs_DeleteFrom As String = "DELETE FROM "
        Public Const gs_DeleteStarFrom As String = "DELETE * FROM "
        ''' <summary>
        ''' Opens a quoted literal; the caller appends the value and the closing single quote.
        ''' </summary>
        Public Const gs_Eq1Q As String = "='"
        Public Const gs_FROM As String = " FROM "
        ''' <summary>
        ''' Opens a bracketed name, so the caller appends the table name and then gs_RB.
        ''' </summary>
        Public Const gs_FROM_LB As String = " FROM ["
        Public Const gs_IIf As String = "IIf("
        Public Const gs_IN As String = " IN("
        Public Const gs_Not_IN As String = " NOT IN("
        Public Const gs_InFile As String = " In "
        Public Const gs_InnerJoin As String = " INNER JOIN "
        Public Const gs_InsertInto As String = "INSERT INTO "
        Public Const gs_ON As String = " ON "
        Public Const gs_OR As String = " OR "
        Public Const gs_OrderBy As String = " ORDER BY "
        Public Const gs_Order_Ascending As String = " ASC"
        Public Const gs_Order_Descending As String = " DESC"
        Public Const gs_Set As String = " SET "
        Public Const gs_Join As String = " JOIN "
        Public Const gs_LB As String = "["
        Public Const gs_RB As String = "]"
        Public Const gs_LB_RB As String = "[]"
        ''' <summary>
        ''' Joins two bracketed parts: "[T" &amp; "].[" &amp; "F]" gives "[T].[F]".
        ''' </summary>
        Public Const gs_RBDotLB As String = "].["
        Public Const gs_Select As String = "SELECT "
        Public Const gs_SelectCount As String = "SELECT Count(*) "
        ''' <summary>
        ''' No trailing space here, because gs_FROM supplies its own leading one.
        ''' </summary>
        Public Const gs_SelectStar As String = "SELECT *"
        Public Const gs_WHERE As String = " WHERE "
        Public Const gs_LeftJoin As String = " LEFT JOIN "
        Public Const gs_RightJoin As String = " RIGHT JOIN "
        Public Const gs_Union As String = " UNION "
        Public Const gs_UpdateSql As String = "UPDATE "
        ' Special cases for CREATE SQL statments?
        Public Const gs_SelectDistinct As String = "SELECT DISTINCT "
        Public Const gs_SelectDistinctRow As String = "SELECT DISTINCTROW "
        Public Const gs_Into As String = " INTO "
        Public Const gs_Val As String = "Val("
        ''' <summary>
        ''' Only the opening parenthesis is included; the caller closes the value list.
        ''' </summary>
        Public Const gs_VALUES As String = " VALUES ("
        Public Const gs_Null As String = "NULL"
        ''' <summary>
        ''' Starts with a space so it can follow a field name directly, unlike the bare gs_Null.
        ''' </summary>
        Public Const gs_IsNull As String = " IS NULL"

        Public Const gs_Trim As String = "TRIM("

        Public Const gs_Drop_View As String = "DROP VIEW "

        Public Const gs_Create_View As String = "CREATE VIEW "

        Public Const gs_Create_Table As String = "CREATE TABLE "
        Public Const gs_Parameters As String = "PARAMETERS"

#End Region

    End Module

End Namespace
