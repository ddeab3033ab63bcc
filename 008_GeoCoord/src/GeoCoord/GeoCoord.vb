' Runs as a command-line tool that shows a coordinate-system selector dialog and returns the
' chosen system's name. Main reads switches into the shared instance's fields and some local
' values, and optionally changes the working folder. It then calls PromptUserForCoordSysFnS, which
' initializes the coordinate library from the data path, registers each file in the custom folder
' as a user library, and shows the selector. The selector is owned by the parent window when a
' handle is given. The chosen name, or an empty string, is written to the /o file when one was
' given.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Bentley.GeoCoordinates

Namespace GeoCoord
	Class GeoCoordMain


		Private msDialogTitle As String
		Private msFavoritesFilePath As String
		Private msCoordinateDataPath As String
		Private msCustomCoordinateFolderPath As String
		''' <summary>
		''' Created by Main; its fields are filled from the switches before PromptUserForCoordSysFnS
		''' reads them.
		''' </summary>
		Private Shared gGeoCoordMain As GeoCoordMain

		Shared Sub Main(ByVal psArgsV() As String)
			Dim lInitialCoordinateSystemIndex As Integer
			Dim lParentHwnd As Long
			Dim sCoordinateSystem As String = ""
			Dim sInitialCoordinateSystem As String = ""
			Dim psWorkingFolder As String = ""
			Dim gResult As String

			gGeoCoordMain = New GeoCoordMain

			' Each switch takes the following argument as its value; the loop still visits every
			' argument, values included.
			For lInitialCoordinateSystemIndex = 0 To UBound(psArgsV) ' Use all the Command line params.
				Select Case psArgsV(lInitialCoordinateSystemIndex)
					Case "/t"
						gGeoCoordMain.msDialogTitle = psArgsV(lInitialCoordinateSystemIndex + 1)
					Case "/d"
						gGeoCoordMain.msCoordinateDataPath = psArgsV(lInitialCoordinateSystemIndex + 1)
					Case "/f"
						gGeoCoordMain.msFavoritesFilePath = psArgsV(lInitialCoordinateSystemIndex + 1)
					Case "/c"
						sInitialCoordinateSystem = psArgsV(lInitialCoordinateSystemIndex + 1)
					Case "/o"
						sCoordinateSystem = psArgsV(lInitialCoordinateSystemIndex + 1)
					Case "/p"
						lParentHwnd = CLng(psArgsV(lInitialCoordinateSystemIndex + 1))
					Case "/wd"
						psWorkingFolder = psArgsV(lInitialCoordinateSystemIndex + 1)
					Case "/ccd"
						' Drops the value's last character, e.g. "C:\Custom\" becomes "C:\Custom".
						gGeoCoordMain.msCustomCoordinateFolderPath = psArgsV(lInitialCoordinateSystemIndex + 1).Substring(0, psArgsV(lInitialCoordinateSystemIndex + 1).Length - 1)
				End Select
			Next

			If Len(psWorkingFolder) > 0 Then ChDir(psWorkingFolder)

			gResult = gGeoCoordMain.PromptUserForCoordSysFnS(sInitialCoordinateSystem, lParentHwnd)

			' Without /o, the result is computed but written nowhere.
			If Not (Len(sCoordinateSystem) = 0) Then
				Try
					Dim objWriter As New System.IO.StreamWriter(sCoordinateSystem)
					objWriter.Write(gResult)
					objWriter.Close()
				Catch eAnyException As Exception
					MsgBox(eAnyException.Message)
				End Try
			End If
		End Sub

		Private Sub LoadCustomCoordinateSystems(ByVal FolderPath As String)
			Dim sFiles As String()
			Dim sFile As String
			Dim lCount As Integer

			' Without /ccd the field stays Nothing, so no custom libraries are registered.
			If String.IsNullOrEmpty(FolderPath) Then Exit Sub

			sFiles = IO.Directory.GetFiles(FolderPath)

			For lCount = 0 To sFiles.Length - 1
				sFile = sFiles(lCount)
				' With only a Finally block, a failure from AddUserLibrary is not caught: it ends
				' the loop and passes to the caller.
				Try

					Bentley.GeoCoordinates.GeoCoordinateManager.AddUserLibrary(sFile, Nothing)

				Finally
				End Try
			Next
		End Sub

		Public Function PromptUserForCoordSysFnS(Optional ByVal psInitialCoordinateSystem As String = "", Optional ByVal plParentHwnd As Long = 0) As String
			Dim eDialogResult As DialogResult
			Dim gUserCoordinateSystem As BaseGeoCoordinateSystem
			Try
				Bentley.GeoCoordinates.GeoCoordinateManager.Initialize(msCoordinateDataPath)

				LoadCustomCoordinateSystems(msCustomCoordinateFolderPath)

				Dim WindowHandle As New hWndWindow(plParentHwnd)


				Dim InitialGeoCoordinateSystem As BaseGeoCoordinateSystem

				If Not Trim(psInitialCoordinateSystem) = "" Then
					InitialGeoCoordinateSystem = New BaseGeoCoordinateSystem(psInitialCoordinateSystem)
				Else
					InitialGeoCoordinateSystem = Nothing
				End If

				Dim GCSSelector As New BaseSelectorForm(msDialogTitle, InitialGeoCoordinateSystem, msFavoritesFilePath)
				' A zero handle means no /p was given, so the dialog opens without an owner.
				eDialogResult = If(plParentHwnd <> 0, GCSSelector.ShowDialog(WindowHandle), GCSSelector.ShowDialog())
				' Favorites are saved whether the user accepted or cancelled.
				GCSSelector.SaveFavorites()
				' OK and Yes both count as acceptance; any other result returns an empty string.
				If eDialogResult = DialogResult.OK Or eDialogResult = DialogResult.Yes Then
					gUserCoordinateSystem = GCSSelector.SelectedGCS
					PromptUserForCoordSysFnS = gUserCoordinateSystem.Name
				Else
					PromptUserForCoordSysFnS = ""
				End If
				GCSSelector.Dispose()

			Catch eFatalError As NullReferenceException
				PromptUserForCoordSysFnS = ""
			End Try

		End Function
	End Class
End Namespace

''' <summary>
''' Wraps a numeric window handle so ShowDialog can take it as the dialog's owner.
''' </summary>
Public Class hWndWindow
	Implements IWin32Window

	Private mHandle As IntPtr
	Public ReadOnly Property Handle() As IntPtr Implements _
System.Windows.Forms.IWin32Window.Handle
		Get
			Return mHandle
		End Get
	End Property

	Public Sub New(ByVal plWindowHandle As Long)
		mHandle = New IntPtr(plWindowHandle)
	End Sub
End Class
