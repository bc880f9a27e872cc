Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib.Zip
Imports GarroVik.Tools2.Utilities

Namespace ObjectData

    ''' <summary>
    ''' The zip layer under clsXmlZipFileHandler: every file type of the program is a zip file
    ''' holding one or more named inner files. The zip work itself is GarroVik.Tools2's
    ''' clsZipFileHandler; this class gives it the names and error codes the file handler uses.
    ''' Encrypted containers (EnumEncr) need the maker's key, which the code does not hold; they
    ''' are refused with FILE_ACCESS_ERROR.
    ''' </summary>
    Public Class clsFileTypes

        Public Enum EnumEncr
            AES256
            Encr
            Brand
            LOGIClinkEncrMode
        End Enum

        ''' <summary>One inner file of a zip file to create: its name and its bytes.</summary>
        Public Structure SZipFileData
            Public FileName As String
            Public Data As Byte()

            Public Sub New(ByVal strFileName As String, ByVal btData As Byte())
                FileName = strFileName
                Data = btData
            End Sub
        End Structure

        Private Shared Function toCommError(ByVal eError As clsZipFileHandler.enCommunicationErrors) As enCommunicationErrors
            Return CType(CInt(eError), enCommunicationErrors)
        End Function

#Region "Text files in zip files"
        ''' <summary>Reads the inner file as text; a missing zip file gives FILE_NOT_FOUND_ERROR.</summary>
        Public Shared Function loadZipFileToString(ByRef strData As String, ByVal strPath As String, ByVal strInnerFileName As String) As enCommunicationErrors
            If Not File.Exists(strPath.Trim(""""c)) Then Return enCommunicationErrors.FILE_NOT_FOUND_ERROR
            Dim btInner() As Byte = Nothing
            If clsZipFileHandler.ExtractThisFile(strPath.Trim(""""c), strInnerFileName, btInner) AndAlso btInner IsNot Nothing Then
                strData = Encoding.Default.GetString(btInner)
                Return enCommunicationErrors.OK
            End If
            Return enCommunicationErrors.FILE_READ_ERROR
        End Function

        Public Shared Function loadZipFileToString(ByVal oEncryption As EnumEncr, ByRef strData As String, ByVal strPath As String, ByVal strInnerFileName As String) As enCommunicationErrors
            If Not File.Exists(strPath.Trim(""""c)) Then Return enCommunicationErrors.FILE_NOT_FOUND_ERROR
            Return enCommunicationErrors.FILE_ACCESS_ERROR
        End Function

        Public Shared Function saveStringToZipFile(ByVal strData As String, ByVal strPath As String, ByVal strInnerFileName As String) As enCommunicationErrors
            Return toCommError(clsZipFileHandler.SaveZipFile(strData, strPath, strInnerFileName, Nothing))
        End Function

        Public Shared Function saveStringToZipFile(ByVal oEncryption As EnumEncr, ByVal strData As String, ByVal strPath As String, ByVal strInnerFileName As String) As enCommunicationErrors
            Return enCommunicationErrors.FILE_ACCESS_ERROR
        End Function

        ''' <summary>Zips the text as strInnerFileName into btZipData, for a container built from several zips.</summary>
        Public Shared Function saveStringToZipFileMemory(ByVal strData As String, ByVal strZipFileName As String, ByVal strInnerFileName As String, ByRef btZipData As Byte()) As enCommunicationErrors
            Using msZip As New MemoryStream()
                If clsZipFileHandler.ZipToZipFileCompressAndCrypt(msZip, strData, strInnerFileName, Nothing) < 0 Then Return enCommunicationErrors.FILE_SAVE_ERROR
                btZipData = msZip.ToArray()
            End Using
            Return enCommunicationErrors.OK
        End Function

        ''' <summary>Reads an inner file as text from a zip file held in memory.</summary>
        Public Shared Function loadBinaryZipToString(ByRef strData As String, ByVal btZipData As Byte(), ByVal strInnerFileName As String) As enCommunicationErrors
            If btZipData Is Nothing OrElse btZipData.Length = 0 Then Return enCommunicationErrors.DATA_NOT_AVAILABLE
            Return toCommError(clsZipFileHandler.LoadZipFile(strData, btZipData, strInnerFileName, Nothing))
        End Function
#End Region

#Region "Zip containers"
        Public Shared Function createZip(ByVal lstFiles As List(Of SZipFileData), ByVal strPath As String, ByVal iCompression As Integer) As Boolean
            Dim lstZipFiles As New List(Of clsZipFileHandler.SZipFileData)
            For Each oFile As SZipFileData In lstFiles
                Dim oZipFile As New clsZipFileHandler.SZipFileData
                oZipFile.FileName = oFile.FileName
                oZipFile.Data = If(oFile.Data, New Byte() {})
                lstZipFiles.Add(oZipFile)
            Next
            Return clsZipFileHandler.CreateZip(lstZipFiles, strPath, iCompression)
        End Function

        Public Shared Function extractThisFile(ByVal strZipPath As String, ByVal strInnerFileName As String, ByRef btData As Byte()) As Boolean
            If Not File.Exists(strZipPath) Then Return False
            Return clsZipFileHandler.ExtractThisFile(strZipPath, strInnerFileName, btData)
        End Function

        ''' <summary>
        ''' A zip path is replaced by a temp copy of its inner file (chosen by the user where there are
        ''' several) and strInnerFileName gets the entry's name; any other path stays as it is.
        ''' </summary>
        Public Shared Function getInnerFileFromZIPFile(ByRef strPath As String, ByRef strInnerFileName As String, ByVal eFileType As enFileType) As enCommunicationErrors
            Return toCommError(clsZipFileHandler.GetInnerFileFromZIPFile(strPath, strInnerFileName, New String() {""}))
        End Function

        Public Shared Function isFileInZipFile(ByVal strZipPath As String, ByVal strInnerFileName As String) As Boolean
            If Not File.Exists(strZipPath) Then Return False
            Return clsZipFileHandler.IsFileInZipFile(strZipPath, strInnerFileName)
        End Function

        ''' <summary>A config container holds info.xml and the zipped config and help files.</summary>
        Public Shared Function isValidZippedConfigFile(ByVal strPath As String) As Boolean
            Return isFileInZipFile(strPath, "info.xml") AndAlso isFileInZipFile(strPath, "parameterConfig.lcf") AndAlso isFileInZipFile(strPath, "parameterHelp.lcf")
        End Function

        ''' <summary>An LPF parameter file holds parameterData.xml.</summary>
        Public Shared Function isValidLPF(ByVal strPath As String) As Boolean
            Return isFileInZipFile(strPath, "parameterData.xml")
        End Function
#End Region

#Region "Binary files"
        Public Shared Function saveBinaryToHDD(ByVal strPath As String, ByVal btData As Byte(), ByVal bOverwrite As Boolean) As Boolean
            Try
                If File.Exists(strPath) AndAlso Not bOverwrite Then Return False
                File.WriteAllBytes(strPath, If(btData, New Byte() {}))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function readBinaryFromHDD(ByVal strPath As String, ByRef btData As Byte()) As Boolean
            Try
                If Not File.Exists(strPath) Then Return False
                btData = File.ReadAllBytes(strPath)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

    End Class

    ''' <summary>Compression levels of the zip files the program writes.</summary>
    Public Class clsZip
        Public Enum EnumCompressionLevel
            best = 9
        End Enum
    End Class

End Namespace
