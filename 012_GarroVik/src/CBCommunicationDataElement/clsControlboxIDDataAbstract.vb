Imports Garrovik.Communication.CBCommunicationDataElement
Imports Garrovik.Communication

Namespace CBCommunicationDataElement
    ''' <summary>
    ''' Base for ID data catalogs. Subclasses fill dicControlboxIDDataElement with one template
    ''' element per supported enCBIDData value.
    ''' </summary>
    Public MustInherit Class clsControlboxIDDataAbstract
        Protected dicControlboxIDDataElement As Generic.Dictionary(Of enCBIDData, clsControlboxIDDataElement)

        Public Const C_IU_CHARACTERISTIC_SIZE As Integer = 16
        Public Const C_INTERNAL_PRODUCT_INFO_SIZE As Integer = 8
        Public Const C_HW_CALIB_DATA_SIZE As Integer = 56
        ''' <summary>
        ''' The six calibration part lengths add up to C_HW_CALIB_DATA_SIZE: 20 + 5 + 10 + 2 + 2 +
        ''' 17 = 56. Keep them in step when changing one.
        ''' </summary>
        Public Const C_HW_CALIBDATA_SHUNTVALUES_LENGTH As Integer = 20
        Public Const C_HW_CALIBDATA_SMPSVALUES_LENGTH As Integer = 5
        Public Const C_HW_CALIBDATA_OVERTEMPVALUES_LENGTH As Integer = 10
        Public Const C_HW_CALIBDATA_ES2PULLUPRESVALUES_LENGTH As Integer = 2
        Public Const C_HW_CALIBDATA_FLYBACKVALUES_LENGTH As Integer = 2
        Public Const C_HW_CALIBDATA_PADDINGBYTES_LENGTH As Integer = 17
        Public Const C_INTERNAL_PRODUCT_TYPE_SIZE As Integer = 2
        Public Const C_SHORT_VERSION_SIZE As Integer = 2
        Public Const C_LONG_VERSION_SIZE As Integer = 4
        Public Const C_DISPLAYED_PRODUCT_NAME_SIZE As Integer = 30
        Public Const C_BRANDING_SIZE As Integer = 2
        Public Const C_PARAMETERIZATIONINFO_USERPC_SIZE As Integer = 36
        Public Const C_PARAMETERIZATIONINFO_DATETIME_SIZE As Integer = 16

        Protected Sub New()

        End Sub

        ''' <summary>
        ''' gets the hashtable with the Controlbox ID tokens based on the enCBIDData enumerable
        ''' </summary>
        ''' <returns>Returns a hashtable with the Controlbox ID data (enum value; data structure)</returns>
        Public Function getControlboxIDDataElementHT() As Generic.Dictionary(Of enCBIDData, clsControlboxIDDataElement)
            ' If the catalog is not built yet, a new empty dictionary is returned instead of
            ' Nothing. It is not stored, so adding to it changes nothing here.
            If Not dicControlboxIDDataElement Is Nothing Then
                Return dicControlboxIDDataElement
            End If

            Return New Generic.Dictionary(Of enCBIDData, clsControlboxIDDataElement)
        End Function

        ''' <summary>
        ''' gets the ControlboxIDDataElement instance based on the given ControlboxID ID 
        ''' </summary>
        ''' <param name="oCBID">ControlboxID ID</param>
        ''' <returns>Returns a ControlboxIDDataElement instance or nothing if the ControlboxID ID is unknown</returns>
        Public Function getControlboxIDDataElement(ByVal oCBID As enCBIDData) As clsControlboxIDDataElement
            ' Returns a clone so that callers can set RawData without touching the catalog
            ' template. The clone is a MemberwiseClone, so reference members are shared with the
            ' template.
            If Me.dicControlboxIDDataElement.ContainsKey(oCBID) Then
                Return CType(Me.dicControlboxIDDataElement(oCBID).Clone(), clsControlboxIDDataElement)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' gets the ControlboxIDs ID based on a given ControlboxIDs enumerable value
        ''' </summary>
        ''' <param name="oCBID">ControlboxID enumerable value defined in enCBIDData</param>
        ''' <returns>Returns the ControlboxID ID based on the enCBIDData enumerable definition</returns>
        Public Function getAddress(ByVal oCBID As enCBIDData) As Integer
            ' The enum value itself is the address. For example, a member declared as 5 yields 5.
            Return CInt(oCBID)
        End Function

        ''' <summary>
        ''' gets the defined length of a given ControlboxID enum value
        ''' </summary>
        ''' <param name="oCBID">given ControlboxID enum value</param>
        ''' <param name="bDynamicLength">indicator of the length is dynamic (default = false)</param>
        ''' <returns>the defined length of a given ControlboxID enum value</returns>
        Public Function getLength(ByVal oCBID As enCBIDData, Optional ByRef bDynamicLength As Boolean = False) As Integer
            Dim intCharLen As Integer = 0
            ' If the enum field carries DynamicLengthFieldsAttribute, its minimum length is
            ' returned instead of the catalog length. An id that is not a named enum
            ' member gives no field here and throws.
            Dim aDynamicLengthAttributes As Object() = GetType(enCBIDData).GetField(oCBID.ToString).GetCustomAttributes(GetType(ControlBox.DynamicLengthFieldsAttribute), False)
            intCharLen = aDynamicLengthAttributes.Length
            bDynamicLength = (intCharLen > 0)

            If bDynamicLength = True Then
                Return CType(aDynamicLengthAttributes(0), ControlBox.DynamicLengthFieldsAttribute).MinLength
            End If

            ' A non-dynamic id that is missing from the catalog throws KeyNotFoundException.
            ' getControlboxIDDataElement returns Nothing in that case.
            Return Me.dicControlboxIDDataElement(oCBID).Length
        End Function

        ''' <summary>
        ''' gets the expected result length for a given ControlboxID
        ''' </summary>
        ''' <param name="oCBID">requested ControlboxID</param>
        ''' <returns>Integer ControlboxID length of expected result text</returns>
        Public Function getResultCodeLengthOfControlboxID(ByVal oCBID As enCBIDData) As Integer
            Return getLength(oCBID)
        End Function

        ''' <summary>
        ''' creates a byte array defined by a given length
        ''' </summary>
        ''' <param name="intLength">length for the returned byte array</param>
        ''' <returns>byte array with an upper bound of intLength - 1</returns>
        Public Function createByteArrayForControlboxID(ByVal intLength As Integer) As Byte()
            ' A length of 0 gives an empty array.
            ReDim createByteArrayForControlboxID(intLength - 1)
            Return createByteArrayForControlboxID
        End Function

        ''' <summary>
        ''' creates a byte array defined by the ControlboxID length
        ''' </summary>
        ''' <param name="oCBID">enCBIDData requested enum value</param>
        ''' <returns>byte array with an upper bound of ControlboxID length - 1</returns>
        Public Function createByteArrayForControlboxID(ByVal oCBID As enCBIDData) As Byte()
            ' The size comes from getLength, so dynamic ids get the attribute count as their
            ' length.
            ReDim createByteArrayForControlboxID(getLength(oCBID) - 1)
            Return createByteArrayForControlboxID
        End Function

        ''' <summary>
        ''' get the IsReadOnly for the given ControlboxID
        ''' </summary>
        ''' <param name="oCBID">enCBIDData requested enum value</param>
        ''' <returns>True if the ControlboxID is read only otherwire false</returns>
        Public Function getIsReadOnly(ByVal oCBID As enCBIDData) As Boolean
            ' Throws KeyNotFoundException for ids that are not in the catalog.
            Return Me.dicControlboxIDDataElement(oCBID).IsReadOnly
        End Function

        ''' <summary>
        ''' gets the value replace delegate of the given ControlboxID
        ''' </summary>
        ''' <param name="oCBID">enCBIDData requested enum value</param>
        ''' <returns>The value replace delegate of the ControlboxID</returns>
        Public Function getValueReplaceDelegate(ByVal oCBID As enCBIDData) As IDataElement.delegateValueReplace
            ' Throws KeyNotFoundException for ids that are not in the catalog.
            Return Me.dicControlboxIDDataElement(oCBID).ValueReplaceDelegate
        End Function

        ''' <summary>
        ''' imports the cb id data and value into human readable format
        ''' </summary>
        ''' <param name="dicControlboxID">The current raw data dictionary</param>
        ''' <returns>Generic list with all available Controlbox ID's</returns>
        Public Shared Function parseCBIDData(ByVal dicControlboxID As Generic.Dictionary(Of enCBIDData, Byte()), ByVal oControlBoxIDData As clsControlboxIDDataAbstract, _
                                       ByVal bIgnoreSecurity As Boolean, _
                                       ByVal bIsLDMemberLoggedOn As Boolean) As Generic.List(Of IDataElement)
            ' An element is included only if it is in the catalog, passes the visibility rule, and
            ' has non-Nothing raw data in dicControlboxID. Empty input gives an empty list.
            Dim oControlBoxIDDataElement As clsControlboxIDDataElement = Nothing
            Dim lstDataElements As New Generic.List(Of IDataElement)
            Dim pCBIDEnum As enCBIDData

            ' Enum.GetValues returns the values sorted by value, so the result list follows that
            ' order rather than the order of the raw dictionary.
            For Each pCBIDEnum In [Enum].GetValues(GetType(enCBIDData))
                ' Each element is a fresh clone, so the RawData assigned below never reaches the
                ' shared template.
                oControlBoxIDDataElement = oControlBoxIDData.getControlboxIDDataElement(pCBIDEnum)
                If Not oControlBoxIDDataElement Is Nothing Then
                    'dataelement is supported
                    If bIgnoreSecurity Or bIsLDMemberLoggedOn Or (bIsLDMemberLoggedOn = False And oControlBoxIDDataElement.IsVisibleByCustomer = True) Then
                        'get the value (raw format)
                        If dicControlboxID.ContainsKey(pCBIDEnum) Then
                            'parse value into human readable format
                            oControlBoxIDDataElement.RawData = dicControlboxID.Item(pCBIDEnum)

                            If Not oControlBoxIDDataElement.RawData Is Nothing Then
                                lstDataElements.Add(oControlBoxIDDataElement)
                            End If
                        End If
                    End If
                End If
            Next

            Return lstDataElements
        End Function

    End Class
End Namespace
