Imports dalnoNex.Dialogs
Imports dalnoNex.Dialogs.DbSelect8
Imports dalnoNex.Dialogs.dalnoNex.Upsize
Imports dalnoNex.IDAO
Imports C = dalnoNex.IDAO.IDAO_Constants

' Does the host program's part for the dialogs of part 009 (run under an X display):
'   dalnoNexDialogsExample.exe about                   About box, then its Legal Notices
'   dalnoNexDialogsExample.exe messages                list of messages; Save... writes them to a file
'   dalnoNexDialogsExample.exe dbselect                database selection; prints what it returns
'   dalnoNexDialogsExample.exe upsize [file]           WH_UpsizeInfo on a database file it makes
Module Program

    ''' <summary>
    ''' The exit code is 0 after any of the four commands and 1 with the usage line otherwise.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        ' With no arguments the empty string falls to Case Else.
        Select Case If(args.Length > 0, args(0), "")
            Case "about" : About()
            Case "messages" : Messages()
            Case "dbselect" : DbSelect()
            ' Without a file argument the database goes to a fixed name in the temp folder,
            ' overwritten on each run.
            Case "upsize" : Upsize(If(args.Length > 1, args(1), IO.Path.Combine(IO.Path.GetTempPath(), "upsize-example.db")))
            Case Else
                Console.WriteLine("usage: dalnoNexDialogsExample.exe about|messages|dbselect|upsize [file]")
                Return 1
        End Select
        Return 0
    End Function

    Sub About()
        Dim dlg As New CAbout
        dlg.ProductLevel = "Professional"
        dlg.ProductTitle = "Borehole Log Manager"
        dlg.ProductDescription = "Subsurface data entry and reporting"
        dlg.UserName = "Jane Driller"
        dlg.Organization = "Example Ground Investigations Ltd"
        dlg.SiteIdText = "1001234"
        dlg.LicenseServerText = ""
        dlg.LicenseStatusText = "Activated"
        dlg.LicenseTypeText = "Subscription"
        dlg.LicenseSerialNumber = "SN-0042-7781"
        dlg.Note = "Example build for the dialog library"
        dlg.CopyrightYear = "2026"
        dlg.LegalNotice = "Legal and patent notices of the example host." & vbCrLf & "No patents listed."
        ' The application's own folder is passed as EulaPath.
        dlg.EulaPath = AppDomain.CurrentDomain.BaseDirectory
        dlg.ShowDialog()
        ' Printed after ShowDialog returns, that is once the box has been closed.
        Console.WriteLine("About closed: " & dlg.ProductTitle & " (" & dlg.ProductLevel & ")")
    End Sub

    Sub Messages()
        Dim dlg As New CMessages
        dlg.Heading = "Import of BH-1.csv finished with 3 messages"
        ' Items go straight into the list before the dialog shows, so they are listed when it
        ' opens.
        dlg.Messages.Items.Add("Row 4: depth 12.5 is below the hole's final depth")
        dlg.Messages.Items.Add("Row 9: sample type 'XX' is not in the library")
        dlg.Messages.Items.Add("Row 15: date 31/02/2026 is not a date")
        dlg.ShowDialog()
        Console.WriteLine("Messages closed")
    End Sub

    Sub DbSelect()
        Dim dlg As New clsDbSelectDlg
        ' Initialize runs before any property is set and before the dialog shows.
        dlg.Initialize()
        dlg.DialogTitle = "Select a Database"
        Dim result As clsDbSelectDlg.eDialogResult = dlg.ShowDialog(0)
        Console.WriteLine("Result: " & result.ToString)
        Console.WriteLine("Server: " & dlg.ServerName & "; database: " & dlg.DatabaseName & "; login: " & dlg.AuthenticationTypeString & " " & dlg.UserName)
        Console.WriteLine("Provider: " & dlg.ProviderTypeString)
        Console.WriteLine("Connection string: " & dlg.ConnectionString)
        Console.WriteLine("ODBC connection string: " & dlg.ConnectionStringODBC)
        Console.WriteLine("Database exists: " & dlg.DatabaseExists)
        ' DatabaseInit is called after the dialog closes, whatever its result, and
        ' IDAndDescription is printed after it.
        dlg.DatabaseInit()
        Console.WriteLine("Identifier and description after DatabaseInit: '" & dlg.IDAndDescription & "'")
    End Sub

    Sub Upsize(ByVal file As String)
        ' The host makes a database file with the upsize table and one row, through IDAO.
        Dim dbm As New DatabaseManager
        ' An existing file is removed first, so CreateDatabase always starts from an empty file on
        ' reruns.
        If IO.File.Exists(file) Then IO.File.Delete(file)
        ' The handle CreateDatabase returns is closed at once, and the file is opened again below.
        dbm.CreateDatabase(file, LanguageConstants.ABX_DB_LANGUAGE_ENUM.dbLangGeneral).Close()
        Dim db As IDatabase = dbm.OpenDatabase(file, False, False, "")
        Dim td As ITabledef = db.CreateTableDef("WH_UpsizeInfo")
        ' Four text fields of length 255, with the names CUpsizeInfo reads back.
        For Each name As String In {"IdValueType", "ProjectUniqueID", "DescValueType", "ProjectDescription"}
            td.Fields.Append(td.CreateField(name, C.DataTypeEnum.dbText, 255))
        Next
        ' The table must be appended to TableDefs before a recordset can be opened on it.
        db.TableDefs.Append(td)
        Dim rs As IRecordset = db.OpenRecordset("WH_UpsizeInfo", C.RecordsetTypeEnum.dbOpenTable)
        rs.AddNew()
        rs.Fields("IdValueType").Value = "Project Column"
        rs.Fields("ProjectUniqueID").Value = "ProjID"
        rs.Fields("DescValueType").Value = "Project Column"
        rs.Fields("ProjectDescription").Value = "Descr"
        ' Update writes the row begun by AddNew; the recordset is closed before the same database
        ' is read back.
        rs.Update()
        rs.Close()
        Console.WriteLine("Wrote WH_UpsizeInfo to " & file)

        Dim info As New CUpsizeInfo
        Dim idType As String = "", id As String = "", descType As String = "", desc As String = ""
        ' The Boolean result and the four strings are printed right after, to show what was read
        ' from the row just written.
        Dim found As Boolean = info.GetUpsizeInfoIDAO(db, idType, id, descType, desc)
        Console.WriteLine("Read back: " & found & "; " & idType & " / " & id & " / " & descType & " / " & desc)
        ' Closed only after the read-back, since GetUpsizeInfoIDAO is given this open database.
        db.Close()

        Dim connect As String = "ODBC;DRIVER=SQL Server;SERVER=127.0.0.1;DATABASE=Borings;UID=host;PWD=secret"
        ' The connection string is split into a property collection, whose values are looked up by
        ' the keys DRIVER, SERVER, DATABASE and UID.
        Dim props As Collection = CConnection.PropertyCollectionFromConnection(connect)
        ' The DRIVER value is also translated to a provider type and printed by its enum name.
        Console.WriteLine("CConnection: driver " & CConnection.PropertyCollectionValue(props, "DRIVER") & " -> " & _
            CConnection.TranslateDriverToProviderType(CConnection.PropertyCollectionValue(props, "DRIVER")).ToString & _
            "; server " & CConnection.PropertyCollectionValue(props, "SERVER") & "; database " & _
            CConnection.PropertyCollectionValue(props, "DATABASE") & "; user " & CConnection.PropertyCollectionValue(props, "UID"))
        Dim dlg As New clsDbSelectDlg
        ' OpenConnection is tried on a fresh dialog object; a Nothing result prints "no
        ' connection", as when no server answers.
        Console.WriteLine("OpenConnection: " & If(dlg.OpenConnection(connect) Is Nothing, "no connection", "connected"))
    End Sub

End Module
