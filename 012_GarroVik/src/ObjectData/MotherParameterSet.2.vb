' Holds a motor parameter definition as a flat list of parameter records and derives sizes and
' flags from it for a given version. Each record is an sParameterSet entry in liParameterSet, with
' a byte size, a type (plain parameter, header or CRC header), a write-protection flag and the
' version it first appears in. generateParameterSize, generateHeadSize and isWriteProtectionNeeded
' each walk that list and filter it by version or by type. The shared generate functions turn enum
' values or registry entries into combo-box element arrays, all through generateForAllEnumLists,
' which pairs names and values by index.
Option Strict On
Option Explicit On
Imports Garrovik.UserControls

Namespace ObjectData
Public MustInherit Class MotherParameterSet
    Public Shared ReadOnly C_HEADER_VERSION As Version = New Version("0.0.0")

    ''' <summary>
    ''' Fixed choice lists for combo boxes: each element carries a display name, the numeric value
    ''' behind it and a flag. They are instance fields, so every derived parameter set builds its
    ''' own copies.
    ''' </summary>
    Public ReadOnly C_LIST_DISPLAYED_MASTERSLAVE As LOGICdriveParameter.sComboBoxElement() = New LOGICdriveParameter.sComboBoxElement() {New LOGICdriveParameter.sComboBoxElement("Master", 0, False), New LOGICdriveParameter.sComboBoxElement("Slave", 1, False)}
    Public ReadOnly C_LIST_DISPLAYED_ENCODER_TYPE As LOGICdriveParameter.sComboBoxElement() = New LOGICdriveParameter.sComboBoxElement() {New LOGICdriveParameter.sComboBoxElement("AMS", 0, False), New LOGICdriveParameter.sComboBoxElement("NXP", 1, False)}
    Public ReadOnly C_LIST_POWERCONVERTER_TYPE As LOGICdriveParameter.sComboBoxElement() = New LOGICdriveParameter.sComboBoxElement() {New LOGICdriveParameter.sComboBoxElement("Intelligent PCD", 1, False), New LOGICdriveParameter.sComboBoxElement("User defined", 0, True)}

    ''' <summary>
    ''' Derived classes fill this list; the size and protection queries below only read it and use
    ''' no order of entries.
    ''' </summary>
    Public liParameterSet As List(Of sParameterSet) = New List(Of sParameterSet) 'Speichert das komplette Paramterset
    Public liVersion As List(Of Version) = New List(Of Version)                'Speichert die einzelne Versionsnr.

    ''' <summary>
    ''' Only stored by the constructor; nothing in this class reads it.
    ''' </summary>
    Public enType As [Enum]


    Public Sub New(enType As [Enum])
        Me.enType = enType
    End Sub

    ''' <summary>
    ''' Sums the byte sizes of every entry, headers included, whose version is not newer than
    ''' vVersion, giving the size of the image for that version. Example: entries of 1.0 (2 bytes),
    ''' 1.1 (4 bytes) and 2.0 (1 byte) give 6 for version 1.1. An empty list gives 0.
    ''' </summary>
    Public Overridable Function generateParameterSize(vVersion As Version) As Integer
        Dim iSize As Integer = 0
        For Each oItem In liParameterSet
            'Only add the elements with of the lower versions
            If oItem.vVersion <= vVersion Then
                ' CInt of enumDataSize is taken as the byte count (1, 2 or 4, as the structure's
                ' field comment states).
                iSize += CInt(oItem.enumDataSize)
            End If
        Next
        Return iSize
    End Function

    ''' <summary>
    ''' Counts the header and CRC header entries of every version, so unlike generateParameterSize
    ''' it is not limited by a version.
    ''' </summary>
    Public Overridable Function generateHeadSize() As Integer
        Dim iSize As Integer = 0
        For Each oItem In liParameterSet
            'Only add header elements
            If oItem.enumParameterType = EnumParameterType.Header Or oItem.enumParameterType = EnumParameterType.CRC_Header Then
                iSize += CInt(oItem.enumDataSize)
            End If
        Next
        Return iSize
    End Function

    ''' <summary>
    ''' Returns True as soon as any entry up to vVersion is marked write-protected; an empty list or
    ''' a list with only newer protected entries gives False.
    ''' </summary>
    Public Function isWriteProtectionNeeded(vVersion As Version) As Boolean
        For Each oItem In liParameterSet
            If oItem.vVersion <= vVersion Then
                If oItem.enumWriteProtection = EnumWriteProtection.Yes Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds combo-box entries from the product variant register for motor products, with the
    ''' register's names and numeric variant codes kept in register order.
    ''' </summary>
    Public Shared Function generateenInternalProductVariant() As LOGICdriveParameter.sComboBoxElement()
        Dim oProductVariantList As List(Of Communication.clsProductVariant.SProductVariant) = Communication.clsProductVariant.GetProductVariantRegister(Communication.enInternalProductType.Motor)
        ' Arrays declared with an upper bound of Count - 1 have exactly Count slots, so an empty
        ' register gives empty arrays and an empty result.
        Dim iValues(oProductVariantList.Count - 1) As Integer
        Dim sNames(oProductVariantList.Count - 1) As String
        For i As Integer = 0 To oProductVariantList.Count - 1
            iValues(i) = CInt(oProductVariantList(i).ProductVariant)
            sNames(i) = oProductVariantList(i).Name
        Next

        Return generateForAllEnumLists(sNames, iValues)
    End Function

    ''' <summary>
    ''' Offers only the three motor product types listed here, not every member of the enum; names
    ''' come from the enum so they match its member names.
    ''' </summary>
    Public Shared Function generateenInternalProductType() As LOGICdriveParameter.sComboBoxElement()
        Dim liProductVariant As List(Of Communication.enInternalProductType) = New List(Of Communication.enInternalProductType) From {Communication.enInternalProductType.Motor, Communication.enInternalProductType.BLDCMotor, Communication.enInternalProductType.IPM_Motor}
        Dim iValues(liProductVariant.Count - 1) As Integer
        Dim sNames(liProductVariant.Count - 1) As String
        For i As Integer = 0 To liProductVariant.Count - 1
            iValues(i) = CInt(liProductVariant.Item(i))
            sNames(i) = System.Enum.GetName(GetType(Communication.enInternalProductType), liProductVariant.Item(i))
        Next
        Return generateForAllEnumLists(sNames, iValues)
    End Function

    Public Shared Function generateEnumFWPlatformType() As LOGICdriveParameter.sComboBoxElement()
        ' Enum.GetNames and Enum.GetValues return members in the same order, which lets
        ' generateForAllEnumLists pair them by position.
        Dim aValueArray As Array = [Enum].GetValues(GetType(Communication.Communication.EnumFWPlatformType))
        Dim aNameArray As String() = [Enum].GetNames(GetType(Communication.Communication.EnumFWPlatformType))


        Return generateForAllEnumLists(aNameArray, aValueArray)
    End Function


    Public Shared Function generateEnumProductLineList() As LOGICdriveParameter.sComboBoxElement()
        Dim aNameArray() As String = [Enum].GetNames(GetType(Communication.Communication.EnumProductLine))
        Dim aValueArray As Array = [Enum].GetValues(GetType(Communication.Communication.EnumProductLine))

        Return generateForAllEnumLists(aNameArray, aValueArray)
    End Function


    ''' <summary>
    ''' Walks the values and takes the name at the same position, so aNameArray must be at least as
    ''' long as aValueArray or indexing fails. Each value is converted with CInt, so values outside
    ''' the Integer range throw.
    ''' </summary>
    Public Shared Function generateForAllEnumLists(aNameArray As String(), aValueArray As Array) As LOGICdriveParameter.sComboBoxElement()

        Dim iNameArrayIndex As Integer = 0
        Dim liComboBoxElementList As New List(Of LOGICdriveParameter.sComboBoxElement)

        For Each i In aValueArray
            Dim iVal As Integer = CInt(i)
            ' The flag is True only for the element whose value is 0.
            liComboBoxElementList.Add(New LOGICdriveParameter.sComboBoxElement(aNameArray(iNameArrayIndex), iVal, iVal = 0))
            iNameArrayIndex += 1
        Next

        Return liComboBoxElementList.ToArray()
    End Function


    ''' <summary>
    ''' One parameter or one group of parameters in the definition; the two constructors fill
    ''' different subsets of the fields.
    ''' </summary>
    Public Structure sParameterSet
        Dim sTextEnglish As String 'Text Englisch
        Dim sTextGerman As String 'Text Deutsch
        Dim sUnit As String 'Einheit
        Dim eType As EnhancedTextbox.enInputDataType 'Eingabetype z.B. REAL
        Dim iDefaultValue As Long 'Defaultwert
        Dim iMin As Long 'Minimalwert
        Dim iMax As Long 'Maximalwert
        Dim enEligibility As EnumUserRights 'Berechtigung
        Dim enumDataSize As EnumDataSize 'Größe der Variable
        'datasize = 1 -> 1Byte -> CHAR
        'datasize = 2 -> 2Byte -> INT
        'datasize = 4 -> 4Byte -> LONG
        Dim enumParameterType As EnumParameterType 'Type [Parameter=-1, Header=1, CRC_Header=2]
        Dim enumVerify As EnumVerify
        Dim enumWriteProtection As EnumWriteProtection
        Dim iVerifyID As Integer
        Dim vVersion As Version
        Dim aShowComboBox As LOGICdriveParameter.sComboBoxElement() 'Contains the combobox elemnts
        Dim bShowComboBox As Boolean
        Dim iParameterID As Integer
        Dim iHardwareID As Integer
        ''' <summary>
        ''' Set only by the group constructor; since List is a reference type, copies of this
        ''' structure share the same child list.
        ''' </summary>
        Dim liParameterChildren As List(Of sParameterSet)
        Dim iGroupID As Integer
        Dim iBitSignificance As Integer
        Dim sConvertFunction As ParameterSetFactoryUnkownOffice.sCalcValue
        Dim sDependentFunction As ParameterSetFactoryUnkownOffice.sDependentFunction
        Dim enGroupType As enumGroupType
        ''' <summary>
        ''' Constructor for a single parameter; group-only fields stay at their defaults, so
        ''' enGroupType is 0 and liParameterChildren is Nothing.
        ''' </summary>
        Sub New(sTextEnglish As String, sTextGerman As String, sUnit As String, eType As EnhancedTextbox.enInputDataType, iDefaultValue As Long, iMin As Long, iMax As Long,
                enEligibility As EnumUserRights, enumDataSize As EnumDataSize, enumParameterType As EnumParameterType, enumVerify As EnumVerify,
                enumWriteProtection As EnumWriteProtection, iVerifyID As Integer, vVersion As Version, iHardwareID As Integer, Optional aShowComboBox As LOGICdriveParameter.sComboBoxElement() = Nothing,
                Optional bShowComboBox As Boolean = False, Optional iBitSignificance As Integer = -1,
                Optional fConvertFunction As ParameterSetFactoryUnkownOffice.sCalcValue = Nothing, Optional sDependentFunction As ParameterSetFactoryUnkownOffice.sDependentFunction = Nothing)
            Me.sTextEnglish = sTextEnglish
            Me.sTextGerman = sTextGerman
            Me.sUnit = sUnit
            Me.eType = eType
            Me.iDefaultValue = iDefaultValue
            Me.iMin = iMin
            Me.iMax = iMax
            Me.enEligibility = enEligibility
            Me.enumDataSize = enumDataSize
            Me.enumParameterType = enumParameterType
            Me.enumVerify = enumVerify
            Me.enumWriteProtection = enumWriteProtection
            Me.iVerifyID = iVerifyID
            Me.vVersion = vVersion
            Me.iHardwareID = iHardwareID
            Me.aShowComboBox = aShowComboBox
            Me.bShowComboBox = bShowComboBox
            Me.iBitSignificance = iBitSignificance
            sConvertFunction = fConvertFunction
            Me.sDependentFunction = sDependentFunction

            ' -1 marks the record as a single parameter rather than a group.
            Me.iGroupID = -1
        End Sub
        ''' <summary>
        ''' Constructor for a group whose value is built from its children; write protection
        ''' defaults to No.
        ''' </summary>
        Sub New(iGroupID As Integer, liParameterChildren As List(Of sParameterSet), iDefaultValue As Long, iVerifyID As Integer,
                iHardwareID As Integer, enumDataSize As EnumDataSize, vVersion As Version, enGroupType As enumGroupType, enVerify As EnumVerify, Optional enumWriteProdection As EnumWriteProtection = EnumWriteProtection.No)

            Me.liParameterChildren = liParameterChildren
            Me.iGroupID = iGroupID
            Me.iDefaultValue = iDefaultValue
            Me.iVerifyID = iVerifyID
            Me.iHardwareID = iHardwareID
            Me.enumDataSize = enumDataSize
            Me.vVersion = vVersion
            Me.enGroupType = enGroupType
            Me.enumWriteProtection = enumWriteProdection
            Me.enumVerify = enVerify

            ' A group has no text or unit of its own, so it gets fixed input settings: hex entry,
            ' read and write rights, the full Long range and the plain parameter type.
            eType = EnhancedTextbox.enInputDataType.Hex
            enEligibility = EnumUserRights.ReadAndWrite
            iMin = Long.MinValue
            iMax = Long.MaxValue
            enumParameterType = EnumParameterType.Parameter
            sDependentFunction = Nothing
        End Sub
    End Structure
    ''' <summary>
    ''' Starts at 1, so the value 0 that single-parameter records keep matches neither member.
    ''' </summary>
    Public Enum enumGroupType
        CheckBox = 1 'Checkbox
        ComboBox = 2 'ComboBox
    End Enum


    ''' <summary>
    ''' Delegate types with the usual sender and EventArgs handler signature.
    ''' </summary>
    Public Delegate Sub sDownload(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub sUpload(ByVal sender As Object, ByVal e As EventArgs)
End Class
End Namespace
