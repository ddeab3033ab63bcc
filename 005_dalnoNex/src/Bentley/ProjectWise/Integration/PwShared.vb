Imports System.Runtime.InteropServices
Imports System.IO
Imports dalnoNex.Library.CAx0
Namespace Bentley.ProjectWise.Integration

<ClassInterface(ClassInterfaceType.AutoDual), Guid("B20F1AF7-DF63-40bd-A037-7C0E9C24E02F")> _
Public Class PwShared

    ''' <summary>
    ''' It sets both the allocation size and the buffer size reported to the API for every
    ''' fixed-size string read in this class. Changing it changes both.
    ''' </summary>
    Friend Const AAAPI_MAX_FILENAME As Integer = 260

    ''' <summary>
    ''' These two prefixes name the project folders under the working directory.
    ''' GetProjectIdFromFilename searches for "dms" through this constant, while
    ''' PwProjectWorkingDirectory writes the same texts as literals.
    ''' </summary>
    Friend Const ProjectWise_folder_dms As String = "dms"
    Friend Const ProjectWise_folder_d As String = "d"
    Friend Const ProjectWise_Process_Name As String = "pwc"
    Friend Const ProjectWise_Explorer As String = "ProjectWise Explorer"
    Friend Const ProjectWise_IntegratedAppClassName As String = "belleLia"
    Private Const AADMSBUFFER_DSRC As Integer = 8
    Private Const MAX_GEOMETRY_POINTS As Integer = 165
    Private Const MAX_WKB_GEOMETRY_SIZE As Integer = 4000
    Private Const MAX_WKT_BUFFER_SIZE As Integer = 4096
    ''' <summary>
    ''' BASE (10) is the item type PwCreateDocument gives to every new document.
    ''' </summary>
    Private Enum AADMS_ITYPE
        UNKNOWN = 0
        BASE = 10
        HISTORY = 11
        [SET] = 12
        REDLINE = 13
        MODELER_BRP = 14
        ABSTRACT = 15
        OVERLAY = 16
        SATELLITE = 17
    End Enum
    ''' <summary>
    ''' UNKNOWN and OPTINET share 0, and ODBC and ORACLE share 1. Turning 0 or 1 back into a name
    ''' cannot tell which member was meant.
    ''' </summary>
    Private Enum AAAPI_DB
        UNKNOWN = 0
        OPTINET = 0
        ODBC = 1
        ORACLE = 1
        SQLSERVER = 2
    End Enum
    ''' <summary>
    ''' Values count up from TYPE = 1, so SRV_HOSTNAME is 11. Inserting or removing a member shifts
    ''' every later value.
    ''' </summary>
    Private Enum DS_PROP
        TYPE = 1
        NATIVETYPE
        NAME
        INTERNALNAME
        SRVADDRESS
        ISPUBLISHEDBYCONNSRV
        FULLNAME
        IS_SSO
        IS_SECURE
        IS_VERSION_MISMATCH
        SRV_HOSTNAME
    End Enum
    ''' <summary>
    ''' Values count up from ID = 1, so DMSSTATUS, read by PwDocumentStatus, is 26. XXXX, XXXY and
    ''' XXXZ hold slots 17, 42 and 43 and must stay so later members keep their values. MIMETYPE
    ''' comes out as 56, and LOCATIONSOURCE is pinned at 58, leaving 57 unused.
    ''' </summary>
    Private Enum DOC_PROP
        ID = 1
        VERSIONNO
        PROPOSALNO
        CREATORID
        UPDATERID
        USERID
        SIZE
        FILETYPE
        ITEMTYPE
        STORAGEID
        SETID
        SETTYPE
        WORKFLOWID
        STATEID
        APPLICATIONID
        DEPARTMENTID
        XXXX
        ORIGINALNO
        IS_OUT_TO_ME
        NAME
        FILENAME
        DESC
        VERSION
        CREATE_TIME
        UPDATE_TIME
        DMSSTATUS
        DMSDATE
        NODE
        PROJECTID
        ACCESS
        IS_LOGICALSET_MASTER
        IS_REDLINE_MASTER
        IS_REF_MASTER
        IS_SATELLITE_MASTER
        HAS_FINAL_STATUS
        MANAGER
        FILE_UPDATER
        LAST_RT_LOCKER
        ITEM_FLAGS
        FILE_UPDATE_TIME
        LAST_RT_LOCK_TIME
        XXXY
        XXXZ
        MGRTYPE
        IS_URL
        URL_NAME
        DOCGUID
        PROJGUID
        ORIGGUID
        WSPACEPROFID
        IS_3D_FILE
        IS_2D_FILE
        FILE_REVISION
        OVERLAPS
        LOCATIONID
        MIMETYPE
        LOCATIONSOURCE = 58
    End Enum
#Region " Utilities "
    ''' <summary>
    ''' Allocates <paramref name="iSize"/> bytes of uninitialized memory. 
    ''' If the function succeeds, it returns a valid pointer to an allocated block. 
    ''' If the amount of requested storage can not be allocated, 
    ''' it returns a nullptr. If size is zero, it also returns nullptr
    ''' </summary>
    ''' <param name="iSize"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function PwMalloc(ByVal iSize As Integer) As IntPtr
        Try
            Return aaApi_Malloc(iSize)
        Catch ex As Exception
            ' Every wrapper in this class rethrows as a plain Exception with the message "Error in
            ' : <method>:<inner message>". The inner exception is not attached, so only the text
            ' survives. Nested calls stack the prefixes, for example "Error in :
            ' PwDocumentUrl:Error in : PwDocumentMoniker:<text>".
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Allocates a copy of the given string.
    ''' </summary>
    ''' <returns>Pointer to the allocated string.</returns>
    ''' <remarks></remarks>
    Private Shared Function PwAllocStringW(ByVal pvsString As String) As IntPtr
        Try
            Return aaApi_AllocStringW(pvsString)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Frees allocated memory.
    ''' </summary>
    ''' <param name="hMem">(in) Pointer to memory block previously allocated by aaApi_Malloc().</param>
    ''' <returns>false if the pointer is NULL or the memory could not be freed.true if the memory is freed.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwFree(ByRef hMem As IntPtr) As Boolean
        Try
            Return aaApi_Free(hMem)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region ' Utilites
#Region " Error Handling "
    ''' <summary>
    ''' The function returns a unique identifier (ID) of the last error for the current application. Each error is assigned a unique integer numeric code.
    ''' </summary>
    ''' <returns>unique identifier (ID) of the last error for the current application.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwLastErrorID() As Integer
        Try
            Return aaApi_GetLastErrorId()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function returns the full descriptive text for the last error message for the current application. 
    ''' </summary>
    ''' <returns>The full descriptive text message for current application's last error.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwLastErrorMessage() As String
        Try
            Dim sRVal As String = ""
            Dim nMsg As IntPtr
            'Use aaApi_GetLastErrorMessage() to obtain the full descriptive text for the last error message 
            'for the current application. The returned pointer points to an internal buffer. 
            'Do not free the pointer with aaApi_Free().

            nMsg = aaApi_GetLastErrorMessage()
            ' A zero pointer, meaning no error text, yields an empty string.
            If nMsg <> IntPtr.Zero Then
                sRVal = Marshal.PtrToStringUni(nMsg)
            End If
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function deletes the last error buffer created by aaApi-functions.
    ''' </summary>
    ''' <returns>true - if function is successful or empty buffer ; otherwise false. </returns>
    ''' <remarks></remarks>
    Friend Shared Function PwRemoveLastError() As Boolean
        Try
            Return aaApi_RemoveLastError()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Error Handling
#Region " Api Initialization "
    ''' <summary>
    ''' The function initializes the API for the specified module. This function must be called before any other API function 
    ''' </summary>
    ''' <param name="prsErrorMessage">out parameter to get ewrror description</param>
    ''' <returns>Zero=Success, Non-zero value=Failure</returns>
    ''' <remarks>If aaApi_Initialize() is successful, the function returns true. Otherwise the function returns false. 
    ''' To obtain detailed information about the error, use the aaApi_GetLastError... functions.</remarks>
    Friend Shared Function PwInitialize(ByRef prsErrorMessage As String) As Integer
        Try
            Dim lResult As Integer = 0
            Dim bResult As Boolean
            ' 0 is AAMODULE.ALL. Unlike most wrappers here, this one returns 0 for success and the
            ' last error id for failure. prsErrorMessage is written only on failure.
            bResult = aaApi_Initialize(0) 'AAMODULE.ALL
            If Not bResult Then
                lResult = PwLastErrorID()
                prsErrorMessage = PwLastErrorMessage()
            End If
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function cleans up the API of the current application and clears all allocated
    ''' resources. This function must be called only once when the last application's window closes 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Sub PwUninitialize()
        Try
            aaApi_Uninitialize()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region ' Api Initialization
#Region " Data Source "
    ''' <summary>
    ''' Returns the name of the active datasource. 
    ''' </summary>
    ''' <returns>the name of the active datasource.</returns>
    ''' <remarks>Use aaApi_GetActiveDatasourceFullName() to get the full datasource name for selected datasource.</remarks>
    Friend Shared Function PwActiveDatasourceName() As String
        Try
            Dim sRVal As String = ""
            Dim nName As IntPtr
            nName = PwMalloc(AAAPI_MAX_FILENAME * 2)

            ' Pattern shared by the fixed-buffer getters: AAAPI_MAX_FILENAME is the size in
            ' characters reported to the API. When the API returns False, the result
            ' stays an empty string.
            If aaApi_GetActiveDatasourceName(nName, AAAPI_MAX_FILENAME) Then
                sRVal = Marshal.PtrToStringUni(nName)
            End If
            PwFree(nName)
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function


#End Region ' Data Source
#Region " Documents "
    ''' <summary>
    ''' This function creates a new document in the datasource associated with the specified project.
    ''' </summary>
    ''' <param name="pvlProjectID">The project in which to create the new document.</param>
    ''' <param name="prlDocumentID">On return contains the id of the newly created document.</param>
    ''' <param name="pvlApplicationID">The application for the new document. If set to 0 the application will be guessed according to the file extension</param>
    ''' <param name="pvsName">The name for the new document. If NULL or empty string is set the name will be autogenerated</param>
    ''' <param name="pvsDescription">The document description. It may not be NULL. 
    ''' If it is empty string and Hide Null Desc = 0 GetAssociatedTitle will be used as well</param>
    ''' <param name="pvsFilename">The filename for the new document. 
    ''' If NULL or empty string is set the filename will be extracted from pszSourceFile</param>
    ''' <param name="pvsSourceFile">The source file if the document shall be created from an already existing file 
    ''' or NULL if a new empty file shall be created</param>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    ''' <remarks>The new document will be added to the latest version of the new set.
    ''' If the document and version already exist the document will be skipped and be added to 
    ''' skipped items vector. If the set exists and isn’t locked the document will be attached and the version increased. 
    ''' If the set exists and is locked by someone else the document will be skipped and be added to skipped items vector.
    ''' In case when both pETarget and pTarget are NULL the new document will be added into vault/home root.
    ''' </remarks>
    Friend Shared Function PwCreateDocument(ByVal pvlProjectID As Integer, _
                                    ByRef prlDocumentID As Integer, _
                                    ByVal pvlApplicationID As Integer, _
                                    ByVal pvsName As String, _
                                    ByVal pvsDescription As String, _
                                    ByVal pvsFilename As String, _
                                    ByVal pvsSourceFile As String) As Integer
        Try
            Dim lResult As Integer = 0
            Dim lDocumentID, lAttributeId, lFileType As Integer
            Dim pResultDoc As IntPtr
            Dim bResult As Boolean
            lAttributeId = 0
            lFileType = 0
            lDocumentID = 0
            pResultDoc = IntPtr.Zero
            ' Fixed choices for every new document: storage, department and workspace profile 0,
            ' item type BASE (10), no version string and not left out. There are no flags and no
            ' working-file buffer (IntPtr.Zero with size 0), so the local name of the created file
            ' is not returned.
            bResult = aaApi_CreateDocument(lDocumentID, _
                                        pvlProjectID, 0, lFileType, _
                                        AADMS_ITYPE.BASE, _
                                        pvlApplicationID, 0, 0, _
                                        pvsSourceFile, pvsFilename, pvsName, _
                                        pvsDescription, Nothing, _
                                        False, 0, _
                                        pResultDoc, _
                                        0, _
                                        lAttributeId)
            If bResult Then
                ' prlDocumentID is written only on success; on failure the caller's value is kept.
                ' 1 means success, and any other value is an error id.
                prlDocumentID = lDocumentID
                lResult = 1
            Else
                lResult = PwLastErrorID()
            End If

            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Frees a document checked out by the given user.
    ''' </summary>
    ''' <returns>IDOK on success, otherwise the id of the last error.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwFreeDocument(ByVal pvlProjectID As Integer, _
                                          ByVal pvlDocumentID As Integer, _
                                          ByVal pvlUserID As Integer) As Integer
        Try
            ' IDOK is 1, so success has the same value as the plain 1 returned by the other
            ' wrappers. On failure the error id is cast into the enum even when it matches no
            ' named member.
            Dim lResult As PwDialogReturnCode = PwDialogReturnCode.IDNONE
            If aaApi_FreeDocument(pvlProjectID, pvlDocumentID, pvlUserID) Then
                lResult = PwDialogReturnCode.IDOK
            Else
                lResult = CType(PwLastErrorID(), PwDialogReturnCode)
            End If
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Frees a document checked out by the given user and leaves a local copy.
    ''' </summary>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwFreeDocumentLeaveCopy(ByVal pvlProjectID As Integer, _
                                                   ByVal pvlDocumentID As Integer, _
                                                   ByVal pvlUserID As Integer) As Integer
        Try
            Dim lResult As Integer = 0
            If aaApi_FreeDocumentLeaveCopy(pvlProjectID, pvlDocumentID, pvlUserID) Then
                lResult = 1
            Else
                lResult = PwLastErrorID()
            End If
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Refreshes the local copy of the document.
    ''' </summary>
    Friend Shared Function PwRefreshDocumentCopy(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Boolean
        Try
            Return aaApi_RefreshDocumentCopy(pvlProjectID, pvlDocumentID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Refreshes the server copy of the document.
    ''' </summary>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    Friend Shared Function PwRefreshDocumentServerCopy(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Integer
        Try
            If aaApi_RefreshDocumentServerCopy(pvlProjectID, pvlDocumentID) Then
                Return 1
            End If
            Return PwLastErrorID()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the file name of the checked out document.
    ''' </summary>
    Friend Shared Function PwDocumentCheckedOutFilename(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nName As IntPtr
            nName = PwMalloc(AAAPI_MAX_FILENAME * 2)
            If aaApi_GetDocumentCheckedOutFileName(pvlProjectID, pvlDocumentID, nName, AAAPI_MAX_FILENAME) Then
                sRVal = Marshal.PtrToStringUni(nName)
            End If
            PwFree(nName)
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the file name of the copied out document.
    ''' </summary>
    Friend Shared Function PwDocumentCopiedOutFilename(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nName As IntPtr
            nName = PwMalloc(AAAPI_MAX_FILENAME * 2)
            If aaApi_GetDocumentCopiedOutFileName(pvlProjectID, pvlDocumentID, nName, AAAPI_MAX_FILENAME) Then
                sRVal = Marshal.PtrToStringUni(nName)
            End If
            PwFree(nName)
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the file name of the document in the datasource.
    ''' </summary>
    Friend Shared Function PwDocumentFilename(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nName As IntPtr
            nName = PwMalloc(AAAPI_MAX_FILENAME * 2)
            If aaApi_GetDocumentFileName(pvlProjectID, pvlDocumentID, nName, AAAPI_MAX_FILENAME) Then
                sRVal = Marshal.PtrToStringUni(nName)
            End If
            PwFree(nName)
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the name path of the project, separated by backslashes.
    ''' </summary>
    Friend Shared Function PwProjectNamePath(ByVal pvlProjectID As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nPath As IntPtr
            nPath = PwMalloc(AAAPI_MAX_FILENAME * 2)
            ' bUseDesc is False, so the path is built from project names.
            ' UrlFromProjectAndFilename places this path inside the moniker URL.
            If aaApi_GetProjectNamePath(pvlProjectID, False, "\"c, nPath, AAAPI_MAX_FILENAME) Then
                sRVal = Marshal.PtrToStringUni(nPath)
            End If
            PwFree(nPath)
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwIsDocumentCheckedIn(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Boolean
        Try
            Return aaApi_IsDocumentCheckedIn(pvlProjectID, pvlDocumentID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwIsDocumentCheckedOut(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Boolean
        Try
            Return aaApi_IsDocumentCheckedOut(pvlProjectID, pvlDocumentID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwIsDocumentCheckedOutToMe(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Boolean
        Dim bIsOutToMe As Boolean
        Try
            ' A failing call and "not checked out to me" both give False.
            If aaApi_IsDocumentCheckedOutToMe(pvlProjectID, pvlDocumentID, bIsOutToMe) Then
                Return bIsOutToMe
            End If
            Return False
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwIsDocumentCopyUpToDate(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Boolean
        Try
            Return aaApi_IsDocumentCopyUpToDate(pvlProjectID, pvlDocumentID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwIsDocumentExported(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Boolean
        Try
            Return aaApi_IsDocumentExported(pvlProjectID, pvlDocumentID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Documents 
#Region " Applications "
    ''' <summary>
    ''' The function selects application with given identifier to be current in the database.
    ''' </summary>
    ''' <param name="pvlApplicationID"></param>
    ''' <returns>true on success, false on failure.</returns>
    ''' <remarks>This function makes the application with specified ID "current". 
    ''' All subsequent API calls until a new application is selected will use the settings (working directory, 
    ''' versioning mode, temp files extension, etc.) of the current application. 
    ''' </remarks>
    Friend Shared Function PwSelectApplication(ByVal pvlApplicationID As Integer) As Boolean
        Try
            Dim bRVal As Integer = 0
            'The id of the application which shall be selected. 
            'It must be from site’s pool of available applications. 
            'If application with the specified ID is not found 0 is returned.
            bRVal = aaApi_SelectApplication(pvlApplicationID)
            ' Any positive value counts as selected. The call returns 0 when the id is not in the
            ' site's pool.
            If bRVal > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This function gets the given string property of the current application.
    ''' </summary>
    ''' <param name="pvlPropertyID">An integer that specifies the property on which the information is retrieved. See Application Parameters for the list of properties that may be used.</param>
    ''' <param name="pvlIndex">Specifies the index of the item for which the string is retrieved and only one value is currently supported: AADMSAI_APPL_NAME_CURRLNG with value 0. This tells the function the currently set language for application name should be returned.</param>
    ''' <returns>A string that recevies the retrieved information.</returns>
    ''' <remarks>This function should be called after calling aaApi_SelectApplication()</remarks>
    Friend Shared Function PwGetApplicationStringProperty(ByVal pvlPropertyID As Integer, _
                                                          ByVal pvlIndex As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nRVal As IntPtr
            nRVal = aaApi_GetApplicationStringProperty(pvlPropertyID, pvlIndex)
            If nRVal <> IntPtr.Zero Then
                sRVal = Marshal.PtrToStringUni(nRVal)
            End If
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function returns Id of ProjectWise application currently defined for the specified file extension. 
    ''' </summary>
    ''' <param name="pvsFilename">Absolute path to the file whose extension should be used</param>
    ''' <returns>The id of the ProjectWise application that is registered for the specified extension. 0 is returned if no application is registered.</returns>
    ''' <remarks></remarks>
    Friend Shared Function ApplicationIdFromFilename(ByVal pvsFilename As String) As Integer
        Try
            Dim sFilename As String = ""
            Dim sExtension As String = ""
            sFilename = FileNameOnlyFnS(pvsFilename, sExtension)
            ' Only the extension returned through sExtension is used; the file-name part is not
            ' needed.
            Return PwApplicationFromExtension(sExtension)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function returns Id of ProjectWise application currently defined for the specified file extension. 
    ''' </summary>
    ''' <param name="pvsExtension">Extension of the file including the dot. For example “.doc”</param>
    ''' <returns>The id of the ProjectWise application that is registered for the specified extension. 0 is returned if no application is registered.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwApplicationFromExtension(ByVal pvsExtension As String) As Integer
        Try
            'Returns Id of ProjectWise application currently defined for the specified file extension. 
            'If no application is registered for this extension 0 is returned. 
            'It is based on the user settings for file extension to application mappings.
            'The extension is searched for in the DmsExtApp key if it is defined. 
            'If not it is searched for in the MSWindowsExtApp key
            Return aaApi_GetFExtensionApplication(pvsExtension)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function returns the name of the application instance with the specified ID. 
    ''' </summary>
    ''' <param name="pvlApplicationID">The application identifier. It must be from site’s pool of applications. 
    ''' If it is lesser than zero the current application is used. If it is zero the function cannot be completed successfully.</param>
    ''' <returns>String that contains application's name</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwApplicationName(ByVal pvlApplicationID As Integer) As String
        Try
            Dim sRVal As String = ""
            ' Selecting changes the current application for every later API call, not only for
            ' reading this name.
            If PwSelectApplication(pvlApplicationID) Then
                sRVal = PwGetApplicationStringProperty(AADMSBUFFER_APPLICATION.PROP_NAME, 0)
            End If
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This function returns the name of the ProjectWise application that is defined for the specified extension.
    ''' </summary>
    ''' <param name="pvsExtension">The extension of the file with the dot. For example “.doc”.</param>
    ''' <returns>String that receives the name of the application if it is defined. If no application is registered for the specified extension, empty string is returned.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwApplicationNameFromExtension(ByVal pvsExtension As String) As String
        Try
            Dim lApplication As Integer = 0
            lApplication = PwApplicationFromExtension(pvsExtension)
            ' Zero means no application is registered, and negative values are treated the same
            ' way here.
            If lApplication > 0 Then
                Return PwApplicationName(lApplication)
            End If
            Return ""
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Applications
#Region "Document Properties"

    ''' <summary>
    ''' Returns the state name of the document. 
    ''' </summary>
    ''' <param name="pvlProjectID">Project ID.</param>
    ''' <param name="pvlDocumentID">Document ID.</param>
    ''' <returns>The state name of the document, or an empty string.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwDocumentStatus(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As String
        Try
            Dim lResult As Integer = aaApi_SelectDocument(pvlProjectID, pvlDocumentID)
            If lResult > 0 Then
                'Return state name of the currently selected document. 
                'It must be called after aaApi_SelectDocument() with valid project and document identifiers.
                Dim nStatus As IntPtr = aaApi_GetDocumentStringProperty(DOC_PROP.DMSSTATUS, 0)
                If nStatus <> IntPtr.Zero Then
                    Return Marshal.PtrToStringUni(nStatus)
                End If
            End If
            Return ""
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region ' Document Properties
#Region " User Settings "
    Friend Shared Function PwCurrentUserID() As Integer
        Try
            Return aaApi_GetCurrentUserId()
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwGetUserNumericSetting(ByVal pvlParameter As Integer) As Integer
        Try
            Dim lValue As Integer = aaApi_GetUserNumericSetting(pvlParameter)
            Return lValue
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwGetUserStringSetting(ByVal pvlParameter As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nValue As IntPtr
            nValue = PwMalloc(AAAPI_MAX_FILENAME * 2)
            If aaApi_GetUserStringSetting(pvlParameter, nValue, AAAPI_MAX_FILENAME) Then
                sRVal = Marshal.PtrToStringUni(nValue)
            End If
            PwFree(nValue)
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the user's working directory with backslashes.
    ''' </summary>
    Friend Shared Function PwUserWorkingDirectory() As String
        Try
            ' Forward slashes become backslashes so IsProjectWiseFile and GetProjectIdFromFilename
            ' can compare and cut file paths against this text.
            Return PwGetUserStringSetting(AADMS_PAR.WRK_WORKING_DIRECTORY).Replace("/"c, "\"c)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the working directory of the project inside the user's working directory.
    ''' </summary>
    Friend Shared Function PwProjectWorkingDirectory(ByVal pviProjectID As Integer) As String
        Try
            Dim sDirectory As String = PwUserWorkingDirectory()
            ' Projects below 100000 use "dms" followed by the plain id. From 100000 on, the folder
            ' is "d" followed by the id padded to at least seven digits. Example: project 42 gives
            ' "<working dir>\dms42\", and project 123456 gives "<working dir>\d0123456\".
            ' GetProjectIdFromFilename reads these names back, so the two must change together.
            If pviProjectID < 100000 Then
                sDirectory = sDirectory & "\dms" & pviProjectID.ToString() & "\"
            Else
                sDirectory = sDirectory & "\d" & pviProjectID.ToString("D7") & "\"
            End If
            Return sDirectory
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwSetUserNumericSetting(ByVal pvlParameter As Integer, ByVal pvlParameterValue As Integer) As Boolean
        Try
            Return aaApi_SetUserNumericSetting(pvlParameter, pvlParameterValue)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwSetUserStringSetting(ByVal pvlParameter As Integer, ByVal pvsParameterValue As String) As Boolean
        Try
            Return aaApi_SetUserStringSetting(pvlParameter, pvsParameterValue)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function PwSetUserWorkingDirectory(ByVal pvsWorkingDirectory As String) As Boolean
        Try
            Return PwSetUserStringSetting(AADMS_PAR.WRK_WORKING_DIRECTORY, pvsWorkingDirectory)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' User Settings
#Region " Document Checkout/Checkin "
    ''' <summary>
    ''' Checks in a document.
    ''' </summary>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    Friend Shared Function PwCheckInDocument(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Integer
        Try
            Dim lResult As Integer
            If aaApi_CheckInDocument(pvlProjectID, pvlDocumentID) Then
                lResult = 1
            Else
                lResult = PwLastErrorID()
            End If
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Checks in a document and leaves a local copy.
    ''' </summary>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    Friend Shared Function PwCheckInDocumentLeaveCopy(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As Integer
        Try
            Dim lResult As Integer
            If aaApi_CheckInDocumentLeaveCopy(pvlProjectID, pvlDocumentID) Then
                lResult = 1
            Else
                lResult = PwLastErrorID()
            End If
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Checks out a document into user's working directory for this project.
    ''' </summary>
    ''' <param name="pvlProjectID">The project in which the document is.</param>
    ''' <param name="pvlDocumentID">The document to be checked out.</param>
    ''' <param name="prsFileName">Receives the checked out file name in the user's working directory. 
    ''' On failure it receives the file name from the datasource.</param>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    ''' <remarks>
    ''' Checking out a document also automatically refreshes the server copy of the document, 
    ''' see <seealso cref="PwRefreshDocumentServerCopy"/>.
    ''' The document must be out of WIP state (checked-in by the user). 
    ''' Use <seealso cref="PwDocumentCheckedOutFilename"/> to obtain the checked-out file name.
    ''' </remarks>
    Friend Shared Function PwCheckOutDocument(ByVal pvlProjectID As Integer, _
                                              ByVal pvlDocumentID As Integer, _
                                              ByRef prsFileName As String, _
                                              Optional ByVal pvsWorkingDir As String = "") As Integer
        Try
            Dim lResult As Integer
            Dim nFilename As IntPtr
            Dim sFileName As String
            Dim sWorkingDir As String = ""
            nFilename = PwMalloc(AAAPI_MAX_FILENAME * 2)
            ' An empty working directory is sent as a null pointer rather than as an empty path. A
            ' non-empty one is passed as given. Copy-out and export do the same.
            If pvsWorkingDir = "" Then
                sWorkingDir = Nothing
            Else
                sWorkingDir = pvsWorkingDir
            End If
            If aaApi_CheckOutDocument(pvlProjectID, pvlDocumentID, sWorkingDir, nFilename, AAAPI_MAX_FILENAME) Then
                sFileName = Marshal.PtrToStringUni(nFilename)
                prsFileName = sFileName
                lResult = 1
            Else
                'Return file name from datasource
                prsFileName = PwDocumentFilename(pvlProjectID, pvlDocumentID)
                lResult = PwLastErrorID()
            End If
            PwFree(nFilename)
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies out a document into user's working directory for this project.
    ''' </summary>
    ''' <param name="pvlProjectID"></param>
    ''' <param name="pvlDocumentID"></param>
    ''' <param name="prsFileName"></param>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwCopyOutDocument(ByVal pvlProjectID As Integer, _
                                             ByVal pvlDocumentID As Integer, _
                                             ByRef prsFileName As String, _
                                             Optional ByVal pvsWorkingDir As String = "") As Integer
        Try
            Dim lResult As Integer
            Dim nFilename As IntPtr
            Dim sFileName As String = ""
            Dim sWorkingDir As String = ""
            nFilename = PwMalloc(AAAPI_MAX_FILENAME * 2)
            If pvsWorkingDir = "" Then
                sWorkingDir = Nothing
            Else
                sWorkingDir = pvsWorkingDir
            End If
            If aaApi_CopyOutDocument(pvlProjectID, pvlDocumentID, sWorkingDir, nFilename, AAAPI_MAX_FILENAME) Then
                sFileName = Marshal.PtrToStringUni(nFilename)
                prsFileName = sFileName
                lResult = 1
                'The file is in LeaveCopy out and needs to be read only so not to delete even if the MSRDONLY attribute is off 
                dalnoNex.Library.File.MFile.SetFileAttributes(prsFileName, FileAttributes.ReadOnly)
            Else
                lResult = PwLastErrorID()
            End If

            PwFree(nFilename)
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Export a document (creates a copy file in the project’s temporary location or in the specified working directory). This function doesn't change the document state.
    ''' </summary>
    ''' <param name="pvlProjectID"></param>
    ''' <param name="pvlDocumentID"></param>
    ''' <param name="prsFileName"></param>
    ''' <param name="pvsWorkingDir"></param>
    ''' <returns>1 on success, otherwise the id of the last error.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwExportDocument(ByVal pvlProjectID As Integer, _
                                            ByVal pvlDocumentID As Integer, _
                                            ByRef prsFileName As String, _
                                            ByVal pvsWorkingDir As String) As Integer
        Try
            Dim lResult As Integer
            Dim nFilename As IntPtr
            Dim sFileName As String = ""
            Dim sWorkingDir As String = ""
            nFilename = PwMalloc(AAAPI_MAX_FILENAME * 2)

            If pvsWorkingDir = "" Then
                sWorkingDir = Nothing
            Else
                sWorkingDir = pvsWorkingDir
            End If

            If aaApi_ExportDocument(pvlProjectID, pvlDocumentID, sWorkingDir, nFilename, AAAPI_MAX_FILENAME) Then
                sFileName = Marshal.PtrToStringUni(nFilename)
                prsFileName = sFileName
                lResult = 1
            Else
                lResult = PwLastErrorID()
            End If

            PwFree(nFilename)
            Return lResult

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region ' Document Checkout/CheckIn
#Region " Document Guid/Id "
    ''' <summary>
    ''' Return the ProjectWise document GUID for the specified document ID.
    ''' </summary>
    ''' <param name="pvlProjectID">Project ID.</param>
    ''' <param name="pvlDocumentID">Document ID.</param>
    ''' <returns>Returns the GUID corresponding to the specified document when the function is successful.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwIdToGUID(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As _GUID
        Try
            'Return the document GUID for the specified document ID
            Dim tDocIds() As _AADOC_ITEM   'DMS_BASE_ID
            ReDim tDocIds(0)
            tDocIds(0).lProjectID = pvlProjectID
            tDocIds(0).lDocumentID = pvlDocumentID
            Dim tDocGuids() As _GUID 'DMS_GUID
            ReDim tDocGuids(0)
            ' Uses one-element arrays: one id pair in, one GUID out. On failure, Nothing becomes
            ' the default _GUID value; there is no separate failure flag for the caller.
            If aaApi_GetDocumentGUIDsByIds(1, _
                                           tDocIds, _
                                           tDocGuids) Then
                'Return the resultant GUID
                Return tDocGuids(0)
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Gets the document id and project id of a document given the ProjectWise document GUID.
    ''' </summary>
    ''' <param name="pvoGuid">Document GUID identifies the entire set/file and doesn’t change upon versioning.</param>
    ''' <param name="priProjectID">Project ID. If the project cannot be found 0 is returned. 
    ''' -1 if the GUID is not found.</param>
    ''' <param name="priDocumentID">Document ID. If the document is not found 0 is returned. 
    ''' -1 if the GUID is not found.</param>
    ''' <remarks></remarks>
    Friend Shared Function PwGuidToId(ByVal pvoGuid As _GUID, ByRef priProjectID As Integer, ByRef priDocumentID As Integer) As Integer
        Try
            Dim lResult As Integer

            'gets a list of document id and project ID
            Dim guidDocument(0) As _GUID
            guidDocument(0) = pvoGuid
            Dim idDocument(0) As _AADOC_ITEM
            If aaApi_GetDocumentIdsByGUIDs(guidDocument.Length, guidDocument, idDocument) Then
                priProjectID = idDocument(0).lProjectID
                priDocumentID = idDocument(0).lDocumentID
                lResult = 1
            Else
                lResult = PwLastErrorID()
                ' Folding 50000 into -1 lets callers tell "no document for this GUID" apart from
                ' other error ids, which pass through unchanged. A result of 1 means success.
                If lResult = 50000 Then 'DMSCLI_ERR_GUID_NOTFND
                    'This occurs if the Moniker does not have a Document Guid 
                    'because no document is linked to this moniker
                    lResult = -1
                End If
            End If
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Document Guid/Id
#Region " Document Moniker/URL "
    ''' <summary>
    ''' Returns the document's moniker
    ''' </summary>
    ''' <param name="pvlProjectID"></param>
    ''' <param name="pvlDocumentID"></param>
    ''' <returns>A moniker for the document on success, NULL on failure</returns>
    ''' <remarks>"aaApi_GetDocumentMoniker()"</remarks>
    Friend Shared Function PwDocumentMoniker(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As IntPtr
        Try
            Dim hMonikers() As IntPtr
            Dim tDocIds(0) As _AADOC_ITEM 'DMS_BASE_ID
            tDocIds(0).lProjectID = pvlProjectID
            tDocIds(0).lDocumentID = pvlDocumentID

            ReDim hMonikers(0)
            ' Uses one-element arrays: one id pair in, one moniker out. A failing call returns
            ' IntPtr.Zero, which PwDocumentUrl turns into an empty string.
            If aaApi_GetDocumentMonikers(1, tDocIds, hMonikers) Then
                Return hMonikers(0)
            Else
                Return IntPtr.Zero
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Return the ProjectWise moniker URL for the specified document 
    ''' </summary>
    ''' <param name="pvlProjectID">Project ID</param>
    ''' <param name="pvlDocumentID">Document ID</param>
    ''' <returns>Returns the ProjectWise moniker URL for the specified document</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwDocumentUrl(ByVal pvlProjectID As Integer, ByVal pvlDocumentID As Integer) As String
        Try
            'Get the document moniker
            Dim hMoniker As IntPtr = IntPtr.Zero
            hMoniker = PwDocumentMoniker(pvlProjectID, pvlDocumentID)
            If hMoniker <> IntPtr.Zero Then
                Return MonikerToUrl(hMoniker)
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts a moniker representing a vault or ProjectWise document to a string.
    ''' </summary>
    ''' <param name="hMoniker">Pointer to a moniker. The moniker should represent a vault or ProjectWise document.</param>
    ''' <param name="ulFlags">Flags that define the representation and level of detail of the string. 
    ''' See AAMONIKERF for more details.</param>
    ''' <returns>The string on success, an error text on failure. </returns>
    ''' <remarks></remarks>
    Friend Shared Function PwMonikerToString(ByVal hMoniker As IntPtr, ByVal ulFlags As UInteger) As String
        Try
            Dim hStrings() As IntPtr  'LPDMS_STRING
            ReDim hStrings(0)
            hStrings(0) = hMoniker
            Dim hString As IntPtr 'HGLOBAL 
            Dim hData() As IntPtr
            hString = PwMalloc(4)
            ' hString receives a handle written by aaApi_MonikersToStrings. Reading the text takes
            ' two hops: first the handle is copied out of hString, then the string pointer stored
            ' in the handle's block, and only then the characters.
            If aaApi_MonikersToStrings(1, hStrings, hString, ulFlags) Then
                ReDim hData(0)
                ' First hop: the handle value held in the 4-byte buffer.
                Marshal.Copy(hString, hData, 0, 1)
                Dim pszStrings() As IntPtr 'LPTSTR 
                ReDim pszStrings(0)
                ' Second hop: the first string pointer in the handle's block. Only one moniker was
                ' passed in, so only index 0 is read.
                Marshal.Copy(hData(0), pszStrings, 0, 1)
                PwMonikerToString = Marshal.PtrToStringUni(pszStrings(0))
                Marshal.FreeHGlobal(hData(0))

                ' free the buffer allocated above before return
                PwFree(hString)
            Else
                'Handle error conditions here. 
                PwFree(hString)
                Dim lErrorId As Integer = PwLastErrorID()
                ' On failure the result is text of the form "Error <id>:<message>", not an empty
                ' string. MonikerToUrl, MonikerToUrn and PwDocumentUrl hand this text back in the
                ' same string they use for a URL. A caller that needs to tell the two apart has to
                ' check for this prefix.
                Return "Error " & lErrorId.ToString & ":" & PwLastErrorMessage()
            End If
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts a string to a moniker.
    ''' </summary>
    ''' <returns>The moniker on success, IntPtr.Zero on failure.</returns>
    Friend Shared Function PwStringToMoniker(ByVal pvsMoniker As String, ByVal ulFlags As UInteger) As IntPtr
        Try
            Dim hMonikers() As IntPtr
            Dim sStrings(0) As String
            sStrings(0) = pvsMoniker
            ReDim hMonikers(0)
            ' Uses one-element arrays: one string in, one moniker handle out. The handle is
            ' returned as given by the API, and IntPtr.Zero signals failure.
            If aaApi_StringsToMonikers(1, hMonikers, sStrings, ulFlags) Then
                Return hMonikers(0)
            End If
            Return IntPtr.Zero
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Gets the project and document id of the document a moniker URL points to.
    ''' </summary>
    ''' <returns>1 on success, -1 if the URL or GUID is not found, otherwise the id of the last error.</returns>
    Friend Shared Function PwUrlToDocumentID(ByVal pvsMonikerUrl As String, _
                                             ByRef prlProjectID As Integer, _
                                             ByRef prlDocumentID As Integer) As Integer
        Dim hMoniker As IntPtr
        Dim lDocumentID, lProjectID As Integer
        Try
            ' The result starts at -1, so a URL that gives no moniker reports -1. That is the same
            ' code PwGuidToId uses for a GUID with no document behind it. prlProjectID and
            ' prlDocumentID are written only when the result is 1.
            Dim lResult As Integer = -1
            hMoniker = UrlToMoniker(pvsMonikerUrl)
            If hMoniker = IntPtr.Zero Then
            Else
                ' The moniker is resolved to its document GUID, and the GUID then to ids, so a
                ' moniker with no linked document ends as -1 through PwGuidToId.
                Dim oGuid As _GUID = PwMonikerToGUID(hMoniker)
                lResult = PwGuidToId(oGuid, lProjectID, lDocumentID)
                If lResult = 1 Then
                    prlProjectID = lProjectID
                    prlDocumentID = lDocumentID
                End If
            End If
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Parses a moniker URL using the same resource-location form that MonikerToUrl writes. Returns
    ''' IntPtr.Zero when the string cannot be turned into a moniker.
    ''' </summary>
    Friend Shared Function UrlToMoniker(ByVal pvsMonikerUrl As String) As IntPtr
        Try
            Return PwStringToMoniker(pvsMonikerUrl, AAMONIKERF.RESOURCE_LOCATION)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the document GUID of a moniker.
    ''' </summary>
    Friend Shared Function PwMonikerToGUID(ByVal pvhMoniker As IntPtr) As _GUID
        Dim hGuid As IntPtr
        Dim oGuid As _GUID
        Try
            oGuid = New _GUID
            hGuid = PwMalloc(Marshal.SizeOf(oGuid))
            hGuid = aaApi_GetDocumentGuidFromMoniker(pvhMoniker)
            oGuid = CType(Marshal.PtrToStructure(hGuid, GetType(_GUID)), _GUID)
            Return oGuid
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function UrlExists(ByVal pvsMonikerUrl As String) As Boolean
        Try
            ' "Exists" here means only that PwStringToMoniker returned a non-zero handle for the
            ' string.
            Dim hMoniker As IntPtr = UrlToMoniker(pvsMonikerUrl)
            If hMoniker = IntPtr.Zero Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function MonikerToUrl(ByVal hMoniker As IntPtr) As String
        Try
            ' VISUAL Or RESOURCE_LOCATION is &H10 Or &H1 = &H11 (17): a backslash-joined path
            ' whose resource part names the machine location. UrlToMoniker parses with
            ' RESOURCE_LOCATION, so both sides use the same resource form.
            Return PwMonikerToString(hMoniker, AAMONIKERF.VISUAL Or AAMONIKERF.RESOURCE_LOCATION)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function MonikerToUrn(ByVal hMoniker As IntPtr) As String
        Try
            ' VISUAL Or RESOURCE_NAME is &H12 (18). The resource part uses the vault or datasource
            ' name instead of the machine location.
            Return PwMonikerToString(hMoniker, AAMONIKERF.VISUAL Or AAMONIKERF.RESOURCE_NAME)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function


#End Region ' Document Moniker/URL

#Region " Authentication "
    ''' <summary>
    ''' These are flag bits. ANY_PREF is 1 Or 2 = 3, the value PwAutoLoginSetPreference passes.
    ''' </summary>
    <Flags()> _
    Private Enum AUTOLOGIN As UInteger
        CURRENT_USER_PREF = 1
        MACHINE_PREF = 2
        FOR_CURRENT_APP_CLASS = 4
        DELETE_PREFERENCE = 8

        ANY_PREF = (CURRENT_USER_PREF Or MACHINE_PREF)
    End Enum
    ''' <summary>
    ''' Specifies which IDMS options to be enabled and disabled in login and datasource dialogs 
    ''' displayed by function aaApi_LoginDlgExt()
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()> _
    Private Enum AALOGIN As UInteger
        'Hides the schema parameter in the Login dialog.
        HIDESCHEMA = &H1

        'Do not select automatically the datasource when only one datasource is available. 
        'Specified to comply with old behavior.
        NO_DS_SELECT = &H2

        'The password is optional.
        PASSWD_NOT_REQUIRED = &H4

        'NO ICON
        NO_ICON = &H10

        'tells the function that the datasource name is specified and should not be changed. 
        'This flag is automatically removed if the datasource name is changed, or an attempt to change it is detected.
        SILENT = &H20

        'Don’t ask for verification of new password if prompted by datasource.
        PASSWD_DONT_ASK_VERIFY = &H40

        'Don’t precreate the current working directory for the new logged user
        NO_WORKING_DIR_PRECREATE = &H80

        'Reuse the same DMS session only
        REUSE_SESSION = &H100

        'Not allow to change the user name (and disable the Change button but allow to change the password if allowed by the datasource). 
        'If a valid user name is specified it is used, otherwise, the currently logged in user is used. 
        'Otherwise, the user is prompted to enter a proper user name.
        NO_USER_CHANGE = &H200

        'Administrative login allows to log in with password stored in the datasource or to reset the user’s password to the password stored in the datasource. 
        'If this flag is specified the user name and password may be submitted, or manually entered in the dialog. 
        'With this flag administrator can bypass the locked out status or reset the user's password.
        ADMINISTRATIVE = &H10000

        'Don't display Windows authentication as option in Login dialog. Specified to return old behavior.
        HIDE_SSO_GROUP = &H20000

        'Exclude Standard datasources from the Login dialog datasource combo list
        FILTER_DATASOURCE_LIST = &H40000

        'Do not store the user credentials for autologin
        NO_AUTOLOGIN = &H80000

        'First parameter (pTarget) is IDMS_SERVER struct type
        DATASOURCE_AS_SERVER = &H10000000
    End Enum


    <StructLayout(LayoutKind.Sequential)> _
    Private Structure _AUTOLOGIN_PREFERENCE
        Public mask As UInteger              ' a bitmask of fields belwo that should be set in the preference, the rest will be ignored
        Public datasourceName As String
        Public userName As String
        Public password As String            'encrypted password
    End Structure

    ''' <summary>
    ''' Logs in to the datasource with user name and password.
    ''' </summary>
    Friend Shared Function PwLogin(ByVal pvsDatasourceName As String, _
                                   ByVal pvsUserName As String, _
                                   ByVal pvsPassword As String) As Boolean
        Try
            Return aaApi_Login(0, pvsDatasourceName, pvsUserName, pvsPassword, IntPtr.Zero)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Logs in to the datasource with Windows authentication.
    ''' </summary>
    Friend Shared Function PwLoginSSO(ByVal pvsDatasourceName As String) As Boolean
        Try
            Return aaApi_Login2(0, pvsDatasourceName, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function

#End Region ' Authentication
#Region " Datasources "
    ''' <summary>
    ''' The function returns names of all loaded datasource objects.
    ''' </summary>
    ''' <param name="lIndex">The index of the datasource object whose name is retrieved. 
    ''' lIndex must be within the range returned by the previous call of ::aaApi_SelectDatasources().</param>
    ''' <returns>The name of the specified datasource object. </returns>
    ''' <remarks>It is evaluated to an empty string if lIndex is not in the specified range</remarks>
    Friend Shared Function PwGetDatasourceFullname(ByVal lIndex As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nRVal As IntPtr
            nRVal = aaApi_GetDatasourceFullName(lIndex)
            If nRVal <> IntPtr.Zero Then
                sRVal = Marshal.PtrToStringUni(nRVal)
            End If
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function returns names of all loaded datasource objects.
    ''' </summary>
    ''' <param name="lIndex">The index of the datasource object whose name is retrieved. 
    ''' lIndex must be within the range returned by the previous call of ::aaApi_SelectDatasources().</param>
    ''' <returns>The name of the specified datasource object. </returns>
    ''' <remarks>It is evaluated to an empty string if lIndex is not in the specified range</remarks>
    Friend Shared Function PwGetDatasourceName(ByVal lIndex As Integer) As String
        Try
            Dim sRVal As String = ""
            Dim nRVal As IntPtr
            nRVal = aaApi_GetDatasourceName(lIndex)
            If nRVal <> IntPtr.Zero Then
                sRVal = Marshal.PtrToStringUni(nRVal)
            End If
            Return sRVal
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The function selects all available datasource objects.
    ''' </summary>
    ''' <param name="prsDatasourceNames"></param>
    ''' <param name="prsDatasourceFullNames"></param>
    ''' <returns>The function returns the number of loaded datasources.</returns>
    ''' <remarks></remarks>
    Friend Shared Function PwLoadDatasources(ByRef prsDatasourceNames As String(), _
                                             ByRef prsDatasourceFullNames As String()) As Integer
        Try
            Dim lCnt As Integer
            ' aaApi_SelectDatasources loads the list that PwGetDatasourceName and
            ' PwGetDatasourceFullname index into, so it must run before them. Valid indexes are 0
            ' to lCnt - 1.
            lCnt = aaApi_SelectDatasources()
            Dim iIndx As Integer
            If lCnt > 0 Then
                ReDim prsDatasourceNames(lCnt - 1)
                ReDim prsDatasourceFullNames(lCnt - 1)
                For iIndx = 0 To lCnt - 1
                    prsDatasourceNames(iIndx) = PwGetDatasourceName(iIndx)
                    prsDatasourceFullNames(iIndx) = PwGetDatasourceFullname(iIndx)
                Next
            Else
                ' ReDim to -1 gives an empty array. prsDatasourceFullNames is reassigned only when
                ' lCnt > 0.
                ReDim prsDatasourceNames(-1)
            End If
            Return lCnt
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Datasources

#Region "Autologin"

    ''' <summary>
    '''  Configure an auto-logon to a datasource as a specific user for any application by using a specific application class name typically associated with an IDMS integration.
    ''' </summary>
    ''' <param name="pvsAppClassName"></param>
    ''' <param name="pvsDatasource"></param>
    ''' <param name="pvsUserName"></param>
    ''' <param name="pvsPassword"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function PwAutoLoginSetPreference(ByVal pvsAppClassName As String, _
                                                    ByVal pvsDatasource As String, _
                                                    ByVal pvsUserName As String, _
                                                    ByVal pvsPassword As String) As Integer
        Try
            Dim iResult As Integer = 1
            Dim oPreference As New _AUTOLOGIN_PREFERENCE
            oPreference.mask = &H7UI ' one bit a field, in order: datasourceName 1, userName 2, password 4
            oPreference.datasourceName = pvsDatasource
            oPreference.userName = pvsUserName
            oPreference.password = pvsPassword
            ' ANY_PREF is CURRENT_USER_PREF Or MACHINE_PREF = 3, so both preference scopes are
            ' requested. The function returns 1 on success or the last error id.
            Dim bResult As Boolean = aaApi_AutoLoginSetPreference(pvsAppClassName, AUTOLOGIN.ANY_PREF, oPreference)
            If Not bResult Then
                iResult = PwLastErrorID()
            End If
            Return iResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This function is used to specify the application class name of the current integration. 
    ''' When used this name is automatically substituted in any case where the ‘%igname’ token is used.
    ''' </summary>
    ''' <param name="pvsAppClassName"></param>
    ''' <remarks></remarks>
    Friend Shared Sub PwSetIntegratedAppClassName(ByVal pvsAppClassName As String)
        Try
            'This function sets or resets (if a NULL pointer is specified) 
            'the application class name of the current integration. 
            'When set it is automatically used to substitute ‘%igname’ token 
            'in the string returned from aaApi_ComposeFullApplicationString().
            aaApi_SetIntegratedAppClassName(pvsAppClassName)

        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

#End Region 'AutoLogin
#Region "ADMIN Combo"
    ''' <summary>
    ''' Fills the given combo window with the site's applications, shown by name.
    ''' </summary>
    Friend Shared Function PwFillApplicationCombo(ByVal hWnd As IntPtr) As Integer
        Try
            ' Returns 1 when the combo was filled and 0 otherwise. &H8 is AACTLTXT.USENAMES, and
            ' the default id passed is 0.
            Dim lCurrent As Integer = 0  'the id of the current application, if 0, defaults to the "Desktop" application
            Dim bResult As Boolean
            Dim ulFlags As UInteger
            'Fill Application Combo with available applications. option is button
            ulFlags = &H8 'AACTLTXT.USENAMES
            bResult = aaApi_FillApplicationCombo(hWnd, ulFlags, 0)
            If bResult Then
                Return 1
            End If
            Return lCurrent
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Admin Combo 
#Region "Dialog"
    ''' <summary>
    ''' Shows the login dialog and returns True only on IDOK. prsReturnMessage always receives a
    ''' short outcome text, or the last error message for unexpected codes.
    ''' </summary>
    Friend Shared Function PwLogonDialog(ByRef prsDatasource As String, _
                                         ByVal pvsUserName As String, _
                                         ByVal pvsPassword As String, _
                                         ByVal pvsSchema As String, ByRef prsReturnMessage As String, _
                                         Optional ByVal pvsDialogTitle As String = "") As Boolean
        Try

            Dim nDataSource As IntPtr
            nDataSource = PwMalloc(AAAPI_MAX_FILENAME * 2)
            ' Two zero bytes form an empty UTF-16 string, so the buffer holds a terminated string
            ' rather than leftover memory when the dialog first reads it.
            Dim bytes(1) As Byte
            bytes(0) = 0
            bytes(1) = 0
            Marshal.Copy(bytes, 0, nDataSource, 2)
            Dim iResult As Integer = aaApi_LoginDlgExt(IntPtr.Zero, pvsDialogTitle, 0, nDataSource, AAAPI_MAX_FILENAME, pvsUserName, pvsPassword, pvsSchema)
            Select Case iResult
                'Possible values are:
                'IDABORT: Abort? Retry? Fail? pressed during the signing in process.
                'IDCANCEL: Login dialog is cancelled.
                'IDOK: Successful comletion.
                Case PwDialogReturnCode.IDABORT
                    prsReturnMessage = "Abort? Retry? Fail?"
                Case PwDialogReturnCode.IDCANCEL
                    prsReturnMessage = "Cancel"
                Case PwDialogReturnCode.IDOK
                    prsReturnMessage = "Logged In"
                    ' The datasource buffer is read only on IDOK. For every other result,
                    ' prsDatasource keeps the caller's value.
                    prsDatasource = Marshal.PtrToStringUni(nDataSource)
                Case Else
                    prsReturnMessage = PwLastErrorMessage()
                    ' The error is removed after its text is taken, so a later PwLastErrorMessage
                    ' does not report this dialog's error again.
                    PwRemoveLastError()
            End Select
            ' The buffer is freed after the Select so that every branch, including the IDOK read,
            ' has finished with it.
            PwFree(nDataSource)
            If iResult = PwDialogReturnCode.IDOK Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shows the Open Document dialog and checks out or copies out the selected document.
    ''' </summary>
    ''' <returns>The dialog result, or the check out error if the document is checked out elsewhere.</returns>
    Friend Shared Function PwOpenDocumentDialog(ByVal pviApplicationID As Integer, _
                                                ByRef prlProjectID As Integer, _
                                                ByRef prlDocumentID As Integer, _
                                                ByRef prlSetID As Integer, _
                                                ByRef prsFileName As String, _
                                                ByVal pvbDialogReadOnly As Boolean, _
                                                ByRef prbDocumentReadOnly As Boolean, _
                                                ByVal pvsWorkingDirectory As String, _
                                                Optional ByVal pvsTitle As String = "") As Integer
        Dim lResult, lCheckOut As Integer
        Dim sFileName As String
        Dim ulFlags As UInteger
        Try
            ' AAOPENDLG.GET_IDS_ONLY (&H4) is combined with AADOCOPEN.READONLY (&H1) in one value.
            ' A read-only dialog therefore sends 5.
            ulFlags = AAOPENDLG.GET_IDS_ONLY
            If pvbDialogReadOnly Then
                ulFlags = ulFlags Or AADOCOPEN.READONLY
            End If
            ' With GET_IDS_ONLY the dialog returns only project, document and set ids. No file
            ' name buffer is passed (IntPtr.Zero, length 0), so the local file comes from the
            ' check-out or copy-out done below.
            lResult = aaApi_OpenDocumentDlg(IntPtr.Zero, pvsTitle, ulFlags, "", pviApplicationID, prlProjectID, prlDocumentID, prlSetID, IntPtr.Zero, 0, prbDocumentReadOnly)
            Select Case lResult
                Case PwDialogReturnCode.IDOK
                    sFileName = ""
                    ' prbDocumentReadOnly is the value the dialog wrote back. When read-only is
                    ' wanted but the user already holds the check-out, the existing checked-out
                    ' file is reused instead of making a copy-out.
                    If prbDocumentReadOnly Then
                        If PwIsDocumentCheckedOutToMe(prlProjectID, prlDocumentID) Then
                            sFileName = PwDocumentCheckedOutFilename(prlProjectID, prlDocumentID)
                        Else
                            lCheckOut = PwCopyOutDocument(prlProjectID, prlDocumentID, sFileName, pvsWorkingDirectory)
                        End If
                    Else
                        ' If check-out fails, PwCheckOutDocument puts the datasource file name,
                        ' not a local path, into sFileName. Only the two "checked out elsewhere"
                        ' codes below trigger a fallback. Any other check-out error leaves lResult
                        ' at IDOK with that datasource name in prsFileName.
                        lCheckOut = PwCheckOutDocument(prlProjectID, prlDocumentID, sFileName, pvsWorkingDirectory)
                        Select Case lCheckOut
                            ' These two error ids come from PwLastErrorID after the failed
                            ' check-out. lResult is replaced by the error id so the caller can see
                            ' the document was not opened for writing. prbDocumentReadOnly is
                            ' forced to True to match the copy-out that follows.
                            Case PwDialogReturnCode.ID_ALREADY_CHECKED_OUT_DIFF_USER, _
                                 PwDialogReturnCode.ID_ALREADY_CHECKED_OUT_DIFF_NODE
                                'Checked out elsewhere: open a read only copy
                                lResult = lCheckOut
                                prbDocumentReadOnly = True
                                lCheckOut = PwCopyOutDocument(prlProjectID, prlDocumentID, sFileName, pvsWorkingDirectory)
                        End Select
                    End If
                    ' prsFileName is written only when the dialog returned IDOK. For any other
                    ' result it keeps the caller's value.
                    prsFileName = sFileName.Trim()
            End Select
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shows the extended select dialog and returns the selected documents.
    ''' </summary>
    Friend Shared Function PwOpenDocumentsDialog(ByRef proDocs As _OPENMULTIDOC(), _
                                                 ByRef prlProjectID As Integer, _
                                                 ByVal pvbDialogReadOnly As Boolean, _
                                                 ByRef prbDocumentReadOnly As Boolean, _
                                                 Optional ByVal pvsTitle As String = "") As Integer
        Dim hDocuments As IntPtr
        Dim lApplicationID, lCount, lFilterIndex, lProjectID, lResult As Integer
        Dim oDocs() As _OPENMULTIDOC
        Dim ulFlags As AAOPENDLG2
        Dim lSize As Integer
        Dim bytes() As Byte
        Dim iIndx As Integer
        Dim hItem As IntPtr
        Try
            lApplicationID = 0
            lProjectID = prlProjectID
            ' hDocuments is passed ByRef, and the dialog writes the address of its result array
            ' into it. That address is what reaches PwFree at the end, so every item must be
            ' copied out before then.
            hDocuments = PwMalloc(4)
            ulFlags = CType(0, AAOPENDLG2)
            If pvbDialogReadOnly Then
                ulFlags = ulFlags Or AAOPENDLG2.READONLY
            End If
            lResult = aaApi_DocumentExtendedSelectDlg(IntPtr.Zero, pvsTitle, lProjectID, lApplicationID, ulFlags, lCount, hDocuments, IntPtr.Zero, lFilterIndex)
            If lResult = PwDialogReturnCode.IDOK AndAlso lCount > 0 Then
                ' _OPENMULTIDOC marshals to 532 bytes: two 4-byte integers, 260 UTF-16 characters
                ' (520 bytes) and a 4-byte BOOL. Three selected documents therefore span 1596
                ' bytes.
                lSize = Marshal.SizeOf(GetType(_OPENMULTIDOC))
                ReDim bytes(lCount * lSize)
                Marshal.Copy(hDocuments, bytes, 0, lCount * lSize)
                ReDim oDocs(lCount - 1)
                For iIndx = 0 To lCount - 1
                    ' Each item is copied into its own unmanaged block so PtrToStructure can
                    ' unmarshal it from native layout, including the fixed-length FilePath text.
                    ' The block is released straight after.
                    hItem = Marshal.AllocHGlobal(lSize)
                    Marshal.Copy(bytes, iIndx * lSize, hItem, lSize)
                    oDocs(iIndx) = DirectCast(Marshal.PtrToStructure(hItem, GetType(_OPENMULTIDOC)), _OPENMULTIDOC)
                    Marshal.FreeHGlobal(hItem)
                Next
                ' proDocs is replaced only on IDOK with at least one item. Otherwise the caller's
                ' array is left as it was.
                proDocs = oDocs
            End If
            PwFree(hDocuments)
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shows the check in action dialog for the document.
    ''' </summary>
    ''' <returns>ID_CHECK_IN, ID_FREE, ID_LEAVE_CHECKED_OUT or IDCANCEL.</returns>
    Friend Shared Function PwCheckInDocumentDialog(ByRef prlProjectID As Integer, _
                                                   ByRef prlDocumentID As Integer, _
                                                   ByVal pvsFileName As String, _
                                                   ByRef prsComment As String, _
                                                   Optional ByVal pvsTitle As String = "") As Integer
        Dim bNewVersion As Boolean
        Dim lResult As Integer
        Dim tDocIds() As _AADOC_ITEM
        Try
            bNewVersion = False
            ReDim tDocIds(0)
            tDocIds(0).lProjectID = prlProjectID
            tDocIds(0).lDocumentID = prlDocumentID
            ' No comment buffer is passed (IntPtr.Zero, length 0), so the dialog gives back no
            ' comment text. This is why prsComment is cleared on ID_CHECK_IN.
            lResult = aaApi_DocumentCheckInActionDlg2(IntPtr.Zero, pvsTitle, 0, 0, tDocIds, tDocIds.Length, bNewVersion, IntPtr.Zero, 0)
            Select Case lResult
                Case PwDialogReturnCode.ID_CHECK_IN
                    prsComment = ""
                ' These three codes pass through unchanged.
                Case PwDialogReturnCode.ID_FREE, PwDialogReturnCode.ID_LEAVE_CHECKED_OUT, PwDialogReturnCode.IDCANCEL
                Case Else
                    ' Any other code is folded into IDCANCEL, so callers only ever see
                    ' ID_CHECK_IN, ID_FREE, ID_LEAVE_CHECKED_OUT or IDCANCEL.
                    lResult = PwDialogReturnCode.IDCANCEL
            End Select
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The file name is sent with its character count as the length. The dialog can change
    ''' prlProjectID and prlDocumentID through ByRef.
    ''' </summary>
    Friend Shared Function PwSaveDocumentDialog(ByRef prlProjectID As Integer, _
                                                ByRef prlDocumentID As Integer, _
                                                ByVal pvsfileName As String, _
                                                Optional ByVal pvsTitle As String = "") As Integer
        Try
            Dim lResult As Integer
            Dim ulDlgType As UInteger = AADOCDLG.LEAVE_OUT
            lResult = aaApi_SaveDocumentDlg(IntPtr.Zero, pvsTitle, ulDlgType, prlProjectID, prlDocumentID, pvsfileName, pvsfileName.Length)
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the dialog code. Project and document ids come back through ByRef.
    ''' </summary>
    Friend Shared Function PwSelectDocumentDialog(ByRef prlProjectID As Integer, _
                                                  ByRef prlDocumentID As Integer, _
                                                  Optional ByVal pvsTitle As String = "") As Integer
        Try
            Dim lResult As Integer = aaApi_SelectDocumentDlg(IntPtr.Zero, pvsTitle, 0, prlProjectID, prlDocumentID)
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shows the select documents dialog and returns the selected documents.
    ''' </summary>
    Friend Shared Function PwSelectDocumentsDialog(ByRef proDocuments As _AADOC_ITEM(), _
                                                   Optional ByVal pvsTitle As String = "") As Integer
        Dim hItems As IntPtr
        Dim lApplicationID, lCount, lProjectID, lResult As Integer
        Dim bytes() As Byte
        Dim lSize, iIndx As Integer
        Dim hItem As IntPtr
        Try
            lProjectID = 0
            lApplicationID = 0
            ' hItems is passed ByRef, and the dialog writes the address of its item array into it.
            ' That address is what reaches PwFree, so all items are copied out first.
            hItems = PwMalloc(4)
            lResult = aaApi_SelectDocumentsDlg(IntPtr.Zero, pvsTitle, lProjectID, lApplicationID, lCount, hItems)
            If lResult = PwDialogReturnCode.IDOK AndAlso lCount > 0 Then
                ' _AADOC_ITEM marshals to 8 bytes (project id, then document id), so five selected
                ' documents span 40 bytes.
                lSize = Marshal.SizeOf(GetType(_AADOC_ITEM))
                ReDim bytes(lCount * lSize)
                Marshal.Copy(hItems, bytes, 0, lCount * lSize)
                ' proDocuments is resized and filled only on IDOK with at least one item.
                ' Otherwise it keeps the caller's array.
                ReDim proDocuments(lCount - 1)
                For iIndx = 0 To lCount - 1
                    hItem = Marshal.AllocHGlobal(lSize)
                    Marshal.Copy(bytes, iIndx * lSize, hItem, lSize)
                    proDocuments(iIndx) = DirectCast(Marshal.PtrToStructure(hItem, GetType(_AADOC_ITEM)), _AADOC_ITEM)
                    Marshal.FreeHGlobal(hItem)
                Next
            End If
            PwFree(hItems)
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the project id the dialog chose, or -1 when it was not closed with IDOK. The project
    ''' id is passed by value, so the dialog writes its choice into the parameter.
    ''' </summary>
    Friend Shared Function PwSelectProjectDialog(ByVal pvlProjectID As Integer, _
                                                 Optional ByVal pvsTitle As String = "") As Integer
        Try
            Dim lResult As Integer = -1
            lResult = aaApi_SelectProjectDlg(IntPtr.Zero, pvsTitle, pvlProjectID)
            Select Case lResult
                Case PwDialogReturnCode.IDOK
                    lResult = pvlProjectID
                Case Else
                    lResult = -1
            End Select
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Shows the select project dialog.
    ''' </summary>
    ''' <returns>The selected project id, or -1 if no project was selected.</returns>
    Friend Shared Function PwSelectProjectDialog2(ByVal pvlProjectID As Integer, _
                                                  Optional ByVal pvsTitle As String = "") As Integer
        Try
            Dim hIcon As IntPtr
            Dim lProjectID As Integer = pvlProjectID
            Dim lResult As Integer = -1
            Dim sRootText As String = ""
            Dim ulFlags As UInteger = 0
            hIcon = IntPtr.Zero
            lResult = aaApi_SelectProjectDlg2(IntPtr.Zero, pvsTitle, sRootText, ulFlags, hIcon, lProjectID)
            ' Only IDOK returns a project id: the value the dialog wrote into lProjectID, which
            ' started as the caller's id. Every other result, including cancel, gives -1.
            Select Case lResult
                Case PwDialogReturnCode.IDABORT
                    lResult = -1
                Case PwDialogReturnCode.IDOK
                    lResult = lProjectID
                Case PwDialogReturnCode.IDCANCEL
                    lResult = -1
                Case Else
                    lResult = -1
            End Select
            Return lResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ALL is 0, not the Or of the other bits. PwInitialize passes it as the literal 0.
    ''' </summary>
    <Flags()> _
    Private Enum AAMODULE As UInteger
        ALL = 0
        EXPLORER = &H1
        PLANNER = &H2
        ANALYST = &H4
        ADMINISTRATOR = &H8
        CLASS_EDITOR = &H10
        VIEWER = &H20
        MICROSTATION = &H40
        IDESKTOP = &H80
        TOOLS = &H100
    End Enum

    ''' <summary>
    ''' Specifies which IDMS options to be enabled and disabled in login and datasource dialogs displayed by function aaApi_LoginDlgExt()
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()> _
    Private Enum AASPDLG As UInteger
        'If specified the dialog box will contain in popup menu Properties command and 
        'corresponding toolbar button so the Properties dialog could be displayed.
        USEPROPERTY_MENU = 1
        'If specified the dialog box will not contain ROOT item and will show only vaults managed by PW or DMS.
        NOROOT_ITEM = 2
        'If specified only DMS vaults will be shown
        DMS_VAULT_ONLY = 4
        ''' <summary>
        ''' 268435456 is &amp;H10000000, bit 28.
        ''' </summary>
        NODEFAULT_ICON = 268435456
    End Enum

    Friend Enum AADMSAT_TYPE
        VAULT = 1
        DOCUMENT = 2
    End Enum
    Private Enum SPATIAL_TYPE
        SYSTEM_DMS = 1
        SYSTEM_ODS = 2
    End Enum
#End Region 'Dialog
#Region " Files "
    ''' <summary>
    ''' Returns the document GUID of a file in the user's working directory.
    ''' </summary>
    Friend Shared Function FileToGUID(ByVal pvsFilename As String, ByRef proGUID As _GUID) As Boolean
        Try
            ' Each link in this chain must succeed: the file must lie under the working directory,
            ' its folder must give a positive project id, and the URL built from the project path
            ' and file part must parse into a moniker. Any failing step returns False and leaves
            ' proGUID untouched.
            If IsProjectWiseFile(pvsFilename) Then
                Dim hMoniker As IntPtr
                Dim lProjectID As Integer = GetProjectIdFromFilename(pvsFilename)
                If lProjectID > 0 Then
                    Dim sUrl As String = UrlFromProjectAndFilename(lProjectID, pvsFilename)
                    If UrlExists(sUrl) Then
                        ' UrlExists already built a moniker from this URL. A second one is built
                        ' here to obtain the handle passed to PwMonikerToGUID.
                        hMoniker = UrlToMoniker(sUrl)
                        If hMoniker <> IntPtr.Zero Then
                            proGUID = PwMonikerToGUID(hMoniker)
                            Return True
                        End If
                    End If
                End If
            End If
            Return False
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns true if the file lies in the user's working directory.
    ''' </summary>
    Friend Shared Function IsProjectWiseFile(ByVal pvsFilename As String) As Boolean
        Try
            If pvsFilename Is Nothing Then
                Return False
            End If
            ' The comparison uses the backslash form returned by PwUserWorkingDirectory. A file
            ' name written with forward slashes does not match it.
            Dim sWorkingDir As String = PwUserWorkingDirectory().ToLower()
            Dim iLength As Integer = sWorkingDir.Length
            ' A name no longer than the working directory is rejected. Longer names match on a
            ' case-insensitive comparison of their leading characters only, with no separator
            ' required after them.
            If pvsFilename.Length > iLength Then
                If pvsFilename.Substring(0, iLength).ToLower() = sWorkingDir Then
                    Return True
                End If
                Return False
            End If
            Return False
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the project id from the project folder of a file in the user's working directory.
    ''' </summary>
    ''' <returns>The project id, or -1 if the folder holds no number.</returns>
    Friend Shared Function GetProjectIdFromFilename(ByVal pvsFilename As String) As Integer
        Try
            Dim iPos, iStart, lProjectID As Integer
            Dim sFileOnly As String
            Dim sPath As String = ""
            sFileOnly = ""
            Dim sFolder As String = ""
            Dim sWorkingDir As String = ""
            sFileOnly = FileNameExtractFnS(pvsFilename, sPath)
            sWorkingDir = PwUserWorkingDirectory()
            ' The folder part runs from just after the working directory up to, but not including,
            ' the last character of sPath. This expects sPath to end with one separator and the
            ' working directory to have none. Example: working directory "C:\pw" with sPath
            ' "C:\pw\dms42\" gives "\dms42", and sPath "C:\pw\d0123456\" gives "\d0123456".
            sFolder = sPath.Substring(sWorkingDir.Length, sPath.Length - sWorkingDir.Length - 1)
            ' 4 skips the leading backslash plus "dms", and 2 skips the backslash plus "d". In the
            ' examples above, "\dms42" becomes "42" and "\d0123456" becomes "0123456", which
            ' converts to 123456. These lengths must follow the folder names written by
            ' PwProjectWorkingDirectory.
            iStart = 4
            ' The search is case-sensitive and finds "dms" anywhere in the folder text, not only
            ' at its start.
            iPos = sFolder.IndexOf(ProjectWise_folder_dms)
            If iPos < 0 Then
                iStart = 2
            End If
            ' If the folder text is shorter than the skipped prefix, Substring throws here. The
            ' caller then gets the wrapped exception from the outer Catch, not -1.
            sFolder = sFolder.Substring(iStart)
            Try
                ' A folder text that is not a whole number, such as "42\sub" for a file one level
                ' deeper, is caught locally and gives -1.
                lProjectID = CInt(sFolder)
            Catch exConvert As Exception
                lProjectID = -1
            End Try
            Return lProjectID
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function IsValidExtension(ByVal pvsExtension As String, _
                                            ByRef prvApplicationExtensions As String()(), _
                                            ByVal pvsDefaultExtension As String) As Boolean
        Dim sExtension As String
        Dim sExtensions() As String
        Dim sItem As String
        Try
            sExtension = pvsExtension.ToUpper()
            ' Matching is case-insensitive because both sides are upper-cased. The default
            ' extension is checked first, then every extension of every combo entry.
            If sExtension = pvsDefaultExtension.ToUpper() Then
                Return True
            End If
            For Each sExtensions In prvApplicationExtensions
                For Each sItem In If(sExtensions, New String() {})
                    If sExtension = sItem.ToUpper() Then
                        Return True
                    End If
                Next
            Next
            Return False
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function GetExtensionFromCombo(ByVal pviSelectedIndex As Integer, _
                                                 ByRef prvApplicationExtensions As String()(), _
                                                 ByVal pvsDefaultExt As String) As String
        Try
            ' A combo entry listing exactly one extension returns that extension. Entries with
            ' none (also Nothing) or several fall back to pvsDefaultExt. An index outside the
            ' outer array throws and is wrapped.
            Dim sExtensions() As String = prvApplicationExtensions(pviSelectedIndex)
            If sExtensions IsNot Nothing AndAlso sExtensions.Length = 1 Then
                Return sExtensions(0)
            End If
            Return pvsDefaultExt
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the moniker URL of a file in the given project.
    ''' </summary>
    Friend Shared Function UrlFromProjectAndFilename(ByVal pvlProjectID As Integer, ByVal pvsFilename As String) As String
        Dim sFileOnly, sUrl As String
        Try
            sFileOnly = FileNameExtractFnS(pvsFilename, "")
            sUrl = "pw:\\" & PwActiveDatasourceName() & "\Documents\" & ProjectUrl(pvlProjectID) & "\" & sFileOnly
            Return sUrl
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    Friend Shared Function ProjectUrl(ByVal pvsProjectID As Integer) As String
        Try
            Return PwProjectNamePath(pvsProjectID)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Files
#Region " Spatial "
    ''' <summary>
    ''' Finds the spatial reference system with the given name.
    ''' </summary>
    Friend Shared Function PwFindSRS(ByVal pvsSrsName As String, ByRef proGUID As _GUID) As Boolean
        Try
            ' On success aaSpatial_FindSRS writes the matching system's GUID into proGUID.
            Return aaSpatial_FindSRS(proGUID, pvsSrsName)
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts a well known text geometry to its binary form.
    ''' </summary>
    Private Shared Function PwConvertTextToBinary(ByVal pvsWKTextGeometry As String, ByRef prhGeometry As IntPtr) As Boolean
        Try
            Dim bResult As Boolean
            Dim hGeometry As IntPtr
            Dim iSize As Integer = 0
            bResult = False
            ' Two-step conversion: the API is asked for the binary size first, exactly that many
            ' bytes are allocated, and then the buffer is filled. On success the caller owns
            ' prhGeometry and must release it with PwFree, as PwSetDocumentLocation3D does.
            If aaSpatial_GetSizeFromTextGeom(pvsWKTextGeometry, iSize) Then
                hGeometry = PwMalloc(iSize)
                If aaSpatial_ConvertTextToBinary(pvsWKTextGeometry, hGeometry, iSize) Then
                    prhGeometry = hGeometry
                    bResult = True
                Else
                    PwFree(hGeometry)
                End If
            End If
            Return bResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds a 3D point as well-known text and converts it to binary. On True the caller owns
    ''' prhGeometry and releases it with PwFree.
    ''' </summary>
    Friend Shared Function PwPoint3dToWKB(ByVal pvdNorth As Double, _
                                          ByVal pvdEast As Double, _
                                          ByVal pvdElevation As Double, _
                                          ByRef prhGeometry As IntPtr) As Boolean
        Dim bResult As Boolean
        Dim sGeometry As String
        Try
            ' The well-known-text point lists north, east and elevation in that order, so north is
            ' the first coordinate. Example: 100, 200 and 5 give "POINT Z (100 200 5)". The
            ' numbers are formatted with the invariant culture.
            sGeometry = "POINT Z (" & pvdNorth.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & pvdEast.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & pvdElevation.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            bResult = PwConvertTextToBinary(sGeometry, prhGeometry)
            Return bResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the location from a binary geometry already built by the caller.
    ''' </summary>
    Friend Shared Function PwSetDocumentLocation(ByRef proDocumentGUID As _GUID, _
                                                 ByRef proSpatialReferenceSystem As _GUID, _
                                                 ByVal pvhGeometry As IntPtr) As Boolean
        Try
            Dim bResult As Boolean = False
            ' The document is addressed as AADMSAT_TYPE.DOCUMENT (2) with ACCESS_PUBLIC (1).
            ' pvhGeometry stays owned by the caller and is not freed here.
            bResult = aaSpatial_SetLocation(AADMSAT_TYPE.DOCUMENT, proDocumentGUID, AASPATIAL.ACCESS_PUBLIC, proSpatialReferenceSystem, pvhGeometry)
            Return bResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts the point, sets it as the document's public location and frees the geometry. It
    ''' returns False without calling the API when the conversion fails.
    ''' </summary>
    Friend Shared Function PwSetDocumentLocation3D(ByRef proDocumentGUID As _GUID, _
                                                   ByRef proSpatialReferenceSystem As _GUID, _
                                                   ByVal pvdNorth As Double, _
                                                   ByVal pvdEast As Double, _
                                                   ByVal pvdElevation As Double) As Boolean
        Dim bResult As Boolean
        Dim hGeometry As IntPtr
        Try
            bResult = False
            If PwPoint3dToWKB(pvdNorth, pvdEast, pvdElevation, hGeometry) Then
                bResult = aaSpatial_SetLocation(AADMSAT_TYPE.DOCUMENT, proDocumentGUID, AASPATIAL.ACCESS_PUBLIC, proSpatialReferenceSystem, hGeometry)
                ' The geometry is freed only after aaSpatial_SetLocation has used it. It is
                ' allocated only when the conversion succeeded, so there is nothing to free
                ' otherwise.
                PwFree(hGeometry)
            End If
            Return bResult
        Catch ex As Exception
            Throw New Exception("Error in : " & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Function
#End Region ' Spatial


#Region " Api Functions Def "

#Region " Utility entry points "
    '   LPVOID aaApi_Malloc( DWORD dwBytes );Free
    <DllImport("dmsgen.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_Malloc( _
            ByVal dwBytes As Integer) As System.IntPtr
    End Function
    ' LPTSTR aaApi_AllocStringW( const LPTSTR pSource );
    <DllImport("dmsgen.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_AllocStringW( _
           <[In](), Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal pSource As [String]) As System.IntPtr
    End Function
    '> BOOL aaApi_Free( LPVOID lpMemBlock );
    <DllImport("dmsgen.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_Free( _
             ByVal lpMemBlock As System.IntPtr) As Boolean
    End Function

#End Region ' Utility entry points
#Region " Error handler entry points "
    '   the entry point is dmsgen.dll and dmscli.dll
    '>DWORD LastErrorId();
    <DllImport("dmsgen.dll", CharSet:=CharSet.Unicode)> _
        Private Shared Function aaApi_GetLastErrorId() As Integer
    End Function
    '   the entry point is dmsgen.dll and dmscli.dll
    '>LPCTSTR aaApi_GetLastErrorMessage();
    <DllImport("dmsgen.dll", CharSet:=CharSet.Unicode)> _
        Private Shared Function aaApi_GetLastErrorMessage() As System.IntPtr
    End Function
    '   the entry point is dmsgen.dll and dmscli.dll
    '>BOOL aaApi_RemoveLastError();
    <DllImport("dmsgen.dll", CharSet:=CharSet.Unicode)> Private _
        Shared Function aaApi_RemoveLastError() As Boolean
    End Function
#End Region 'Error Handler entry points
#Region " Dmscli entry points "
    '>BOOL aaApi_FreeDocument( LPARAM lProjectId,LPARAM lDocumentId ,  AAUSERID lUserId   );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_FreeDocument( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lUserId As Integer) As Boolean
    End Function

    '>BOOL aaApi_FreeDocumentLeaveCopy( LPARAM lProjectId, LPARAM lDocumentId, AAUSERID lUserId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_FreeDocumentLeaveCopy( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lUserId As Integer) As Boolean
    End Function

    '> BOOL aaApi_Initialize( ULONG ulModule );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_Initialize( _
            ByVal ulModule As UInteger) As Boolean
    End Function

    '> VOID aaApi_Uninitialize();
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Sub aaApi_Uninitialize()
    End Sub

    '> BOOL aaApi_GetActiveDatasourceName( LPTSTR lptstrName, LONG lNameSize );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetActiveDatasourceName( _
            ByVal lptstrName As System.IntPtr, _
            ByVal lNameSize As Integer) As Boolean
    End Function

    '> BOOL aaApi_CreateDocument( LPARAM* plDocumentId, LPARAM lProjectId, LPARAM lStorageId, LPARAM lFileType, LPARAM lItemType, LPARAM lApplicationId, LPARAM lDepartmentId, LPARAM lWorkspaceProfileId, LPTSTR lpctstrSourceFile, LPTSTR lpctstrFileName, LPTSTR lpctstrName, LPTSTR lpctstrDesc, LPTSTR lpctstrVersion, BOOL bLeaveOut, ULONG ulFlags, LPTSTR* plptstrWorkingFile, INT lBufferSize, LPARAM* plAttributeId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_CreateDocument( _
            ByRef plDocumentId As Integer, _
            ByVal lProjectId As Integer, _
            ByVal lStorageId As Integer, _
            ByVal lFileType As Integer, _
            ByVal lItemType As Integer, _
            ByVal lApplicationId As Integer, _
            ByVal lDepartmentId As Integer, _
            ByVal lWorkspaceProfileId As Integer, _
            ByVal lpctstrSourceFile As String, _
            ByVal lpctstrFileName As String, _
            ByVal lpctstrName As String, _
            ByVal lpctstrDesc As String, _
            ByVal lpctstrVersion As String, _
            ByVal bLeaveOut As Boolean, _
            ByVal ulFlags As UInteger, _
            ByRef lptstrWorkingFile As IntPtr, _
            ByVal lBufferSize As Integer, _
            ByRef plAttributeId As Integer) As Boolean
    End Function

#End Region ' Dmscli entry points
#Region " Applications "
    ' > BOOL aaApi_SelectApplication( LPARAM lApplicationID );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SelectApplication( _
            ByVal lApplicationID As Integer) As Integer
    End Function
    '>LPTSTR aaApi_GetApplicationStringProperty( LPARAM lPropertyID, LPARAM lIndex );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetApplicationStringProperty( _
            ByVal lPropertyID As Integer, _
            ByVal lIndex As Integer) As IntPtr
    End Function
    '> AAAPPID aaApi_GetFExtensionApplication (LPCTSTR lpctstrExtension);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetFExtensionApplication( _
            ByVal lpctstrExtension As String) As Integer
    End Function
#End Region 'Application
#Region " Document "

    ' BOOL __declspec (dllexport) aaApi_RefreshDocumentCopy( LPARAM lProjectNo, LONG lDocumentId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_RefreshDocumentCopy( _
            ByVal lProjectNo As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function
    ' BOOL __declspec (dllexport) aaApi_RefreshDocumentServerCopy( LPARAM lProjectNo, LONG lDocumentId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_RefreshDocumentServerCopy( _
            ByVal lProjectNo As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function
    ' BOOL aaApi_GetDocumentCheckedOutFileName( LPARAM lProjectId, LPARAM lDocumentId, LPTSTR lptstrFileName, LONG lBufferSize );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentCheckedOutFileName( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lptstrFileName As IntPtr, _
            ByVal lBufferSize As Integer) As Boolean
    End Function

    ' BOOL aaApi_GetDocumentCopiedOutFileName( LPARAM lProjectId, LPARAM lDocumentId, LPTSTR lptstrFileName, LONG lBufferSize );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentCopiedOutFileName( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lptstrFileName As IntPtr, _
            ByVal lBufferSize As Integer) As Boolean
    End Function

    ' aaApi_GetDocumentFileName(LPARAM lProjectId, LPARAM lDocumentId, LPTSTR lptstrFileName, LONG lBufferSize);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentFileName( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lptstrFileName As IntPtr, _
            ByVal lBufferSize As Integer) As Boolean
    End Function
    ' aaApi_GetProjectNamePath(LPARAM lProjectId, BOOL bUseDesc, TCHAR tchSeparator, LPTSTR lptstrBuffer, LONG lBufferSize);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetProjectNamePath( _
            ByVal lProjectId As Integer, _
            ByVal bUseDesc As Boolean, _
            ByVal tchSeparator As Char, _
            ByVal lptstrBuffer As IntPtr, _
            ByVal lBufferSize As Integer) As Boolean
    End Function
    '> BOOL __declspec (dllexport) aaApi_IsDocumentCheckedIn(LPARAM lProjectNo, LPARAM lDocumentId);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_IsDocumentCheckedIn( _
            ByVal lProjectNo As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function


    '> BOOL __declspec (dllexport) aaApi_IsDocumentCheckedOut(LPARAM lProjectNo, LPARAM lDocumentId);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_IsDocumentCheckedOut( _
            ByVal lProjectNo As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function

    '> BOOL __declspec (dllexport) aaApi_IsDocumentCheckedOutToMe(LPARAM lProjectNo, LPARAM lDocumentId, BOOL* pbIsOutToMe);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_IsDocumentCheckedOutToMe( _
            ByVal lProjectNo As Integer, _
            ByVal lDocumentId As Integer, _
            ByRef bIsOutToMe As Boolean) As Boolean
    End Function

    '> BOOL __declspec (dllexport) aaApi_IsDocumentCopyUpToDate(LPARAM lProjectNo, LPARAM lDocumentId);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_IsDocumentCopyUpToDate( _
            ByVal lProjectNo As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function

    '> BOOL __declspec (dllexport) aaApi_IsDocumentExported ( LPARAM lProjectNo, LPARAM lDocumentId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_IsDocumentExported( _
            ByVal lProjectNo As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function
    '> LPTSTR aaApi_SelectDocument( LPARAM lProjectId, LPARAM lDocumentId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SelectDocument( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer) As Integer
    End Function
    '> LPTSTR aaApi_GetDocumentStringProperty( LPARAM lPropertyID, LPARAM lIndex );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentStringProperty( _
            ByVal lPropertyID As Integer, _
            ByVal lIndex As Integer) As IntPtr
    End Function
#End Region 'Document
#Region " User "

    '>AAUSERID aaApi_GetCurrentUserId()
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetCurrentUserId() As Integer
    End Function
    '> PARAMTYPE aaApi_GetUserNumericSetting( AAPARAM lParam );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetUserNumericSetting( _
            ByVal lParam As Integer) As Integer
    End Function

    '> BOOL aaApi_GetUserStringSetting( AAPARAM lParam, LPTSTR lptstrParam, LONG lParamLength );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetUserStringSetting( _
            ByVal lParam As Integer, _
            ByVal lptstrParam As IntPtr, _
            ByVal lParamLength As Integer) As Boolean
    End Function

    '> BOOL aaApi_SetUserNumericSetting( AAPARAM lParam, PARAMTYPE lParamValue );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SetUserNumericSetting( _
            ByVal lParam As Integer, _
            ByVal lParamValue As Integer) As Boolean
    End Function
    '> BOOL aaApi_SetUserStringSetting( AAPARAM lParam, LPCTSTR lpctstrParam );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SetUserStringSetting( _
            ByVal lParam As Integer, _
            ByVal lpctstrParam As String) As Boolean
    End Function

#End Region ' User
#Region " Monikers Flags "
    ''' <summary>
    ''' RESOURCE_USERSETTING is 0, so a test with And can never detect it. RESOURCE_MASK (&amp;H7)
    ''' covers the three resource bits, and FORCE_MASK (&amp;HC0) covers FORCE_NAMES and
    ''' FORCE_DESCRIPTIONS.
    ''' </summary>
    <Flags()> _
    Private Enum AAMONIKERF As UInteger

        'References first resource setting defined by user.
        'In case there is no resource setting the literal "This Computer" will be used. 
        RESOURCE_USERSETTING = 0
        'References the machine name of the resource referred. 
        RESOURCE_LOCATION = &H1
        'References vault’s or datasource’s name.
        RESOURCE_NAME = &H2
        'References the resource’s description (title).
        'This flag is effective only for top level resources. 
        'Top level resources are ones whose path doesn’t have links with Resource or Dataset type.
        RESOURCE_DESCRIPTION = &H4
        'masks the resurces part of the moniker.
        RESOURCE_MASK = &H7
        'Send this flag to avoid validation of resource location (moniker will be broken).
        DONT_VALIDATE = &H8
        'The resource should be visualized which require the moniker path to be combined using delimiter the backslash character.
        VISUAL = &H10
        'Use existing login settings. If specified the IDMS setting of existing active login will not be changed.
        'The default is to set the IDMS setting of existing active login to the resource’s datasource.
        'This option affects only resources of type Datasource.
        USE_EXISTING_LOGIN = &H20
        'Force resource path to be builded up using resources’ names. Resource description will be used by default.
        FORCE_NAMES = &H40
        'Force resource path to be builded up using resources’ description.
        'Names will be used by default. If there is no description for the resource name will be used.
        FORCE_DESCRIPTIONS = &H80
        'masks the forcing part of the moniker.
        FORCE_MASK = &HC0
        ' only the lower 24 bits are significant
        MASK_VALID = &HFFFFFF
    End Enum

#End Region ' Monikers Flags
#Region " Monikers Operation "
    '   BOOL aaApi_StringsToMonikers( LONG lMonikerCount, DMS_MONIKER *phMonikers, LPDMS_STRING pstrStrings, ULONG ulFlags );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_StringsToMonikers( _
            ByVal lMonikerCount As Integer, _
            <Out()> ByVal hMonikers() As IntPtr, _
            ByVal strings() As String, _
            ByVal ulFlags As UInteger) As Boolean 'AAMONIKERF ulFlags
    End Function
    'GUID aaApi_GetDocumentGuidFromMoniker( AAMONIKER hMonikers );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentGuidFromMoniker( _
            ByVal hMonikers As IntPtr) As IntPtr
    End Function

#End Region 'Monikers Operation
#Region " Document operation "
    '>BOOL __declspec (dllexport) aaApi_CheckInDocument(LPARAM lProjectId, LPARAM lDocumentId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_CheckInDocument( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function

    '>BOOL __declspec (dllexport) aaApi_CheckInDocumentLeaveCopy(LPARAM lProjectId, LPARAM lDocumentId );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_CheckInDocumentLeaveCopy( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer) As Boolean
    End Function

    '>BOOL aaApi_CheckOutDocument( LPARAM lProjectId,  LPARAM lDocumentId, LPTSTR lpctstrWorkdir, LPTSTR lptstrFileName, LONG lBufferSize );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_CheckOutDocument( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lpctstrWorkdir As String, _
            ByVal lptstrFileName As IntPtr, _
            ByVal lBufferSize As Integer) As Boolean
    End Function

    '>BOOL aaApi_CopyOutDocument(LPARAM lProjectId,LPARAM lDocumentId,LPCTSTR lpctstrWorkdir, LPTSTR lptstrFileName, LONG lBufferSize) 
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_CopyOutDocument( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lpctstrWorkdir As String, _
            ByVal lptstrFileName As IntPtr, _
            ByVal lBufferSize As Integer) As Boolean
    End Function
    '>BOOL aaApi_ExportDocument(LPARAM lProjectId,LPARAM lDocumentId,LPCTSTR lpctstrWorkdir,LPTSTR lptstrFileName, LONG lBufferSize);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_ExportDocument( _
            ByVal lProjectId As Integer, _
            ByVal lDocumentId As Integer, _
            ByVal lpctstrWorkdir As String, _
            ByVal lptstrFileName As IntPtr, _
            ByVal lBufferSize As Integer) As Boolean
    End Function

#End Region ' Document operation
#Region " Document GUID "
    ' BOOL aaApi_GetDocumentGUIDsByIds( LONG lItemCount, LPAADOC_ITEM pDocIds, LPDMS_GUID pDocGuids )
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentGUIDsByIds( _
            ByVal lItemCount As Integer, _
            ByVal pDocIds() As _AADOC_ITEM, _
            <Out()> ByVal pDocGuids() As _GUID) As Boolean
    End Function

    ' BOOL aaApi_GetDocumentIdsByGUIDs( LONG lItemCount, LPDMS_GUID pDocGuids, LPAADOC_ITEM pDocIds );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentIdsByGUIDs( _
            ByVal lItemCount As Integer, _
            ByVal pDocGuids() As _GUID, _
            <Out()> ByVal pDocIds() As _AADOC_ITEM) As Boolean

    End Function



#End Region 'Document GUID
#Region " Document Monikers "
    ' BOOL aaApi_GetDocumentMonikers( LONG lItemCount, LPAADOC_ITEM pDocIds, LPAAMONIKER pMonikers );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDocumentMonikers( _
            ByVal lItemCount As Integer, _
            ByVal pDocIds() As _AADOC_ITEM, _
            <Out()> ByVal pMonikers() As IntPtr) As Boolean
    End Function

#End Region ' Document Monikers

#Region " Monikers to Strings Functions "

    '>BOOL aaApi_MonikersToStrings( LONG lMonikerCount, AAMONIKER *phMonikers, LPHGLOBAL phStrings, ULONG ulFlags );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_MonikersToStrings( _
            ByVal lMonikerCount As Integer, _
            ByVal hMonikers() As IntPtr, _
            <Out()> ByVal hStrings As IntPtr, _
            ByVal ulFlags As UInteger) As Boolean
    End Function

#End Region ' Monikers to Strings Functions

#Region " Authentication "

    ' AAPI bool aaApi_Login( LPARAM lDsType, LPTSTR lpctstrDSource, LPTSTR lpctstrUser, LPTSTR lpctstrPassword, LPTSTR lpctstrSchema );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_Login( _
            ByVal lDsType As Integer, _
            ByVal lpctstrDSource As String, _
            ByVal lpctstrUser As String, _
            ByVal lpctstrPassword As String, _
            ByVal lpctstrSchema As IntPtr) As Boolean
    End Function
    ' AAPI bool aaApi_Login2( LPARAM lDsType, LPCTSTR lpctstrDSource, in-out LPTSTR lpctstrUser, in - out LPTSTR lpctstrPassword, in- out- LPTSTR lpctstrSchema );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_Login2( _
            ByVal lDsType As Integer, _
            ByVal lpctstrDSource As String, _
            ByVal lpctstrUser As IntPtr, _
            ByVal lpctstrPassword As IntPtr, _
            ByVal lpctstrSchema As IntPtr) As Boolean
    End Function
#End Region 'Authentication
#Region " Datasource "
    '  LPARAM aaApi_SelectDatasources();
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SelectDatasources() As Integer
    End Function

    ' LPTSTR aaApi_GetDatasourceFullName(LPARAM lIndex);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDatasourceFullName( _
            ByVal lIndex As Integer) As IntPtr
    End Function

    ' LPTSTR aaApi_GetDatasourceName(LPARAM lIndex);
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetDatasourceName( _
            ByVal lIndex As Integer) As IntPtr
    End Function

#End Region ' Datasource
#Region " Dmsactrl entry point "
    ' BOOL aaApi_AutoLoginSetPreference( LPCTSTR applicationClassName, unsigned long flags, const LPAUTOLOGIN_PREFERENCE pPreference );
    <DllImport("dmactrl.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_AutoLoginSetPreference( _
            ByVal applicationClassName As String, _
            ByVal flags As UInteger, _
            <[In]()> ByRef pPreference As _AUTOLOGIN_PREFERENCE) As Boolean
    End Function

    'void aaApi_SetIntegratedAppClassName(LPCTSTR integratedAppClassName);
    <DllImport("dmactrl.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Sub aaApi_SetIntegratedAppClassName( _
            ByVal integratedAppClassName As String)
    End Sub

#End Region ' Dmsactrl entry point

#Region " Dmsawin entry point "

    ' BOOL aaApi_FillApplicationCombo(HWND hWnd, ULONG ulFlags, LPARAM lDefaultID);
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_FillApplicationCombo( _
            ByVal hWnd As IntPtr, _
            ByVal ulFlags As UInteger, _
            ByVal lDefaultID As Integer) As Boolean
    End Function

    'AAPPID aaApi_GetApplicationComboCurId(HWND hWnd);
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_GetApplicationComboCurId( _
            ByVal hWnd As IntPtr) As Integer
    End Function
#Region " Authentication "
    'LONG aaApi_LoginDlgExt(HWND hParentWnd, LPCTSTR lpctstrTitle, ULONG ulFlags, LPTSTR lpctstrDataSource, LONG lDSLength, LPTSTR lptstrUserName, LPTSTR lpctstrPassword, LPTSTR lpctstrSchema);
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_LoginDlgExt( _
            ByVal hParentWnd As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByVal ulFlags As UInteger, _
            <[In](), Out()> ByVal lpctstrDataSource As IntPtr, _
            ByVal lDSLength As Integer, _
            ByVal lptstrUserName As String, _
            ByVal lpctstrPassword As String, _
            ByVal lpctstrSchema As String) As Integer
    End Function
#End Region 'Authentication
#Region " Dialogs "

    'AADMS_RESULT aaApi_OpenDocumentDlg (HWND hWndParent,TCHAR *lpctstrTitle,ULONG ulFlags,TCHAR* lpctstrFilter,AAAPPID lApplicationId,AAPROJID* lplProjectId,AADOCID* lplDocumentId,AASETID* lplSetId,TCHAR* lptstrFileName, LONG lLength, bool *pbReadOnly);
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_OpenDocumentDlg( _
            ByVal hWndParent As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByVal ulFlags As UInteger, _
            ByVal lpctstrFilter As String, _
            ByVal lApplicationId As Integer, _
            ByRef lplProjectId As Integer, _
            ByRef lplDocumentId As Integer, _
            ByRef lplSetId As Integer, _
            ByVal lptstrFileName As IntPtr, _
            ByVal lLength As Integer, _
            <[In](), Out()> ByRef pbReadOnly As Boolean) As Integer
    End Function
    ' AADMS_RESULT aaApi_DocumentExtendedSelectDlg( HWND hWndParent, LPTSTR dialogTitle, LONG initialProjectId, AAAPPID * pApplicationId, AAOPENDLG2 flags, LONG * pCount, LPAADOC_EXTITEM * ppDocuments, LPTSTR * pFileExtFilter, LONG * pFileExtFilterIndex );
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_DocumentExtendedSelectDlg( _
            ByVal hWndParent As IntPtr, _
            ByVal dialogTitle As String, _
            ByVal initialProjectId As Integer, _
            ByRef pApplicationId As Integer, _
            ByVal flags As AAOPENDLG2, _
            ByRef pCount As Integer, _
            ByRef ppDocuments As IntPtr, _
            ByRef pFileExtFilter As IntPtr, _
            ByRef pFileExtFilterIndex As Integer) As Integer
    End Function

    ' AADMS_RESULT aaApi_DocumentCheckInActionDlg2( HWND hWndParent, LPCTSTR lpctstrTitle, FLAG32 flags, FLAG32 checkinFlags, LPAADOC_ITEM pDocuments, LONG count, CB_BOOL *pNewVersion, LPTSTR *pComment, LONG commentLength );
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_DocumentCheckInActionDlg2( _
            ByVal hWndParent As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByVal flags As UInteger, _
            ByVal checkinFlags As UInteger, _
            ByVal pDocuments() As _AADOC_ITEM, _
            ByVal count As Integer, _
            <Out()> ByVal pNewVersion As Boolean, _
            <[In](), Out()> ByVal pComment As IntPtr, _
            ByVal commentLength As Integer) As Integer
    End Function
    ' aaApi_SaveDocumentDlg( HWND hWndParent, LPCTSTR lpctstrTitle, ULONG ulDlgType, AAPROJID* lplProjectId, AADOCID* lplDocumentId, LPCTSTR lptstrFileName, LONG lLength )
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SaveDocumentDlg( _
            ByVal hWndParent As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByVal ulDlgType As UInteger, _
            ByRef lplProjectId As Integer, _
            ByRef lplDocumentId As Integer, _
            <[In](), Out(), MarshalAs(UnmanagedType.LPWStr)> ByVal lptstrFileName As String, _
            ByVal lLength As Integer) As Integer
    End Function


    ' AADMS_RESULT aaApi_SelectDocumentDlg( HWND hWndParent, LPCTSTR lpctstrTitle, AAAPPID lApplicationId, AAPROJID *lplProjectId, AADOCID *lplDocumentId );
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SelectDocumentDlg( _
            ByVal hWndParent As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByVal lApplicationId As Integer, _
            ByRef lplProjectId As Integer, _
            ByRef lplDocumentId As Integer) As Integer
    End Function

    '  AADMS_RESULT aaApi_SelectDocumentsDlg( HWND hWndParent, LPCTSTR lpctstrTitle, AAPROJID lProjectId, AAAPPID lApplicationId, LONG *lplRealCount, LPAADOC_ITEM *ppItems );
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SelectDocumentsDlg( _
            ByVal hWndParent As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByVal lProjectId As Integer, _
            ByVal lApplicationId As Integer, _
            ByRef lplRealCount As Integer, _
            ByRef ppItems As IntPtr) As Integer
    End Function

    ' AADMS_RESULT aaApi_SelectProjectDlg( HWND hWndParent, LPCTSTR lpctstrTitle, AAPROJID *lplProjectId );
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SelectProjectDlg( _
            ByVal hWndParent As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByRef lplProjectId As Integer) As Integer
    End Function
    'int aaApi_SelectProjectDlg2(HWND hWndParent, LPCTSTR  lpctstrTitle, LPCTSTR lpctstrRootText, ULONG ulFlags, HICON hIcon, AAPROJID *lplProjectId);
    <DllImport("dmawin.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaApi_SelectProjectDlg2( _
            ByVal hWndParent As IntPtr, _
            ByVal lpctstrTitle As String, _
            ByVal lpctstrRootText As String, _
            ByVal ulFlags As UInteger, _
            ByVal hIcon As IntPtr, _
            ByRef lplProjectId As Integer) As Integer
    End Function
#End Region 'Dialogs
#End Region 'scli entry point
#Region " Activex Spatial "
    ' BOOL aaSpatial_FindSRS(  struct _GUID * proGuid, const char * pvsSrsName ); 
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaSpatial_FindSRS(ByRef proGuid As _GUID, _
                                              ByVal pvsSrsName As String) As Boolean

    End Function
    'BOOL __declspec (dllexport) aaSpatial_GetSizeFromTextGeom( const TCHAR *sTextGeom, int* iSize );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaSpatial_GetSizeFromTextGeom(ByVal sTextGeom As String, _
                                                          ByRef iSize As Integer) As Boolean
    End Function

    'BOOL __declspec (dllexport) aaSpatial_ConvertTextToBinary( const TCHAR *sGeometry, BYTE* pGeometry, int iGeometryLength );
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaSpatial_ConvertTextToBinary(ByVal sGeometry As String, _
                                                          ByVal pGeometry As IntPtr, _
                                                          ByVal iGeometryLength As Integer) As Boolean
    End Function

    'bool aaSpatial_SetLocation( AADMSAT_TYPE objectType, struct _GUID * objectGuid, int accessRights, struct _GUID * srsGUID, BYTE* pGeometry )
    <DllImport("dmscli.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function aaSpatial_SetLocation(ByVal objectType As AADMSAT_TYPE, _
                                                  ByRef objectGuid As _GUID, _
                                                  ByVal accessRights As Integer, _
                                                  ByRef srsGUID As _GUID, _
                                                  ByVal pGeometry As IntPtr) As Boolean
    End Function
#End Region ' Activex Spatial

#End Region ' Api Function Def


#Region " Api Types Def "

#End Region ' Api Types Def

#Region " ********   Custom Functions Def   ******** "
    ''' <summary>
    ''' Enumerates the possible values that functions can return on success or failure.
    ''' </summary>
    ''' <remarks></remarks>
    <Guid("D6D03F8E-BCD1-45b7-BF3C-68FDD7898846")> _
    Public Enum PwDialogReturnCode As Int32
        ''' <summary>
        ''' This is a mixed set. 0 to 7 are standard dialog results, and &amp;H41A to &amp;H41D
        ''' (1050 to 1053) come from the check-in action dialog. &amp;HE2A0 and &amp;HE2A1 (58016
        ''' and 58017) are error ids returned by PwLastErrorID after a failed check-out, which
        ''' PwOpenDocumentDialog compares against.
        ''' </summary>
        IDNONE = &H0
        IDOK = &H1
        IDCANCEL = &H2
        IDABORT = &H3
        IDRETRY = &H4
        IDIGNORE = &H5
        IDYES = &H6
        IDNO = &H7

        ID_LEAVE_CHECKED_OUT = &H41A
        ID_FREE = &H41B
        ID_UPDATE_SRV_COPY = &H41C
        ID_CHECK_IN = &H41D

        ID_ALREADY_CHECKED_OUT_DIFF_USER = &HE2A0
        ID_ALREADY_CHECKED_OUT_DIFF_NODE = &HE2A1
    End Enum
    ''' <summary>
    ''' USENAMES (&amp;H8) is the value PwFillApplicationCombo passes as a literal.
    ''' </summary>
    <Flags()> _
    Friend Enum AACTLTXT As UInteger
        USENONETEXT = &H1
        SELFIRST = &H2
        USEALLTEXT = &H4
        USENAMES = &H8
    End Enum
    ''' <summary>
    ''' Every value is explicit, so members can be reordered but not renumbered.
    ''' WRK_WORKING_DIRECTORY (171) is the setting read and written by the working-directory
    ''' wrappers.
    ''' </summary>
    Friend Enum AADMS_PAR
        BASE = 100
        GEN = 110
        GEN_USE_AUDIT_TRAIL = 111
        GEN_USE_ACCESS_CONTROL = 112
        GEN_EXP_POLICY = 113
        GEN_READONLY_LOGIN_ONLY = 114
        PRO = 120
        PRO_CREATE_MOD_DEL = 121
        PRO_STATES = 122
        PRO_CREATE = 123
        PRO_DELETE = 124
        PRO_CAN_TOGGLE_SHAREABLE = 127
        DLG = 130
        DLG_ADMIN = 131
        DLG_GROUPS = 132
        DLG_VERSIONS = 133
        DLG_ICONS = 134
        DLG_ATTR_SILENT_UPDT = 135
        DLG_ATTR_FLAGS = 136
        DOC_WORKFLOW_STATE = 138
        DOC_CAPTIVE_ENVIRONMENT = 139
        DOC = 140
        DOC_CREATE_MOD_DEL = 141
        DOC_STATES_VERSIONS = 142
        DOC_CREATE_FILE_NAME = 143
        DOC_CREATE_VERSION_NAME = 144
        DOC_FILE_NAME = 145
        DOC_VERSION_NAME = 146
        DOC_ALLOW_VERSION_CO = 147
        DOC_CREATE = 148
        DOC_DELETE = 149
        WRK = 170
        WRK_WORKING_DIRECTORY = 171
        WRK_WEB_CLIENT_WORKING_DIRECTORY = 174
        DOC_EXT_USE_RECYCLEBIN = 181
        DOC_EXT_LEAVECOPY_ON = 182
        DOC_EXT_USE_UPTODATE_COPY = 183
        DOC_EXT_SETFINALSTATUS = 184
        DOC_EXT_REMOVEFINALSTATUS = 185
        DOC_EXT_CAN_TOGGLE_SHAREABLE = 186
        DOC_EXT_FREE = 187
        NFLDR_OPTS = 210
        GLISTS_OPTS = 211
        UWSP_OPTS = 212
        OPERATION_FLAGS = 213
        OP_DBLCLICK = 214
    End Enum
    ''' <summary>
    ''' LEAVE_OUT (&amp;H2) is the dialog type used by PwSaveDocumentDialog.
    ''' </summary>
    <Flags()> _
    Private Enum AADOCDLG As UInteger
        IMPORT_ONLY = &H1
        LEAVE_OUT = &H2
        CHECK_IN = &H4
        FILE_REQUIRED = &H8
        SAVE_AS = &H10
    End Enum
    <Flags()> _
    Private Enum AADOCOPEN As UInteger
        'The opened document will be Read Only. 
        [READONLY] = &H1
        'Same as in AACF_HIDEREADONLY.
        HIDEREADONLY = &H2
        SAVEAS = &H10
        ALLDATASOURCES = &H20
        'Document version should have known or specified file name and 
        'this file name exists physically on the computer. NVCS only.
        HIDE_DOCS_WITHOUT_FREAD = &H400000
        ALLOW_MULTI_SEL = &H800000
    End Enum
    <Flags()> _
    Private Enum AAOPENDLG As UInteger
        GET_IDS_ONLY = &H4
        IGNORE_SET = &H8
        HIDENESTEDREFDLG = &H40
    End Enum
    ''' <summary>
    ''' Specifies which IDMS options to be enabled and disabled in 
    ''' the Open Document and Open Document dialogs displayed by function aaApi_DocumentSelectDlg2() and aaApi_DocumentExtendedSelectDlg.
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()> _
    Private Enum AAOPENDLG2 As UInteger
        'The opened document will be Read Only. 
        [READONLY] = &H1
        'Same as in AACF_HIDEREADONLY.
        HIDEREADONLY = &H2
        'Get selected documents ids, no action performed.
        GET_IDS_ONLY = &H4
        'Do not displays assosiated with selected document set in 
        'select dialog to let user selected document from set (IDMS_DMS only option).
        IGNORE_SET = &H8
        'Do not use last selected project as initial project in Open Document 
        'dialog. In this case simply initial project value is used.
        NO_USE_LASTPROJ = &H10
        'If specified do not change last selected project from select dialog. 
        'This option affect only Open and Save in workflow tools in Microstation.
        NO_CHANGE_LASTPROJ = &H20

        'Open Document dialog
        'Do not display nested references in Open Document dialog.
        HIDENESTEDREFDLG = &H40
        IGNORE_ABSTRACT_DOCS = &H100

        'SELECT DOCUMENTS Dialog 
        ENABLE_SEARCHES = &H200
        SINGLE_SELECTION = &H400
        MULTIPLE_DATASOURCES = &H800
        'Document version should have known or specified file name and 
        'this file name exists physically on the computer. NVCS only.
        HIDE_DOCS_WITHOUT_FREAD = &H1000
        'Show Open As Shareable Document check box as show part.
        SHOW_ASSHARED = &H2000
        'Open document As Shareable.
        'Show Open As Shareable Document check box as checked and selected (implies SHOW_ASSHARED flag).
        ASSHARED = &H4000
        'Show Views combo box.
        USE_FOLDER_VIEWS = &H8000
        'Hide versions node in select single document dialog.
        HIDE_VERSIONS = &H10000
        ' Mark for write out to application References dialog.
        MARK_FOR_WRITE = &H20000
    End Enum

    ''' <summary>
    ''' ACCESS_PUBLIC (1) is what both location setters pass.
    ''' </summary>
    Friend Enum AASPATIAL
        ACCESS_UNKNOWN = 0
        ACCESS_PUBLIC = 1
        ACCESS_PRIVATE = 2
    End Enum

    ''' <summary>
    ''' Values count up from PROP_ID = 1, so PROP_NAME, used by PwApplicationName, is 2.
    ''' </summary>
    Friend Enum AADMSBUFFER_APPLICATION
        PROP_ID = 1
        PROP_NAME
        PROP_VIEWER_ID
    End Enum

    ''' <summary>
    ''' Marshals to 16 bytes: 4 + 2 + 2 + 8. The last eight bytes are held as one UInt64 rather than
    ''' a byte array. The total must stay 16 because the structure is passed ByRef and in arrays to
    ''' native calls.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure _GUID
        Dim Data1 As UInteger
        Dim Data2 As UInt16
        Dim Data3 As UInt16
        Dim Data4 As UInt64
    End Structure
    ''' <summary>
    ''' Marshals to 24 bytes: three 8-byte doubles in x, y, z order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure _WKPoint3d
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure

    ''' <summary>
    ''' Marshals to 8 bytes with the project id first. The field order must match the native item,
    ''' because arrays of this structure are read straight from native memory in
    ''' PwSelectDocumentsDialog.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Friend Structure _AADOC_ITEM
        'ProjektId 
        Dim lProjectID As Integer
        'DokumentenId
        Dim lDocumentID As Integer
    End Structure

    ''' <summary>
    ''' With the Unicode charset, FilePath is 260 UTF-16 characters (520 bytes) and Boolean marshals
    ''' as a 4-byte BOOL, giving 532 bytes in total. PwOpenDocumentsDialog steps through native
    ''' memory by this size, so the fields must not change.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Friend Structure _OPENMULTIDOC
        Public ProjectId As Integer
        Public DocumentId As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public FilePath As String
        Public [ReadOnly] As Boolean
    End Structure
#Region " ProjectWise/Internet Describe "

    Friend Enum WKGeometryType
        WKTYPE_Unknown = 0
        WKTYPE_Point = 1
        WKTYPE_LineString = 2
        WKTYPE_Polygon = 3
        WKTYPE_MultiPoint = 4
        WKTYPE_MultiLineString = 5
        WKTYPE_MultiPolygon = 6
        WKTYPE_GeometryCollection = 7
        WKTYPE_Extrusion = 8
    End Enum

#End Region
#End Region ' Custom Function Def

#Region " Unicode to VBA DataTypes and Function Declaration "

#End Region ' Unicode to VBA Data Types and Function Declaration

End Class 'PwShared

End Namespace
