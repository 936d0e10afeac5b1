Imports System.Runtime.InteropServices

''' <summary>
''' kernel32 calls for DirectoryTreeView.FillDirectoryTree. Where kernel32 is missing the call
''' throws, and FillDirectoryTree skips that drive.
''' </summary>
Public Class PlatformInvokeKernel32

    ' GetDriveType's result for a fixed disk.
    Public Const DRIVE_FIXED As Integer = 3

    <DllImport("kernel32", CharSet:=CharSet.Auto)> _
    Public Shared Function GetDriveType(ByVal lpRootPathName As String) As Integer
    End Function

End Class
