Imports Microsoft.Win32

Namespace MCP
''' <summary>
''' Questions about processes and installed programs: the parent of this process, whether a program
''' is installed (by its uninstall entry) or running, and starting a document or program.
''' </summary>
Public Class CProcess

    Private Const UninstallKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

    ''' <summary>
    ''' Name of the process that started this one, without extension; "" when it has ended.
    ''' </summary>
    Public ReadOnly Property ParentProcessName() As String
        Get
            Dim liParentId As Integer
            Try
                If IO.File.Exists("/proc/self/stat") Then
                    ' The fields after the parenthesised command name are: state, parent id, ...
                    Dim lsStat As String = IO.File.ReadAllText("/proc/self/stat")
                    liParentId = CInt(lsStat.Substring(lsStat.LastIndexOf(")") + 2).Split(" "c)(1))
                Else
                    Using loCounter As New PerformanceCounter("Process", "Creating Process ID", Process.GetCurrentProcess.ProcessName)
                        liParentId = CInt(loCounter.NextValue)
                    End Using
                End If
                Return Process.GetProcessById(liParentId).ProcessName
            Catch oEx As ArgumentException
                Return ""
            Catch oEx As Exception
                Throw New Exception("Error in ParentProcessName:" & oEx.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' True when an uninstall entry of the machine's default registry view has a display name
    ''' containing pvsName (case-insensitive).
    ''' </summary>
    Public Function IsInstalledLike(ByVal pvsName As String) As Boolean
        Try
            Return IsInstalledLike(Registry.LocalMachine, pvsName)
        Catch oEx As Exception
            Throw New Exception("Error in IsInstalledLike:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' As IsInstalledLike, in the 64-bit registry view, where 64-bit programs register.
    ''' </summary>
    Public Function IsInstalledLike64(ByVal pvsName As String) As Boolean
        Try
            Using loBase As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                Return IsInstalledLike(loBase, pvsName)
            End Using
        Catch oEx As Exception
            Throw New Exception("Error in IsInstalledLike64:" & oEx.Message)
        End Try
    End Function

    Private Function IsInstalledLike(ByVal proBase As RegistryKey, ByVal pvsName As String) As Boolean
        Using loUninstall As RegistryKey = proBase.OpenSubKey(UninstallKey)
            If loUninstall Is Nothing Then Return False
            For Each lsProduct As String In loUninstall.GetSubKeyNames
                Using loProduct As RegistryKey = loUninstall.OpenSubKey(lsProduct)
                    Dim lsDisplayName As String = CStr(loProduct.GetValue("DisplayName", ""))
                    If lsDisplayName.ToUpperInvariant Like "*" & pvsName.ToUpperInvariant & "*" Then Return True
                End Using
            Next
        End Using
        Return False
    End Function

    ''' <summary>
    ''' True when a process of that name (without extension) is running.
    ''' </summary>
    Public Function IsRunning(ByVal pvsProcessName As String) As Boolean
        Try
            Return Process.GetProcessesByName(pvsProcessName).Length > 0
        Catch oEx As Exception
            Throw New Exception("Error in IsRunning:" & oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Opens a program or document (through the shell, so a document opens in its own program)
    ''' and waits until it ends.
    ''' </summary>
    Public Sub StartProcessWithArgumentsAndWait(ByVal pvsFileName As String, ByVal pvsArguments As String)
        Try
            Dim loInfo As New ProcessStartInfo(pvsFileName, pvsArguments)
            loInfo.UseShellExecute = True
            Using loProcess As Process = Process.Start(loInfo)
                If loProcess IsNot Nothing Then loProcess.WaitForExit()
            End Using
        Catch oEx As Exception
            Throw New Exception("Error in StartProcessWithArgumentsAndWait:" & oEx.Message)
        End Try
    End Sub

End Class
End Namespace
