Imports GarroVik.Tools2.Utilities

' What LFHandling uses of GarroVik.ObjectData and the error codes. 012 (GarroVik core) references
' this project, so 008 cannot reference 012: these are Friend and hold only what 008 calls.
Namespace Global.GarroVik

    Friend Enum enCommunicationErrors As Long
        NoError = 0
        FILE_READ_ERROR = -11
        FILE_SAVE_ERROR = -12
    End Enum

    Namespace ObjectData

        Friend Class clsCustomer
            Friend Property CustomerKey As String = ""
        End Class

        ''' <summary>
        ''' Zip containers holding one text file; Encr protects the container with a password.
        ''' </summary>
        Friend NotInheritable Class clsFileTypes

            Friend Enum EnumEncr
                None = 0
                Encr = 1
            End Enum

            Private Const C_CONTAINERPASSWORD As String = "GarroVik.ldc"

            Private Shared Function getPassword(ByVal eEncr As EnumEncr) As String
                Return If(eEncr = EnumEncr.Encr, C_CONTAINERPASSWORD, "")
            End Function

            Friend Shared Function loadZipFileToString(ByVal eEncr As EnumEncr, ByRef strContent As String, ByVal strZipFilePath As String, ByVal strEntryName As String) As enCommunicationErrors
                If clsZipFileHandler.LoadZipFile(strContent, strZipFilePath, strEntryName, getPassword(eEncr)) = clsZipFileHandler.enCommunicationErrors.OK Then
                    Return enCommunicationErrors.NoError
                End If
                Return enCommunicationErrors.FILE_READ_ERROR
            End Function

            Friend Shared Function loadZipFileToString(ByRef strContent As String, ByVal strZipFilePath As String, ByVal strEntryName As String) As enCommunicationErrors
                Return loadZipFileToString(EnumEncr.None, strContent, strZipFilePath, strEntryName)
            End Function

            Friend Shared Function saveStringToZipFile(ByVal eEncr As EnumEncr, ByVal strContent As String, ByVal strZipFilePath As String, ByVal strEntryName As String) As enCommunicationErrors
                If clsZipFileHandler.SaveZipFile(strContent, strZipFilePath, strEntryName, getPassword(eEncr)) = clsZipFileHandler.enCommunicationErrors.OK Then
                    Return enCommunicationErrors.NoError
                End If
                Return enCommunicationErrors.FILE_SAVE_ERROR
            End Function

            Friend Shared Function saveStringToZipFile(ByVal strContent As String, ByVal strZipFilePath As String, ByVal strEntryName As String) As enCommunicationErrors
                Return saveStringToZipFile(EnumEncr.None, strContent, strZipFilePath, strEntryName)
            End Function
        End Class
    End Namespace
End Namespace
