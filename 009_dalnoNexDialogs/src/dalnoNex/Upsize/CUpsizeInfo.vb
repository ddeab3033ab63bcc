' Stores a project's upsize settings (ID value type, unique ID, description value type and
' description) in the WH_UpsizeInfo table. CreateTable builds the table, SetUpsizeInfo inserts one
' row, and GetUpsizeInfoIDAO reads the first row back into the properties and its ByRef arguments.
' Reading accepts two table layouts, chosen by column count. Errors are shown in a message box
' instead of being thrown, so callers only learn of failure through the Boolean result of the
' read.
Imports dalnoNex.IDAO
Imports dalnoNex.IDAL
Imports dalnoNex.Dialogs.dalnoNex.Upsize

Namespace dalnoNex.Upsize
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class CUpsizeInfo

    Private Const ms_ClassName = "CUpsizeInfo"
    Private Const ms_TN_UpsizeInfo = "WH_UpsizeInfo"

    Private msIDValueType As String
    Property IDValueType() As String
        Get
            IDValueType = msIDValueType
        End Get
        Set(ByVal Value As String)
            msIDValueType = Value
        End Set
    End Property
    Private msProjectUniqueID As String
    Property ProjectUniqueID() As String
        Get
            ProjectUniqueID = msProjectUniqueID
        End Get
        Set(ByVal Value As String)
            msProjectUniqueID = Value
        End Set
    End Property

    Private msDescValueType As String
    Property DescValueType() As String
        Get
            DescValueType = msDescValueType
        End Get
        Set(ByVal Value As String)
            msDescValueType = Value
        End Set
    End Property
    Private msProjectDescription As String
    Property ProjectDescription() As String
        Get
            ProjectDescription = msProjectDescription
        End Get
        Set(ByVal Value As String)
            msProjectDescription = Value
        End Set
    End Property


    <CLSCompliant(False)> _
    Public Function GetUpsizeInfoIDAO(ByRef proDatabase As IDatabase, ByRef prsIDValueType As String, ByRef prsProjectUniqueID As String, ByRef prsDescValueType As String, ByRef prsProjectDescription As String) As Boolean
        Const ms_FunctionName = "GetUpsizeInfoIDAO"
        Dim lrRecordset As IRecordset
        Try
            ' The result stays False on an empty table or any error; it becomes True only after
            ' all four values are copied.
            GetUpsizeInfoIDAO = False
            lrRecordset = proDatabase.OpenRecordset("select * from " & ms_TN_UpsizeInfo)
            ' With no rows, the properties and ByRef arguments keep whatever values they had
            ' before.
            If lrRecordset.EOF Then
                lrRecordset.Close()
                Exit Function
            End If
            ' Four or more columns are read as the full layout. Fewer columns are read as a
            ' two-column layout of unique ID then description, with both value types fixed to
            ' "Project Column". A single-column table fails on Fields(1) and ends in the message
            ' box.
            If lrRecordset.Fields.Count > 3 Then
                IDValueType = lrRecordset.Fields.Item(0).Value.ToString
                ProjectUniqueID = lrRecordset.Fields(1).value.ToString
                DescValueType = lrRecordset.Fields.Item(2).Value.ToString
                ProjectDescription = lrRecordset.Fields(3).Value.ToString
            Else
                ProjectUniqueID = lrRecordset.Fields.Item(0).Value.ToString
                IDValueType = "Project Column"
                ProjectDescription = lrRecordset.Fields(1).value.ToString
                DescValueType = "Project Column"
            End If
            prsProjectUniqueID = ProjectUniqueID
            prsProjectDescription = ProjectDescription
            prsIDValueType = IDValueType
            prsDescValueType = DescValueType
            GetUpsizeInfoIDAO = True
            lrRecordset.Close()
        Catch exErr As Exception
            If Not lrRecordset Is Nothing Then
                ' Close errors are swallowed here so the message box reports the original
                ' exception.
                Try
                    lrRecordset.Close()
                Catch
                End Try
            End If
            MsgBox(exErr.Message, MsgBoxStyle.Critical, ms_ClassName & "." & ms_FunctionName)
        Finally
            lrRecordset = Nothing
        End Try

    End Function

    <CLSCompliant(False)> _
    Public Sub SetUpsizeInfo(ByRef proConnection As IRALConnection, ByVal pvsIdValueType As String, ByVal pvsProjectUniqueID As String, ByVal pvsDescValueType As String, ByVal pvsProjectDescription As String)
        Const ms_FunctionName As String = "SetUpsizeInfo"
        Dim lsSQL As String

        Try
            ' Only the ID and description are cached on the object; the two value-type properties
            ' are left unchanged.
            msProjectUniqueID = pvsProjectUniqueID
            msProjectDescription = pvsProjectDescription
            ' Values are inserted by position, so their order must match the column order in
            ' CreateTable. Doubling single quotes keeps literals intact, so a value like it's
            ' becomes it''s.
            lsSQL = "insert into WH_UpsizeInfo values ('" & Replace(pvsIdValueType, "'", "''") & "','" & Replace(pvsProjectUniqueID, "'", "''") & "','" & Replace(pvsDescValueType, "'", "''") & "','" & Replace(pvsProjectDescription, "'", "''") & "')"
            ' The primary key is (IdValueType, ProjectUniqueID), so inserting the same pair twice
            ' fails and is only reported by the message box.
            proConnection.Provider.Execute(lsSQL)
        Catch exErr As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, ms_ClassName & "." & ms_FunctionName)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Sub CreateTable(ByRef proConnection As IRALConnection)
        Const msFunctionName As String = "CreateTable"
        Try
            ' ProjectDescription is the only nullable column. Running this when the table already
            ' exists fails and shows the message box.
            proConnection.Provider.Execute("CREATE TABLE WH_UpsizeInfo (IdValueType National Character Varying(255)  NOT NULL, " &
       "  ProjectUniqueID National Character Varying(255)  NOT NULL, " &
       "  DescValueType National Character Varying(255)  NOT NULL, " &
       "  ProjectDescription National Character Varying(255)  NULL, " &
       " CONSTRAINT PK_UpsizeInfo PRIMARY KEY  (" &
       "  IdValueType, ProjectUniqueID " &
       " ) " &
       ")")
        Catch exErr As Exception
            MsgBox(exErr.Message, MsgBoxStyle.Critical, ms_ClassName & ":" & msFunctionName)
        End Try
    End Sub

End Class
End Namespace
