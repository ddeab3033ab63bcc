' Opens the shell's browse dialog rooted at the Network folder in browse-for-computer mode and
' returns the item the user picks. BrowseForComputerFnS fills the shared BROWSEINFO field, shows
' the dialog with SHBrowseForFolder, and turns the returned item list into a path with GetFSPath.
' If that yields nothing, it falls back to the display name the dialog wrote back. While the
' dialog is open the shell calls BrowseCallbackProc, which uses mbInit, set just before the dialog
' opens, to tell the first notification apart from later selection changes.
Option Strict On
Imports System.Runtime.InteropServices

Namespace DbSelect8
    Friend Class clsNetworkBrowser

        ''' <summary>
        ''' Field order and types must match the shell's BROWSEINFO layout, since the structure is
        ''' passed by reference to SHBrowseForFolder.
        ''' </summary>
        Private Structure BROWSEINFO
            Dim hOwner As Integer
            Dim pidlRoot As Integer
            Dim pszDisplayName As String
            Dim lpszTitle As String
            Dim ulFlags As Integer
            ''' <summary>
            ''' Holds the callback delegate set once in the constructor, and keeps it reachable
            ''' while the dialog can call it.
            ''' </summary>
            Dim lpfn As fbCallBack
            Dim lParam As IntPtr
            Dim iImage As Integer
        End Structure

        Private Enum CSIDL
            NETWORK = 18
        End Enum

        Private Delegate Function fbCallBack(ByVal hWnd As IntPtr, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer

        Private Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal addr As IntPtr)
        Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" _
        (ByVal hWnd As IntPtr, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer

        Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" _
        (ByVal hWnd As IntPtr, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As String) As Integer

        Private Declare Function SHBrowseForFolder Lib "shell32.dll" Alias "SHBrowseForFolder" (ByRef lpBrowseInfo As BROWSEINFO) As IntPtr

        Private Declare Function SHGetPathFromIDList Lib "shell32.dll" Alias "SHGetPathFromIDList" (ByVal pidl As IntPtr, ByVal pszPath As System.Text.StringBuilder) As Integer

        Private Declare Function SHGetSpecialFolderLocation Lib "shell32.dll" (ByVal hWnd As Integer, ByVal nFolder As Integer, ByRef pidl As Integer) As Integer

        Private Const BFFM_INITIALIZED As Integer = 1
        Private Const BFFM_SELCHANGED As Integer = 2
        Private Const BFFM_SETSELECTIONA As Integer = &H466
        Private Const BFFM_SETSTATUSTEXT As Integer = &H464

        ''' <summary>
        ''' True from the start of a browse until the dialog's BFFM_INITIALIZED notification, so
        ''' selection changes reported before then leave the status text alone.
        ''' </summary>
        Private mbInit As Boolean
        Private mtBrowseInfo As BROWSEINFO

        Private Const BIF_BROWSEFORCOMPUTER As Short = &H1000
        Private Const MAX_PATH As Short = 260

        Private Function BrowseCallbackProc(ByVal hWnd As IntPtr, ByVal uMsg As Integer, ByVal lParam As Integer, ByVal lpData As Integer) As Integer
            Try
                'On Initialization, Select Folder. BFFM_SETSELECTIONA SelectObjectLpcstr
                'Else BFFM_SELCHANGED, Display Path
                If uMsg = BFFM_INITIALIZED Then
                    ' lpData carries the lParam field of BROWSEINFO, which this class leaves at
                    ' its default value.
                    SendMessage(hWnd, BFFM_SETSELECTIONA, 1, lpData)
                    mbInit = False
                ElseIf uMsg = BFFM_SELCHANGED And mbInit = False Then
                    'Changed folder, update status text with the full path
                    SendMessage(hWnd, BFFM_SETSTATUSTEXT, 0, GetFSPath(New IntPtr(lParam)))
                End If
            Catch ex As Exception
                Throw New Exception("Error in BrowseCallbackProc: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns an empty string for a zero pidl, which SHBrowseForFolder gives when the dialog
        ''' is cancelled. It also returns one when the shell finds no file-system path for the item.
        ''' </summary>
        Private Function GetFSPath(ByVal pidl As IntPtr) As String
            Try
                Dim sPath As New System.Text.StringBuilder(MAX_PATH)

                If Not pidl.Equals(System.IntPtr.Zero) Then
                    If SHGetPathFromIDList(pidl, sPath) = 1 Then
                        Return sPath.ToString()
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If

            Catch ex As Exception
                Throw New Exception("Error in GetFSPath: " & ex.Message)
            End Try
        End Function

        Friend Function BrowseForComputerFnS(ByVal psCaption As String, ByVal phOwner As Integer) As String
            Try
                Dim sPath As String = ""
                Dim iPidl As IntPtr

                mtBrowseInfo.hOwner = phOwner
                mtBrowseInfo.lpszTitle = psCaption
                ' Writes the Network folder's item list into pidlRoot, making it the root of the
                ' dialog; the list is freed after the dialog closes.
                SHGetSpecialFolderLocation(mtBrowseInfo.hOwner, CSIDL.NETWORK, mtBrowseInfo.pidlRoot)
                mtBrowseInfo.ulFlags = BIF_BROWSEFORCOMPUTER
                mbInit = True

                'Show dialog
                mtBrowseInfo.pszDisplayName = Space(MAX_PATH)
                iPidl = SHBrowseForFolder(mtBrowseInfo)
                sPath = GetFSPath(iPidl)
                ' An item with no file-system path, such as a computer picked under Network, gets
                ' its display name as the result.
                If (sPath.Length = 0) Then
                    sPath = mtBrowseInfo.pszDisplayName.TrimEnd()
                End If
                ' Both item lists come from the COM task allocator, and freeing a zero pointer
                ' after a cancel does nothing. Zeroing pidlRoot leaves the structure ready for the
                ' next call.
                CoTaskMemFree(iPidl)
                CoTaskMemFree(New IntPtr(mtBrowseInfo.pidlRoot))
                mtBrowseInfo.pidlRoot = 0

                Return sPath

            Catch ex As Exception
                Throw New Exception("Error in BrowseForComputerFnS: " & ex.Message)
            End Try
        End Function

        Public Sub New()
            mtBrowseInfo.lpfn = AddressOf BrowseCallbackProc
        End Sub
    End Class
End Namespace
