' Describes a device's parameter layout as a list of sParameterSet entries and derives sizes and
' flags from that list. Each entry holds display texts, input type, default and range, data size,
' verification and write-protection settings, and the version from which the entry exists. A
' second constructor wraps child entries into one CheckBox or ComboBox package.
' generateParameterSize and isWriteProtectionNeeded look only at entries whose version is at or
' below the requested one, while generateHeadSize counts header and CRC header entries whatever
' their version. The shared generate functions turn name and value pairs, taken from the
' product-variant register or from enums, into combo box element arrays through
' generateForAllEnumLists.
Imports GarroVik.Communication
Imports GarroVik.Communication.Communication


Namespace ObjectData
    Public MustInherit Class MotherParameterSet
        ''' <summary>
        ''' One row of the layout, either a single value or a group of child rows. Fields the chosen
        ''' constructor does not set keep their structure defaults: Nothing for strings, arrays,
        ''' lists, delegates-like members and the version, and 0 for numbers and enums.
        ''' </summary>
        Public Structure sParameterSet
            Public sTextEnglish As String
            Public sTextGerman As String
            Public sUnit As String
            Public eType As GarroVik.UserControls.EnhancedTextbox.enInputDataType
            Public iDefaultValue As Long
            Public iMin As Long
            Public iMax As Long
            Public enEligibility As EnumUserRights
            Public enumDataSize As EnumDataSize
            Public enumParameterType As EnumParameterType
            Public enumVerify As EnumVerify
            Public enumWriteProtection As EnumWriteProtection
            Public iVerifyID As Integer
            ''' <summary>
            ''' The version from which this entry exists; the size and write-protection methods
            ''' compare it with the requested version using the System.Version operators.
            ''' </summary>
            Public vVersion As Version
            Public aShowComboBox As LOGICdriveParameter.sComboBoxElement()
            Public bShowComboBox As Boolean
            Public iParameterID As Integer
            Public iHardwareID As Integer
            ''' <summary>
            ''' Only the group constructor fills this list; entries from the single-value
            ''' constructor leave it Nothing.
            ''' </summary>
            Public liParameterChildren As List(Of MotherParameterSet.sParameterSet)
            Public iGroupID As Integer
            Public iBitSignificance As Integer
            Public sConvertFunction As ParameterSetFactoryUnkownOffice.sCalcValue
            Public sDependentFunction As ParameterSetFactoryUnkownOffice.sDependentFunction
            Public enGroupType As MotherParameterSet.enumGroupType

            ''' <summary>
            ''' Normal constructor for the sParameterSet. Only valid more or less for ComboBoxes and CheckBoxes
            ''' </summary>
            ''' <param name="sTextEnglish"></param>
            ''' <param name="sTextGerman"></param>
            ''' <param name="eType"></param>
            ''' <param name="iDefaultValue"></param>
            ''' <param name="iMin"></param>
            ''' <param name="iMax"></param>
            ''' <param name="enEligibility"></param>
            ''' <param name="enumDataSize"></param>
            ''' <param name="enumParameterType"></param>
            ''' <param name="enumVerify"></param>
            ''' <param name="iVerifyID"></param>
            ''' <param name="vVersion"></param>
            Public Sub New(sTextEnglish As String, sTextGerman As String, sUnit As String, eType As GarroVik.UserControls.EnhancedTextbox.enInputDataType, iDefaultValue As Long, iMin As Long, iMax As Long, enEligibility As EnumUserRights, enumDataSize As EnumDataSize, enumParameterType As EnumParameterType, enumVerify As EnumVerify, enumWriteProtection As EnumWriteProtection, iVerifyID As Integer, vVersion As Version, Optional iHardwareID As Integer = -1, Optional aShowComboBox As LOGICdriveParameter.sComboBoxElement() = Nothing, Optional bShowComboBox As Boolean = False, Optional iBitSignificance As Integer = -1, Optional fConvertFunction As ParameterSetFactoryUnkownOffice.sCalcValue = Nothing, Optional sDependentFunction As ParameterSetFactoryUnkownOffice.sDependentFunction = Nothing)
                ' Single-value constructor: copies each argument into the field of the same
                ' meaning, with fConvertFunction stored in sConvertFunction. liParameterChildren
                ' stays Nothing and enGroupType stays 0, which names neither member of
                ' enumGroupType.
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
                ' Optional arguments default to -1 here, while a group entry never assigns
                ' iBitSignificance or iHardwareID defaults, so its iBitSignificance is 0 rather
                ' than -1.
                Me.iBitSignificance = iBitSignificance
                Me.sConvertFunction = fConvertFunction
                Me.sDependentFunction = sDependentFunction
                ' Every entry built by this constructor gets iGroupID -1; only the group
                ' constructor stores a caller-given group ID.
                Me.iGroupID = -1
            End Sub

            ''' <summary>
            ''' Group constructor: the group's own data size, default and verify ID are passed
            ''' separately from the children. Texts, unit, combo box data and convert function are
            ''' never set here and stay Nothing.
            ''' </summary>
            Public Sub New(iGroupID As Integer, liParameterChildren As List(Of MotherParameterSet.sParameterSet), iDefaultValue As Long, iVerifyID As Integer, iHardwareID As Integer, enumDataSize As EnumDataSize, vVersion As Version, enGroupType As MotherParameterSet.enumGroupType, enVerify As EnumVerify, Optional enumWriteProdection As EnumWriteProtection = EnumWriteProtection.No)
                ' Stores the caller's list reference itself, so later additions to that list also
                ' appear in this group.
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

                'The Parameterpackage has always a datatype = 5
                Me.eType = GarroVik.UserControls.EnhancedTextbox.enInputDataType.ParameterPackage
                Me.enEligibility = EnumUserRights.ReadAndWrite
                ' Gives the package the widest range a Long allows.
                Me.iMin = Long.MinValue
                Me.iMax = Long.MaxValue
                Me.enumParameterType = EnumParameterType.Parameter

                '-> Those parameters are not needed for the group -> for Parameter display sufficient
                Me.sDependentFunction = Nothing

            End Sub


        End Structure
        ''' <summary>
        ''' Values start at 1, so the 0 left in enGroupType by the single-value constructor matches
        ''' no member.
        ''' </summary>
        Public Enum enumGroupType
            CheckBox = 1
            [ComboBox] = 2
        End Enum

        Public Delegate Sub sDownload(sender As Object, e As EventArgs)
        Public Delegate Sub sUpload(sender As Object, e As EventArgs)


        ''' <summary>
        ''' ReadOnly only stops the field from being reassigned; the array elements stay writable,
        ''' and each instance builds its own arrays because these fields are not Shared.
        ''' </summary>
        Public ReadOnly C_LIST_DISPLAYED_MASTERSLAVE As LOGICdriveParameter.sComboBoxElement() =
                                            {New LOGICdriveParameter.sComboBoxElement("Master", 0, False),
                                             New LOGICdriveParameter.sComboBoxElement("Slave", 1, False)}

        Public ReadOnly C_LIST_DISPLAYED_ENCODER_TYPE As LOGICdriveParameter.sComboBoxElement() =
                                                            {New LOGICdriveParameter.sComboBoxElement("AMS", 0, False),
                                                             New LOGICdriveParameter.sComboBoxElement("NXP", 1, False)}

        ''' <summary>
        ''' Position and value differ here: the first element has value 1, and the "User defined"
        ''' element with value 0 is the only one built with True.
        ''' </summary>
        Public ReadOnly C_LIST_POWERCONVERTER_TYPE As LOGICdriveParameter.sComboBoxElement() =
            {New LOGICdriveParameter.sComboBoxElement("Intelligent PCD", 1, False),
             New LOGICdriveParameter.sComboBoxElement("User defined", 0, True)}

        ''' <summary>
        ''' Starts empty; on an empty list the size methods return 0 and isWriteProtectionNeeded
        ''' returns False.
        ''' </summary>
        Public liParameterSet As New List(Of sParameterSet)
        Public liVersion As New List(Of Version)

        ''' <summary>
        ''' Version parts cannot be negative, so this three-part 0.0.0 is at or below any requested
        ''' version that has a build part, and entries tagged with it always pass the version
        ''' filters for such requests.
        ''' </summary>
        Public Shared ReadOnly C_HEADER_VERSION As New Version("0.0.0")

        Public enType As System.Enum

        Public Sub New(enType As [Enum])
            Me.enType = enType
        End Sub

        ''' <summary>
        ''' Returns the total parameterSize
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function generateParameterSize(vVersion As Version) As Integer
            ' Example: entries with size values 2, 4 and 4 tagged 1.0.0, 1.1.0 and 2.0.0, asked
            ' for 1.1.0, give 2 + 4 = 6.
            Dim iReturn As Integer = 0
            For Each sTemp As sParameterSet In liParameterSet
                ' A two-part request such as 1.1 (build -1) ranks below 1.1.0, so it would leave
                ' out entries tagged 1.1.0.
                If sTemp.vVersion <= vVersion Then
                    ' Adds the numeric value of the size enum, so the total is in whatever unit
                    ' those enum values carry.
                    iReturn += sTemp.enumDataSize
                End If
            Next

            Return iReturn
        End Function

        ''' <summary>
        '''  Returns the total headSize(means all parameterhead are added, identified by the enumParameterType.Header and enumParameterType.CRC_Header)
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function generateHeadSize() As Integer
            Dim iReturn As Integer = 0

            For Each sTemp As sParameterSet In liParameterSet
                ' Header entries count regardless of their version, unlike in
                ' generateParameterSize.
                If sTemp.enumParameterType = EnumParameterType.Header Or
               sTemp.enumParameterType = EnumParameterType.CRC_Header Then

                    iReturn += sTemp.enumDataSize
                End If
            Next

            Return iReturn
        End Function

        ''' <summary>
        ''' Returns True at the first entry, within the version limit, that requires write
        ''' protection; list order does not change the result.
        ''' </summary>
        Public Function isWriteProtectionNeeded(vVersion As Version) As Boolean
            For Each sTemp As sParameterSet In liParameterSet
                If sTemp.vVersion <= vVersion Then
                    If sTemp.enumWriteProtection = EnumWriteProtection.Yes Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function


        Public Shared Function generateenInternalProductVariant() As LOGICdriveParameter.sComboBoxElement()
            Dim liNewListOfProductVariant As List(Of clsProductVariant.SProductVariant) =
                            Communication.clsProductVariant.GetProductVariantRegister(enInternalProductType.LOGICDRIVE)
            ' An empty register makes the bounds 0 To -1, which creates empty arrays, and an empty
            ' element array is returned.
            Dim iValues(0 To liNewListOfProductVariant.Count - 1) As Integer
            Dim sNames(0 To liNewListOfProductVariant.Count - 1) As String
            For i = 0 To liNewListOfProductVariant.Count - 1
                iValues(i) = CInt(liNewListOfProductVariant(i).ProductVariant)
                sNames(i) = liNewListOfProductVariant(i).Name
            Next

            Return generateForAllEnumLists(sNames, iValues)
        End Function

        Public Shared Function generateenInternalProductType() As LOGICdriveParameter.sComboBoxElement()
            Dim liNewListOfProductType As New List(Of enInternalProductType) _
                From {enInternalProductType.LOGICDRIVE, enInternalProductType.AF, enInternalProductType.BL}

            Dim iValues(0 To liNewListOfProductType.Count - 1) As Integer
            Dim sNames(0 To liNewListOfProductType.Count - 1) As String
            For i = 0 To liNewListOfProductType.Count - 1
                iValues(i) = CInt(liNewListOfProductType(i))
                sNames(i) = System.[Enum].GetName(GetType(enInternalProductType), liNewListOfProductType(i))
            Next

            Return generateForAllEnumLists(sNames, iValues)
        End Function

        Shared Function generateEnumFWPlatformType() As LOGICdriveParameter.sComboBoxElement()
            ' Enum.GetNames and Enum.GetValues list members in the same order, sorted by value, so
            ' pairing them by index matches each name with its own value.
            Dim sNames() As String = [Enum].GetNames(GetType(Global.GarroVik.FlashTool.DataTypes.EFWPlatformType))
            Dim iValues = [Enum].GetValues(GetType(Global.GarroVik.FlashTool.DataTypes.EFWPlatformType))

            Return generateForAllEnumLists(sNames, iValues)
        End Function

        Shared Function generateEnumProductLineList() As LOGICdriveParameter.sComboBoxElement()
            Dim sNames() As String = [Enum].GetNames(GetType(Global.GarroVik.FlashTool.DataTypes.EProductLine))
            Dim iValues = [Enum].GetValues(GetType(Global.GarroVik.FlashTool.DataTypes.EProductLine))

            Return generateForAllEnumLists(sNames, iValues)
        End Function

        ''' <summary>
        ''' Pairs names and values by position, so aNameArray must hold at least as many entries as
        ''' aValueArray. Each value is converted to Integer, and the third constructor argument is
        ''' True only for value 0; values {3, 0, 7} give flags False, True, False.
        ''' </summary>
        Shared Function generateForAllEnumLists(aNameArray() As String, aValueArray As Array) As LOGICdriveParameter.sComboBoxElement()
            Dim iCount = 0
            Dim tList As New List(Of LOGICdriveParameter.sComboBoxElement)
            For Each iValue As Integer In aValueArray
                tList.Add(New LOGICdriveParameter.sComboBoxElement(aNameArray(iCount), iValue,
                                                                   iValue = 0))
                iCount += 1
            Next

            Return tList.ToArray()

        End Function

    End Class

End Namespace
