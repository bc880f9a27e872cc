' Defines the shared base for control-box EEPROM image families, where concrete subclasses
' implement parsing, the core build, parameter lookup and hardware-info setup. The build overloads
' funnel a firmware, a collection or a single parameter set down into the one abstract build that
' takes an explicit list of sets. Protected fields at the bottom hold the firmware, hardware info,
' image bytes and header values; subclasses fill them and the read-only properties expose them.
' Assigning Firmware triggers initHardwareInfo, so hardware details always follow the current
' firmware. Shared helpers parse metadata text, sum bytes into a two-byte checksum and cut byte
' ranges out of an image.
Imports System.Text

Namespace EpromImage

    Public MustInherit Class clsControlboxImage
        Implements IControlboxImage

        ''' <summary>
        ''' Each concrete family implements this; it receives the group type, the raw image bytes
        ''' and the parameter set collection, and reports its outcome as an enCommunicationErrors
        ''' value.
        ''' </summary>
        Public MustOverride Function parse(oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, ByVal bImageData As Byte(), oParamSetCollection As ObjectData.clsParameterSetCollection) As enCommunicationErrors

        ''' <summary>
        ''' Every convenience build overload below ends in this one; the image and the remaining
        ''' free space come back through the ByRef arguments.
        ''' </summary>
        Public MustOverride Function build(oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, _
                                           oPSC As ObjectData.clsParameterSetCollection, _
                                   lstParameterSet As List(Of ObjectData.clsParameterSet), _
                                    ByRef btImage As Byte(), ByRef intFreeSpace As Integer) As Boolean

        Public Overridable Function build(oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, oFW As ObjectData.clsFirmware, ByRef btImage As Byte(), ByRef intFreeSpace As Integer) As Boolean
            ' Only the first parameter set collection of the firmware is built. With none, False
            ' is returned and btImage and intFreeSpace are left untouched.
            If oFW.ParameterSetCollectionCount > 0 Then
                Return build(oImageType, oFW.ParameterSetCollectionList.Item(0), btImage, intFreeSpace)
            Else
                Return False
            End If
        End Function

        Public Overridable Function build(oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, oPSC As ObjectData.clsParameterSetCollection, ByRef btImage As Byte(), ByRef intFreeSpace As Integer) As Boolean
            ' An empty collection returns False without calling the abstract build, so btImage and
            ' intFreeSpace keep their incoming values.
            If oPSC.ParameterSetList.Count > 0 Then
                Return build(oImageType, oPSC, oPSC.ParameterSetList, btImage, intFreeSpace)
            Else
                Return False
            End If
        End Function

        Public Overridable Function build(oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, oPSC As ObjectData.clsParameterSetCollection, oParameterSet As ObjectData.clsParameterSet, ByRef btImage As Byte(), ByRef intFreeSpace As Integer) As Boolean
            ' Wrapping the one set in a single-element list routes it through the same build as a
            ' whole collection.
            Return build(oImageType, oPSC, New List(Of ObjectData.clsParameterSet) From {oParameterSet}, btImage, intFreeSpace)
        End Function

        ''' <summary>
        ''' A family that keeps no group table returns an empty list.
        ''' </summary>
        Public Overridable Function getFWGroupLengths(Optional oFWGroupType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType = Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.GLOBAL) As SortedList(Of Integer, Integer)
            Return New SortedList(Of Integer, Integer)
        End Function
        Public Overridable Function getMetaData(bMetaData As Byte()) As List(Of ObjectData.clsMetadataElement)
            ' The base result is an empty list whatever bMetaData holds.
            Return New List(Of ObjectData.clsMetadataElement)
        End Function
        ''' <summary>
        ''' Decodes metadata stored as ASCII entries of the form "type:value" into metadata
        ''' elements, each enriched from the session's templates for the given structure type and
        ''' scope. For example, "3:abc" becomes an element with MetadataType 3 and Value "abc".
        ''' Empty input yields an empty list.
        ''' </summary>
        Public Shared Function parseMetdata(oParameterStructureType As ObjectData.enParameterStructureType, oMetadataScope As ObjectData.enMetadataScope, bMetaData As Byte()) As List(Of ObjectData.clsMetadataElement)
            Dim lstMetadata As New List(Of ObjectData.clsMetadataElement)
            Dim oMetaData As ObjectData.clsMetadataElement = Nothing


            Dim Fields(1) As String

            Dim strField As String


            Dim intMetaType As Integer = 0
            Dim strMetaValue As String = String.Empty

            Dim strMetaData As String
            Dim intPos As Integer = 0
            Dim strHeaderData As String = String.Empty
            ' Entries are separated by character 0x1D, the ASCII group separator; a trailing
            ' separator produces an empty last entry, which ends the loop below.
            Dim metaDataSplit = Encoding.ASCII.GetString(bMetaData).Split(ChrW(&H1D))

            For Each strMeta As String In metaDataSplit

                intPos = strMeta.IndexOf(":"c)
                ' A missing colon or a colon in the first position stops the whole parse rather
                ' than skipping the entry, so any entries after it are lost.
                If intPos < 1 Then Exit For

                Fields(0) = strMeta.Substring(0, intPos)
                ' Only the first colon splits, so "5:a:b" gives the type "5" and the value "a:b".
                Fields(1) = strMeta.Substring(intPos + 1, strMeta.Length - intPos - 1)

                If Fields(0) Is Nothing OrElse Fields(1) Is Nothing Then Exit For

                If Fields.Length > 1 Then
                    Try
                        ' A non-numeric type makes CInt throw; the catch swallows it, that entry
                        ' is dropped and parsing continues with the next one.
                        intMetaType = CInt(Fields(0))
                        strMetaValue = Fields(1)
                        oMetaData = New ObjectData.clsMetadataElement
                        oMetaData.MetadataType = intMetaType
                        ' The template lookup runs before Value is assigned, so the parsed value
                        ' is what the element finally holds.
                        initMetadataElement(oParameterStructureType, oMetadataScope, oMetaData)
                        oMetaData.Value = strMetaValue

                        lstMetadata.Add(oMetaData)
                    Catch EX As Exception

                    End Try
                End If
            Next

            Return lstMetadata
        End Function

        ''' <summary>
        ''' Copies Order, Name and the enum type from each template whose MetadataTypeEn equals the
        ''' element's type, and resets ID to -1. If several templates match, the last one wins; if
        ''' none match, the element keeps only its MetadataType.
        ''' </summary>
        Private Shared Sub initMetadataElement(oParameterStructure As ObjectData.enParameterStructureType, oMetadataScope As ObjectData.enMetadataScope, oMetadataElem As ObjectData.clsMetadataElement)

            Dim lstMetadataTemplate As List(Of ObjectData.clsMetadataTemplate) = clsSessionData.getMetadataTemplateList(oParameterStructure, oMetadataScope)

            For Each oMetaTYpe As ObjectData.clsMetadataTemplate In lstMetadataTemplate

                If oMetaTYpe.MetadataTypeEn = oMetadataElem.MetadataType Then
                    If oMetaTYpe Is Nothing Then
                        oMetadataElem.ID = -1
                        oMetadataElem.Value = ""
                    Else
                        oMetadataElem.ID = -1
                        oMetadataElem.MetadataTypeEn = oMetaTYpe.MetadataTypeEn
                        oMetadataElem.Order = oMetaTYpe.Order
                        oMetadataElem.Name = oMetaTYpe.Name
                    End If

                End If
            Next
        End Sub

        Default Public Overridable ReadOnly Property ParameterSet(iParameterSet As Integer) As ObjectData.clsParameterSet
            Get
                ' Indexes straight into ParameterSetCollection, so a negative or too-large index
                ' throws, and so does a null collection.
                Return ParameterSetCollection.ParameterSetList(iParameterSet)
            End Get
        End Property

        Public Overridable ReadOnly Property ParameterSetCollection() As ObjectData.clsParameterSetCollection
            Get
                Return oParamSc
            End Get
        End Property

        Private bIgnoreCRCErrors As Boolean = False
        Public Property IgnoreCRCErrors() As Boolean
            Get
                Return bIgnoreCRCErrors

            End Get
            Set(ByVal Value As Boolean)
                bIgnoreCRCErrors = Value
            End Set
        End Property


        ''' <summary>
        ''' Adds the bytes from iOffset through iOffset+iLength-1 as unsigned values into a Long and
        ''' then keeps only the low 16 bits. For example, bytes 255, 255 and 2 sum to 512 and return
        ''' 512.
        ''' </summary>
        Public Function calcCRCasTwoByteSum(ByRef bDataArray As Byte(), ByVal iOffset As Integer, ByVal iLength As Integer) As Integer
            Dim checksum As Long
            Dim ii As Integer = 0

            For ii = iOffset To iOffset + iLength - 1
                checksum += Convert.ToInt64(bDataArray(ii))
            Next

            ' The low two bytes are read as a signed Int16, so a sum of 0x18000 gives -32768
            ' rather than 32768; callers that compare against a stored CRC get this signed value.
            Return BitConverter.ToInt16(BitConverter.GetBytes(checksum), 0)
        End Function

        Public MustOverride Function getParameterValue(oFW As ObjectData.clsFirmware, iParameterSet As Integer, iFK_F_ParameterID As Integer, _
                                                       iArrayIndex As Integer, iArrayIndexX As Integer, iArrayIndexY As Integer) As Long Implements IControlboxImage.getParameterValue

        Public Overridable ReadOnly Property MagicNumber() As Integer
            Get
                Return iMagicNumber
            End Get
        End Property
        Public Overridable ReadOnly Property Password() As Integer
            Get
                Return iPassword
            End Get
        End Property
        Public Overridable ReadOnly Property Branding() As Integer
            Get
                Return iCustomerIDBranding
            End Get
        End Property
        Public Overridable ReadOnly Property CountPstEntries() As Integer
            Get
                Return iCountPstEntries
            End Get
        End Property

        ''' <summary>
        ''' Each family derives the hardware info (magic number, alignment, endianness, image size)
        ''' from the firmware in its own way.
        ''' </summary>
        Protected MustOverride Sub initHardwareInfo(oFW As ObjectData.clsFirmware)

        ''' <summary>
        ''' Setting the firmware rebuilds the hardware info, so alignment, endianness and image size
        ''' follow the new firmware.
        ''' </summary>
        Public Property Firmware() As ObjectData.clsFirmware
            Get
                Return oFirmware
            End Get
            Set(value As ObjectData.clsFirmware)
                oFirmware = value
                ' The field is assigned first, so initHardwareInfo sees the new firmware both
                ' through its argument and through oFirmware.
                initHardwareInfo(oFirmware)
            End Set
        End Property

        Public ReadOnly Property HardwareInfo As Communication.Base.DataTypes.HardwareInfo
            Get
                Return oHardwareInfo
            End Get
        End Property

        Public Property EEPROMImage() As Byte()
            Get
                Return bEpromImage
            End Get
            Protected Set(value As Byte())
                bEpromImage = value
            End Set
        End Property

        ''' <summary>
        ''' Low byte first, then the next byte, of the number (on a little-endian machine).
        ''' </summary>
        Public Shared Function getLastTwoBytesFromInt(ByVal lngNumber As Long) As Byte()
            Dim bNumber(1) As Byte
            ' On a little-endian machine, 70000 (0x11170) gives {0x70, 0x11}; the upper bytes are
            ' discarded.
            Dim bTMP As Byte() = BitConverter.GetBytes(lngNumber)
            bNumber(0) = bTMP(0)
            bNumber(1) = bTMP(1)
            Return bNumber
        End Function

        ''' <summary>
        ''' Returns the bytes from iStartAddress up to but not including iEndAddress. A start of 36
        ''' and an end of 40 give the 4 bytes 36 to 39. An empty range or an end past the array
        ''' throws.
        ''' </summary>
        Public Shared Function getByteBlockFromByteArray(ByRef bDataArray As Byte(), ByVal iStartAddress As Integer, ByVal iEndAddress As Integer) As Byte()
            Dim iNumberOfBytes As Integer = iEndAddress - iStartAddress
            If iNumberOfBytes < 1 Then
                Throw New ArgumentException("Error: Endaddress is lower then Startaddress")
            End If
            If bDataArray.Length < iEndAddress Then
                Throw New ArgumentException("Error: Eprom image sizes is smaller then Address")
            End If
            ' A VB array bound of n-1 holds exactly n bytes, so the block has iEndAddress minus
            ' iStartAddress elements.
            Dim bByteBlock(iNumberOfBytes - 1) As Byte
            Array.Copy(bDataArray, iStartAddress, bByteBlock, 0, iNumberOfBytes)
            Return bByteBlock
        End Function

        Public ReadOnly Property ImageSize() As Integer
            Get
                ' Reports 0 instead of throwing while no image has been parsed or built yet.
                If EEPROMImage IsNot Nothing Then
                    Return EEPROMImage.Length
                Else
                    Return 0
                End If
            End Get
        End Property

        Public Property ConfigBuild() As Byte
            Get
                ' CByte throws an OverflowException if a subclass has stored a value outside 0 to
                ' 255 in iConfigBuild directly.
                Return CByte(iConfigBuild)
            End Get
            Set(value As Byte)
                iConfigBuild = value
            End Set
        End Property

        Public Property MFTCRC() As Integer
            Get
                Return iMftCrc
            End Get
            Protected Set(value As Integer)
                iMftCrc = value
            End Set
        End Property

        Public Property OverallCRC() As Integer
            Get
                Return iOverallCrc
            End Get
            Protected Set(value As Integer)
                iOverallCrc = value
            End Set
        End Property

        Public Property FreeBytes() As Integer
            Get
                Return iFreeBytes
            End Get
            Protected Set(value As Integer)
                iFreeBytes = value
            End Set
        End Property

        ''' <summary>
        ''' Protected state that concrete families fill while parsing or building; the public
        ''' properties above only read or wrap these fields.
        ''' </summary>
        Protected oController As ObjectData.IPSCreator
        Protected oFirmware As ObjectData.clsFirmware
        Protected oHardwareInfo As Communication.Base.DataTypes.HardwareInfo
        Protected oParamSc As ObjectData.clsParameterSetCollection
        Protected bEpromImage As Byte()
        Protected iMagicNumber As Integer
        Protected iPassword As Integer
        Protected iCustomerIDBranding As Integer
        Protected iCountPstEntries As Integer
        Protected iConfigBuild As Integer
        Protected iEpromImageSize As Integer
        Protected iNumberOfParamGroups As Integer
        Protected iPointerToMftCRC As Integer
        Protected iPointerToOverAllCRC As Integer
        Protected iMftCrc As Integer
        Protected iOverallCrc As Integer
        Protected iFreeBytes As Integer
        Protected lstMetaDataForPSC As New List(Of ObjectData.clsMetadataElement)


    End Class
End Namespace
