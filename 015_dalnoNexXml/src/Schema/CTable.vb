Option Strict On
Option Explicit On
Namespace Schema

''' <summary>
''' One node in a tree of tables. Each table owns its own columns and child tables lists.
''' </summary>
Public Class CTable

#Region "Properties"
    Private _ChildTables As New List(Of CTable)
    ''' <summary>
    ''' ChildTables must not be set to Nothing, because this reads its Count.
    ''' </summary>
    Public ReadOnly Property HasChildTables() As Boolean
        Get
            'Return true if the table has child tables
            If _ChildTables.Count > 0 Then Return True
            Return False
        End Get
    End Property

    Private _columns As New List(Of CColumn)
    ''' <summary>
    ''' columns must not be set to Nothing, because this reads its Count.
    ''' </summary>
    Public ReadOnly Property HasColumns() As Boolean
        Get
            'Returns true if the Table contains columns
            If _columns.Count > 0 Then Return True
            Return False
        End Get
    End Property

    Public Property ChildTables() As List(Of CTable)
        Get
            Return _ChildTables
        End Get
        Set(ByVal value As List(Of CTable))
            _ChildTables = value
        End Set
    End Property

    Public Property columns() As List(Of CColumn)
        Get
            Return _columns
        End Get
        Set(ByVal value As List(Of CColumn))
            _columns = value
        End Set
    End Property

    Private _MaxOccurs As Decimal = 0
    Public Property MaxOccurs() As Decimal
        'The number of max occurances of the table
        Get
            Return _MaxOccurs
        End Get
        Set(ByVal value As Decimal)
            _MaxOccurs = value
        End Set
    End Property

    Private _name As String
    Public Property name() As String
        'The table name
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Create a new instance of a SchemaTable. Name = ""
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Goes through the property so the table name starts as "" rather than Nothing.
        Me.name = ""
    End Sub

    ''' <summary>
    ''' Create a new instance of a SchemaTable. Name = pvsName
    ''' </summary>
    ''' <param name="pvsName"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal pvsName As String)
        Me.New()
        _name = pvsName
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Write the columns of the parent table and all child tables to
    ''' the .csv file
    ''' </summary>
    ''' <param name="proStreamwriter">the streamwriter to write the data to</param>
    ''' <remarks>This function is called on the parent table in the schema.
    ''' All child tables are automatically written to
    ''' file sinse the CTable.ToCsv(StreamWriter, String) is called through the
    ''' parent table</remarks>
    Public Sub ToCsv(ByRef proStreamwriter As IO.StreamWriter)
        ' Writes a root table as a "**name" heading, one line of comma-joined column names and a
        ' blank line. For example, table Pipe with columns Id and Dia gives "**Pipe", "Id,Dia" and
        ' "".
        Dim bFirstColumn As Boolean = True
        Dim sCsvString As String = ""
        Try
            ' A table with no columns writes nothing itself, but its children are still written
            ' and its name still appears in their headings.
            If HasColumns Then
                proStreamwriter.WriteLine("**" & name)
                For Each MyColumn As CColumn In _columns
                    If bFirstColumn Then
                        sCsvString = MyColumn.name
                        bFirstColumn = False
                    Else
                        sCsvString = sCsvString & "," & MyColumn.name
                    End If
                Next MyColumn
                proStreamwriter.WriteLine(sCsvString)
                proStreamwriter.WriteLine()
            End If
            If HasChildTables Then
                'Write the child tables
                For Each MyTable As CTable In _ChildTables
                    ' Passes this table's name so each child heading carries the path, e.g.
                    ' "**Pipe-Valve".
                    MyTable.ToCsv(proStreamwriter, name)
                Next MyTable
            End If
        Catch ex As Exception
            ' Only the message is kept. Each level of recursion adds its own "Error in" prefix,
            ' and the original exception is not attached.
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Write the columns of theCTable to the proStreamWriter
    ''' </summary>
    ''' <param name="pvsParentName"></param>
    ''' <remarks>This function is used to write the columns to the streamwriter.
    ''' pvsParentName is the Name of the parent table.  Pass the parent table down
    ''' to this function so that the parent-child relationship can be reflected in
    ''' the .csv file without having to refer back to the parent</remarks>
    Public Sub ToCsv(ByRef proStreamwriter As IO.StreamWriter, ByVal pvsParentName As String)
        ' Recursion depth equals the depth of the tree, so a table must never appear among its own
        ' descendants.
        Dim bFirstColumn As Boolean = True
        Dim sCsvString As String = ""
        Dim sTableName As String
        Try
            ' Builds the full path from the root, e.g. "Pipe-Valve" plus "Seat" gives
            ' "Pipe-Valve-Seat".
            sTableName = pvsParentName & "-" & name
            If HasColumns Then
                proStreamwriter.WriteLine("**" & sTableName)
                For Each MyColumn As CColumn In _columns
                    If bFirstColumn Then
                        sCsvString = MyColumn.name
                        bFirstColumn = False
                    Else
                        sCsvString = sCsvString & "," & MyColumn.name
                    End If
                Next MyColumn
                proStreamwriter.WriteLine(sCsvString)
                proStreamwriter.WriteLine()
            End If
            If HasChildTables Then
                'Write the child tables
                For Each MyTable As CTable In _ChildTables
                    ' Passes the full path, not just this name, so grandchildren keep the whole
                    ' chain.
                    MyTable.ToCsv(proStreamwriter, sTableName)
                Next MyTable
            End If
        Catch ex As Exception
            Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod.Name & " : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
End Namespace
