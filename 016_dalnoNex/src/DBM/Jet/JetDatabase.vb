Option Explicit On

Imports System.Runtime.InteropServices

Namespace DBM.Jet

    ''' <summary>
    ''' Wraps one DAO database behind IDatabase. Collections and created objects come back in the
    ''' Jet wrappers; failures are rethrown as "Error in &lt;member&gt;: " and the original message.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual)> _
    Friend Class JetDatabase
        Implements IDAO.IDatabase

        ''' <summary>
        ''' Every member reads this field. After the parameterless constructor it stays Nothing, and
        ''' there is no setter. Any member that uses it then fails, and the failure is rethrown with
        ''' that member's prefix.
        ''' </summary>
        Private _Database As gInt8d.DDataBase = Nothing

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal pDatabase As gInt8d.DDataBase)
            ' MyClass.New runs this class's parameterless constructor before the field is
            ' assigned.
            MyClass.New()
            Try
                _Database = pDatabase
            Catch ex As Exception
                Throw New Exception("Error in New(database): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Delegates straight to LanguageConstants.EnumToString and never touches _Database.
        ''' </summary>
        Public Function LanguageEnumToString(ByVal pveEnum As IDAO.LanguageConstants.ABX_DB_LANGUAGE_ENUM) As String Implements IDAO.IDatabase.LanguageEnumToString
            Try
                Return IDAO.LanguageConstants.EnumToString(pveEnum)
            Catch ex As Exception
                Throw New Exception("Error in LanguageEnumToString(): " & ex.Message)
            End Try
        End Function

        Public Sub Close() Implements IDAO.IDatabase.Close
            Try
                _Database.Close()
            Catch ex As Exception
                Throw New Exception("Error in Close(): " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' A Jet database is opened through DAO, not through a RAL connection, so there is none to
        ''' return.
        ''' </summary>
        Public Property Connection() As RAL.CRALConnection Implements IDAO.IDatabase.Connection
            Get
                Return Nothing
            End Get
            Set(ByVal Value As RAL.CRALConnection)
                Throw New NotImplementedException("Connection() set")
            End Set
        End Property

        ''' <summary>
        ''' The tabledef is not yet in the database. JetTabledefs.Append unwraps the JetTabledef to
        ''' its inner tabledef, so anything passed to Append must have come from a Jet wrapper like
        ''' this one.
        ''' </summary>
        Public Function CreateTableDef(Optional ByVal pvsTableName As String = Nothing) As IDAO.ITabledef Implements IDAO.IDatabase.CreateTableDef
            Try
                Return New JetTabledef(_Database.CreateTableDef(pvsTableName))
            Catch ex As Exception
                Throw New Exception("Error in CreateTableDef(): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' All four arguments go to the DAO call unchanged, including the dbTypeNotSet default for
        ''' the type.
        ''' </summary>
        Public Function CreateProperty(Optional ByVal pvsName As String = Nothing, Optional ByVal pveType As IDAO.IDAO_Constants.DataTypeEnum = IDAO.IDAO_Constants.DataTypeEnum.dbTypeNotSet, Optional ByVal pvoValue As Object = Nothing, Optional ByVal pvbDDL As Boolean = False) As IDAO.IProperty Implements IDAO.IDatabase.CreateProperty
            Try
                Return New JetProperty(_Database.CreateProperty(pvsName, pveType, pvoValue, pvbDDL))
            Catch ex As Exception
                Throw New Exception("Error in CreateProperty(): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A query of the same name is deleted first, so the new SQL replaces it.
        ''' </summary>
        Public Function CreateQueryDef(ByVal pvsName As String, ByVal pvsSQL As String) As IDAO.IQuerydef Implements IDAO.IDatabase.CreateQueryDef
            Try
                ' The name match ignores case. With an existing "holes", a new "Holes" deletes it
                ' before the new query is created.
                For Each oQuerydef As gInt8d.DQuerydef In _Database.QueryDefs
                    If String.Compare(oQuerydef.Name, pvsName, True) = 0 Then _Database.QueryDefs.Delete(oQuerydef.Name)
                Next
                ' The new querydef is wrapped and returned.
                Return New JetQuerydef(_Database.CreateQueryDef(pvsName, pvsSQL))
            Catch ex As Exception
                Throw New Exception("Error in CreateQueryDef(): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The relation is created unappended: set its tables and fields, then append it to
        ''' Relations.
        ''' </summary>
        Public Function CreateRelation(ByVal pvsName As String) As IDAO.IRelation Implements IDAO.IDatabase.CreateRelation
            Try
                Return New JetRelation(_Database.CreateRelation(pvsName))
            Catch ex As Exception
                Throw New Exception("Error in CreateRelation(): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The source and options go straight to DAO. The dbNotSet default is passed on as it is.
        ''' </summary>
        Public Sub Execute(ByVal pvsSource As String, Optional ByVal pveOptions As IDAO.IDAO_Constants.RecordsetOptionEnum = IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet) Implements IDAO.IDatabase.Execute
            Try
                _Database.Execute(pvsSource, pveOptions)
            Catch ex As Exception
                Throw New Exception("Error in Execute(): " & ex.Message)
            End Try
        End Sub

        Public ReadOnly Property Name() As String Implements IDAO.IDatabase.Name
            Get
                Try
                    Return _Database.Name
                Catch ex As Exception
                    Throw New Exception("Error in Name() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public Sub NewPassword(ByVal pvsOldPassword As String, ByVal pvsNewPassword As String) Implements IDAO.IDatabase.NewPassword
            Try
                _Database.NewPassword(pvsOldPassword, pvsNewPassword)
            Catch ex As Exception
                Throw New Exception("Error in NewPassword(): " & ex.Message)
            End Try
        End Sub

        Public Function OpenRecordset(ByVal pvsSource As String, Optional ByVal pveType As IDAO.IDAO_Constants.RecordsetTypeEnum = IDAO.IDAO_Constants.RecordsetTypeEnum.dbNotSet, Optional ByVal pveOptions As IDAO.IDAO_Constants.RecordsetOptionEnum = IDAO.IDAO_Constants.RecordsetOptionEnum.dbNotSet) As IDAO.IRecordset Implements IDAO.IDatabase.OpenRecordset
            Try
                ' The type and options are passed through unchanged, so the dbNotSet defaults
                ' leave the choice to DAO.
                Return New JetRecordset(_Database.OpenRecordset(pvsSource, pveType, pveOptions))
            Catch ex As Exception
                Throw New Exception("Error in OpenRecordset(): " & ex.Message)
            End Try
        End Function

        Public ReadOnly Property Properties() As IDAO.IProperties Implements IDAO.IDatabase.Properties
            Get
                Try
                    ' Each read builds a fresh wrapper over the same live DAO collection, so two
                    ' reads give two objects that see the same contents. The collection properties
                    ' below work the same way.
                    Return New JetProperties(_Database.Properties)
                Catch ex As Exception
                    Throw New Exception("Error in Properties() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property QueryDefs() As IDAO.IQuerydefs Implements IDAO.IDatabase.QueryDefs
            Get
                Try
                    Return New JetQuerydefs(_Database.QueryDefs)
                Catch ex As Exception
                    Throw New Exception("Error in QueryDefs() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property RecordSets() As IDAO.IRecordsets Implements IDAO.IDatabase.RecordSets
            Get
                Try
                    Return New JetRecordsets(_Database.Recordsets)
                Catch ex As Exception
                    Throw New Exception("Error in RecordSets() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property Relations() As IDAO.IRelations Implements IDAO.IDatabase.Relations
            Get
                Try
                    Return New JetRelations(_Database.Relations)
                Catch ex As Exception
                    Throw New Exception("Error in Relations() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property TableDefs() As IDAO.ITabledefs Implements IDAO.IDatabase.TableDefs
            Get
                Try
                    ' TableDefs hands back a new JetTabledefs over DAO's live collection each
                    ' time. Appends and deletes made through one wrapper show up through any
                    ' other.
                    Return New JetTabledefs(_Database.TableDefs)
                Catch ex As Exception
                    Throw New Exception("Error in TableDefs() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property Transactions() As Boolean Implements IDAO.IDatabase.Transactions
            Get
                Try
                    ' Returns DAO's value directly. Only a failure is wrapped.
                    Return _Database.Transactions
                Catch ex As Exception
                    Throw New Exception("Error in Transactions() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property Updatable() As Boolean Implements IDAO.IDatabase.Updatable
            Get
                Try
                    Return _Database.Updatable
                Catch ex As Exception
                    Throw New Exception("Error in Updatable() get: " & ex.Message)
                End Try
            End Get
        End Property

        Public ReadOnly Property Version() As String Implements IDAO.IDatabase.Version
            Get
                Try
                    Return _Database.Version
                Catch ex As Exception
                    Throw New Exception("Error in Version() get: " & ex.Message)
                End Try
            End Get
        End Property

    End Class

End Namespace
