' Creates a uniquely named folder under the temporary path and holds a lock file open inside it
' until UnlockAndDelete or Dispose removes the folder with its contents. The name comes from
' Path.GetRandomFileName and is drawn again while a folder of that name exists. The temporary root
' comes either from Path.GetTempPath or from the Win32 GetTempPath call.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Utilities
Public Class TempFolder
    Implements IDisposable

    <DllImport("kernel32.dll")>
    Private Shared Function GetTempPath(ByVal nBufferLength As UInt32, <Out()> ByVal lpBuffer As StringBuilder) As UInt32
    End Function

    Private _FolderPath As String
    Public Property FolderPath() As String
        Get
            Return _FolderPath
        End Get
        Private Set(ByVal value As String)
            _FolderPath = value
        End Set
    End Property

    Private lockedFile As IO.FileStream


    Public Sub New(Optional ByVal lockFileName As String = ".lock")
        Me.New(False, lockFileName)
    End Sub

    Public Sub New(ByVal api As Boolean, Optional ByVal lockFileName As String = ".lock")
        If api = False Then
            FolderPath = GetUniqueTemporaryFolder()
        Else
            FolderPath = GetUniqueTemporaryFolderAPI()
        End If

        Dim lockFilePath As String = Path.Combine(FolderPath, If(String.IsNullOrEmpty(lockFileName), ".lock", lockFileName))
        ' The stream from File.Create stays open in lockedFile until UnlockAndDelete closes it.
        lockedFile = System.IO.File.Create(lockFilePath)

        lockedFile.Lock(0, lockedFile.Length)
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        UnlockAndDelete()
    End Sub


    ' # Creates a temporary folder and ensures another process will not get the same folder
    Public Shared Function GetUniqueTemporaryFolder() As String
        Dim sResult As String = ""

        Do
            ' Get a unique path
            sResult = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Loop While Directory.Exists(sResult) = True

        Directory.CreateDirectory(sResult)
        Return sResult
    End Function

    Public Shared Function GetUniqueTemporaryFolderAPI() As String
        Dim sResult As String = ""

        Dim tmp As New StringBuilder(255)
        ' The path is read back from the buffer, whose capacity is passed as its length.
        GetTempPath(CUInt(tmp.Capacity), tmp)

        Do
            ' Get a unique path
            sResult = Path.Combine(tmp.ToString, Path.GetRandomFileName())
        Loop While Directory.Exists(sResult) = True

        Directory.CreateDirectory(sResult)
        Return sResult
    End Function


    ' # Unlocks and deletes the temporary folder
    Public Sub UnlockAndDelete()
        ' Make sure file is not locked
        If Not lockedFile Is Nothing Then
            ' The stream is closed before the delete because the still-open lock file would make
            ' Directory.Delete fail. Both fields are cleared, so later calls, including Dispose
            ' after an explicit call, do nothing.
            lockedFile.Unlock(0, lockedFile.Length)
            lockedFile.Close()
            lockedFile = Nothing
        End If

        ' Remove it
        If Not Object.Equals(Me.FolderPath, Nothing) Then
            Directory.Delete(Me.FolderPath, True)
            Me.FolderPath = Nothing
        End If
    End Sub

End Class
End Namespace
