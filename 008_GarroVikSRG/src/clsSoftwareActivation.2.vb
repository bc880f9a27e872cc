' Holds one application's licensing state (product, request and activation keys, customer key,
' product ID, activation flag and date) and routes key checks and hardware ID calculation through
' a private clsRegistration instance. showUserDialog drives the interactive flow: it shows either
' a registered-info dialog or an activation dialog that is handed this instance. On OK it copies
' customer and product IDs back from clsRegistration and sets SaveLicense. checkFinger compares a
' stored fingerprint string against values read from clsHWFingerprint, with a separate matching
' rule per license version. getLicenseSaveInfo serializes the current state, the local hardware ID
' and the fingerprint source into an XML string.
Imports System.Xml

Public Class clsSoftwareActivation
    ''' <summary>
    ''' One clsRegistration per instance; every key check, hardware ID and fingerprint source comes
    ''' from it, and showUserDialog reads CustomerIDHexString and ProductID from it after
    ''' activation.
    ''' </summary>
    Private oRegistration As New clsRegistration
    ''' <summary>
    ''' Both dialog fields are replaced with a new form on each showUserDialog call.
    ''' </summary>
    Private oSWActivationForm As ApplicationActivationDialog
    Private oSWRegisteredForm As ApplicationRegisteredAppDialog

    ''' <summary>
    ''' Returns clsCultureSettings.getInstance on every access, so language changes made here affect
    ''' whatever else reads that instance.
    ''' </summary>
    Private Shared ReadOnly Property CultureSettings As clsCultureSettings
        Get
            Return clsCultureSettings.getInstance
        End Get
    End Property

    Private _strProductKey As String = ""
    ''' <summary>
    ''' Default customer key; it is written out as-is by getLicenseSaveInfo unless showUserDialog or
    ''' a caller replaces it.
    ''' </summary>
    Private _strCustomerKey As String = "0000"
    Private _intProductID As enLDProducts = enLDProducts.ConfigToolPro
    Private _strRequestKey As String = ""
    Private _strActivationKey As String = ""
    Private _bActivated As Boolean = False
    Private _bSaveLicense As Boolean = False
    ''' <summary>
    ''' Defaults to the moment the object is constructed, not the moment of activation.
    ''' </summary>
    Private _dtActivationDate As Date = Now()

    ''' <summary>
    ''' Compared against string Length, so this is a count of characters; showUserDialog uses it to
    ''' decide which product key inputs are kept.
    ''' </summary>
    Friend Const PRODUCTKEYLENGTH As Integer = 12
    Friend Const ACTIVATIONKEYLENGTH As Integer = 8
    Friend Const REQUESTKEYLENGTH As Integer = 16

    Private _strActivationWebServiceURL As String = ""

    ''' <summary>
    ''' showUserDialog overwrites this value with its own argument, even when that argument is the
    ''' empty default.
    ''' </summary>
    Friend WriteOnly Property ActivationWebServiceURL As String
        Set(value As String)
            _strActivationWebServiceURL = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the current product and request key fields to clsRegistration and returns its integer
    ''' result unchanged.
    ''' </summary>
    Friend Function calcSoftwareRequestKey() As Integer
        Return (oRegistration.generateRequestActivationKey(_strProductKey, _strRequestKey))
    End Function
    Public Function checkProductKey(ByVal sProductKey As String, ByRef sCustomerID As String, ByRef sProductID As String) As Boolean
        Return (oRegistration.checkProductKey(sProductKey, sCustomerID, sProductID))
    End Function

    ''' <summary>
    ''' Zero from clsRegistration means a valid key; any other code clears IsActivated, so a failed
    ''' check revokes an earlier activated state. For example, a result of 3 sets IsActivated to
    ''' False and 3 is returned.
    ''' </summary>
    Friend Function checkSoftwareActivationKey() As Integer
        Dim iReturn As Integer
        iReturn = oRegistration.checkActivationKey(_strRequestKey, _strActivationKey)

        If (iReturn = 0) Then _bActivated = True Else _bActivated = False

        Return iReturn
    End Function

    ''' <summary>
    ''' Member values equal the version numbers, so CInt(Version_7) is 7 in the saved XML and
    ''' matches the iVersion values checkFinger tests.
    ''' </summary>
    Public Enum enLicenseFileVersionEnum As Integer
        NotSupported = 0
        Version_1 = 1
        Version_2 = 2
        Version_3 = 3
        Version_4 = 4
        Version_5 = 5
        Version_6 = 6
        Version_7 = 7
    End Enum

    ''' <summary>
    ''' Version this class writes into getLicenseSaveInfo and uses in LocalHardwareID to choose the
    ''' hardware ID formula.
    ''' </summary>
    Private intSupportedLicenseVersion As enLicenseFileVersionEnum = enLicenseFileVersionEnum.Version_7
    ''' <summary>
    ''' Version read from a license file, set through FileLicenseVersion; it starts at NotSupported.
    ''' </summary>
    Private intLicenseFileLicenseVersion As enLicenseFileVersionEnum = enLicenseFileVersionEnum.NotSupported
    ''' <summary>
    ''' Leaves every key at its empty or default value and the instance not activated.
    ''' </summary>
    Public Sub New()
        _bActivated = False
    End Sub
    Public Sub New(ByVal bAlreadyActivated As Boolean, ByVal strProductKey As String)
        _bActivated = bAlreadyActivated
        _strRequestKey = strProductKey
    End Sub
    ''' <summary>
    ''' Restores the activation flag together with both keys without showing any dialog.
    ''' </summary>
    Public Sub New(ByVal bAlreadyActivated As Boolean, ByVal strProductKey As String, ByVal strRequestKey As String)
        _bActivated = bAlreadyActivated
        _strProductKey = strProductKey
        _strRequestKey = strRequestKey
    End Sub
    Public Function showUserDialog(Optional ByVal oDisplayLanguage As clsCultureSettings.enLanguage = clsCultureSettings.enLanguage.ENGLISH, _
                                   Optional ByVal strLastProductKeyInput As String = "", _
                                   Optional ByVal strActivationWebServiceURL As String = "", Optional ByVal strRegisteredUser As String = "", Optional lstAllowedProducts As List(Of enLDProducts) = Nothing, Optional ByVal bOverrideLicensensingDialog As Boolean = False) As Boolean
        ' The language is set before any dialog is built or any label string is looked up.
        CultureSettings.setLanguage(oDisplayLanguage)
        _strActivationWebServiceURL = strActivationWebServiceURL

        ' An activated instance only gets the informational dialog and returns True;
        ' bOverrideLicensensingDialog forces the activation flow even when already activated.
        If (Me.IsActivated = True And bOverrideLicensensingDialog = False) Then
            oSWRegisteredForm = New ApplicationRegisteredAppDialog
            oSWRegisteredForm.tbProductKey.Text = _strProductKey
            ' strRegisteredUser must not be Nothing here, because Trim is called on it; an empty
            ' or whitespace-only name leaves the alert label hidden.
            If strRegisteredUser.Trim <> "" Then
                ' Looks up the localized label by key, passing the English text as the second
                ' argument, and then appends the user name.
                oSWRegisteredForm.lblAlert.Text = CultureSettings.getRMAStringSafe("RegisteredToString", "Registered to:") & " " & strRegisteredUser
                oSWRegisteredForm.lblAlert.Visible = True
            End If

            oSWRegisteredForm.ShowDialog()
            Return True
        Else
            ' A list with at least one product selects the list overload; a Nothing or empty list
            ' falls back to the ApplicationProductKeyDialog mode.
            If Not lstAllowedProducts Is Nothing AndAlso lstAllowedProducts.Count > 0 Then
                oSWActivationForm = New ApplicationActivationDialog(lstAllowedProducts, Me, _strActivationWebServiceURL)
            Else
                oSWActivationForm = New ApplicationActivationDialog(enActivationFormFunction.ApplicationProductKeyDialog, Me, _strActivationWebServiceURL)
            End If

            ' Only a previous input of exactly 12 characters is prefilled; an 11-character string
            ' is ignored and the field stays blank.
            If strLastProductKeyInput.Length = PRODUCTKEYLENGTH Then
                oSWActivationForm.tbKey1.Text = strLastProductKeyInput
            End If

            ' Only an OK result counts as success; any other result, such as Cancel, goes to the
            ' failure branch.
            If oSWActivationForm.ShowDialog() = DialogResult.OK Then
                oSWRegisteredForm = New ApplicationRegisteredAppDialog
                oSWRegisteredForm.tbProductKey.Text = _strProductKey
                oSWRegisteredForm.showRestartAlert()
                oSWRegisteredForm.ShowDialog()
                ' IDs are copied after the registered dialog closes, and SaveLicense becomes True
                ' only on this path within the method.
                Me.CustomerKey = oRegistration.CustomerIDHexString
                Me.ProductID = oRegistration.ProductID
                Me.SaveLicense = True
                Return (True)
            Else
                ' On failure, a fully typed 12-character key is still kept in _strProductKey even
                ' though activation did not succeed; shorter entries leave the previous key in
                ' place.
                If oSWActivationForm.ProductKey.Length = PRODUCTKEYLENGTH Then
                    _strProductKey = oSWActivationForm.ProductKey
                End If

                Return (False)
            End If
        End If
    End Function

    Public Property ActivationDate As Date
        Get
            Return (_dtActivationDate)
        End Get
        Set(value As Date)
            _dtActivationDate = value
        End Set
    End Property
    ''' <summary>
    ''' The setter changes the flag directly, without running any key check.
    ''' </summary>
    Public Property IsActivated As Boolean
        Get
            Return (_bActivated)
        End Get
        Set(value As Boolean)
            _bActivated = value
        End Set
    End Property
    Public Property ProductKey As String
        Get
            Return _strProductKey
        End Get
        Set(value As String)
            _strProductKey = value
        End Set
    End Property
    Public Property RequestKey As String
        Get
            Return _strRequestKey
        End Get
        Set(value As String)
            _strRequestKey = value
        End Set
    End Property
    Public Property ActivationKey As String
        Get
            Return _strActivationKey
        End Get
        Set(value As String)
            _strActivationKey = value
        End Set
    End Property
    Public ReadOnly Property SupportedLicenseVersion As enLicenseFileVersionEnum
        Get
            Return (intSupportedLicenseVersion)
        End Get
    End Property

    Public Property FileLicenseVersion As enLicenseFileVersionEnum
        Get
            Return (intLicenseFileLicenseVersion)
        End Get
        Set(value As enLicenseFileVersionEnum)
            intLicenseFileLicenseVersion = value
        End Set
    End Property

    Public Property SaveLicense As Boolean
        Get
            Return _bSaveLicense
        End Get
        Set(value As Boolean)
            _bSaveLicense = value
        End Set
    End Property

    Public Property CustomerKey As String
        Get
            Return _strCustomerKey
        End Get
        Set(value As String)
            _strCustomerKey = value
        End Set
    End Property
    ''' <summary>
    ''' ProductID and ProductIDEn share _intProductID. The Integer setter stores any value without a
    ''' range check, so 5 is kept even though no enLDProducts member has that value.
    ''' </summary>
    Public Property ProductID As Integer
        Get
            Return _intProductID
        End Get
        Set(value As Integer)
            _intProductID = value
        End Set
    End Property
    Public Property ProductIDEn As enLDProducts
        Get
            Return _intProductID
        End Get
        Set(value As enLDProducts)
            _intProductID = value
        End Set
    End Property

    ''' <summary>
    ''' Any exception from clsRegistration becomes an empty string, so getLicenseSaveInfo then
    ''' writes an empty Finger element instead of failing.
    ''' </summary>
    Private ReadOnly Property FingerSrc As String
        Get
            Try
                Return (oRegistration.FingerSRC)
            Catch e As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Re-calculates the locally computed finger print and checks whether it complies with the supplied finger print
    ''' </summary>
    ''' <param name="iVersion">The version number</param>
    ''' <param name="sFinger">The fingerprint that needs to validated</param>
    ''' <returns>True if validated, else false</returns>
    Public Function checkFinger(ByVal iVersion As Integer, ByVal sFinger As String) As Boolean
        ' Starts False, so versions other than 5, 6 and 7 and any exception raised while reading
        ' hardware values all return False.
        Dim bState As Boolean = False
        Try
            If (iVersion = 7) Then
                Dim iCount As Integer = 0
                Dim localFingerList As List(Of String) = Nothing
                Dim fingerArr As String() = Nothing

                ' Uppercases the input and splits it on "#!#", dropping empty pieces, so
                ' "a#!##!#b" yields two entries, "A" and "B".
                fingerArr = sFinger.ToUpper().Split(New String() {"#!#"}, StringSplitOptions.RemoveEmptyEntries)

                ' With five or more entries the comparison is positional: entries 0 to 4 are
                ' matched in order against getBaseSer, getBiosSer, getOSID, getMachineGUID and
                ' getUUID, and any entries after the fifth are ignored.
                If fingerArr IsNot Nothing AndAlso fingerArr.Length >= 5 Then 'again, the chosen fingerprint with something >= is hideous, but we're not designing a secure solution.
                    If fingerArr(0).ToUpper = clsHWFingerprint.getBaseSer.ToUpper Then iCount += 1
                    If fingerArr(1).ToUpper = clsHWFingerprint.getBiosSer.ToUpper Then iCount += 1
                    If fingerArr(2).ToUpper = clsHWFingerprint.getOSID.ToUpper Then iCount += 1
                    If fingerArr(3).ToUpper = clsHWFingerprint.getMachineGUID.ToUpper Then iCount += 1
                    If fingerArr(4).ToUpper = clsHWFingerprint.getUUID.ToUpper Then iCount += 1
                Else
                    ' With fewer than five entries, order no longer matters and each local value
                    ' only has to appear somewhere in the list. Both sides are uppercased, so the
                    ' case-sensitive Contains still matches regardless of case.
                    localFingerList = New List(Of String)(fingerArr)
                    If localFingerList.Contains(clsHWFingerprint.getBaseSer.ToUpper()) Then iCount += 1
                    If localFingerList.Contains(clsHWFingerprint.getBiosSer.ToUpper()) Then iCount += 1
                    If localFingerList.Contains(clsHWFingerprint.getOSID.ToUpper()) Then iCount += 1
                    If localFingerList.Contains(clsHWFingerprint.getMachineGUID.ToUpper()) Then iCount += 1
                    If localFingerList.Contains(clsHWFingerprint.getUUID.ToUpper()) Then iCount += 1
                End If

                ' Three of five values must match. For example, matches at positions 0, 2 and 4
                ' give 3 and return True, while two matches return False.
                bState = iCount >= 3
            ElseIf (iVersion = 6) Then
                Dim iCount As Integer = 0
                Dim lstFingers As List(Of String)
                Dim sFingersArr() As String = sFinger.ToUpper().Split(New String() {"#!#"}, StringSplitOptions.RemoveEmptyEntries)
                lstFingers = New List(Of String)(sFingersArr)
                If lstFingers.Contains(clsHWFingerprint.getBaseSer.ToUpper()) Then iCount += 1
                If lstFingers.Contains(clsHWFingerprint.getBiosSer.ToUpper()) Then iCount += 1
                If lstFingers.Contains(clsHWFingerprint.getShortOSID_TimezoneIndependent.ToUpper()) Then iCount += 1
                bState = iCount >= 2
            ElseIf (iVersion = 5) Then
                Dim iCount As Integer = 0
                Dim lstFingers As List(Of String)
                Dim sFingersArr() As String
                Dim newFinger As String
                ' Version 5 strips whitespace from the stored string before splitting and from
                ' each local value before comparing, so spacing differences on either side do not
                ' prevent a match; two of three matches are required.
                newFinger = clsHWFingerprint.removeWhitespace(sFinger)
                sFingersArr = newFinger.ToUpper().Split(New String() {"#!#"}, StringSplitOptions.RemoveEmptyEntries)
                lstFingers = New List(Of String)(sFingersArr)

                If lstFingers.Contains(clsHWFingerprint.removeWhitespace(clsHWFingerprint.getShortBaseID).ToUpper()) Then iCount += 1
                If lstFingers.Contains(clsHWFingerprint.removeWhitespace(clsHWFingerprint.getShortPCSystemID).ToUpper()) Then iCount += 1
                If lstFingers.Contains(clsHWFingerprint.removeWhitespace(clsHWFingerprint.getShortOSID_TimezoneIndependent).ToUpper()) Then iCount += 1
                bState = iCount >= 2
            End If
        Catch e As Exception
            bState = False
        End Try

        Return bState
    End Function

    Public ReadOnly Property LocalHardwareID As Integer
        Get
            Try
                ' Selects the clsRegistration hardware ID formula that matches
                ' SupportedLicenseVersion; with that field at its initial Version_7, this returns
                ' HardwareID_V7.
                Select Case Me.SupportedLicenseVersion
                    Case enLicenseFileVersionEnum.NotSupported
                        Return oRegistration.HardwareID_OldFormat
                    Case enLicenseFileVersionEnum.Version_1
                        Return oRegistration.HardwareID_V1
                    Case enLicenseFileVersionEnum.Version_2
                        Return oRegistration.HardwareID_V2
                    Case enLicenseFileVersionEnum.Version_3
                        Return oRegistration.HardwareID_V3
                    Case enLicenseFileVersionEnum.Version_4
                        Return oRegistration.HardwareID_V4
                    Case enLicenseFileVersionEnum.Version_5
                        Return oRegistration.HardwareID_V5
                    Case enLicenseFileVersionEnum.Version_6
                        Return oRegistration.HardwareID_V6
                    Case enLicenseFileVersionEnum.Version_7
                        Return oRegistration.HardwareID_V7
                    ' Reached only for a value outside the enum's members; -1 is also the result
                    ' when clsRegistration throws.
                    Case Else
                        Return -1
                End Select
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Each per-version accessor returns one formula's ID regardless of SupportedLicenseVersion and
    ''' uses the same -1 on exception.
    ''' </summary>
    Public ReadOnly Property LocalHardwareID_V7 As Integer
        Get
            Try
                Return oRegistration.HardwareID_V7
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V6 As Integer
        Get
            Try
                Return oRegistration.HardwareID_V6
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V5 As Integer
        Get
            Try
                Return oRegistration.HardwareID_V5
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V4 As Integer
        Get
            Try
                Return oRegistration.HardwareID_V4
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V3 As Integer
        Get
            Try
                Return oRegistration.HardwareID_V3
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V2 As Integer
        Get
            Try
                Return oRegistration.HardwareID_V2
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V1 As Integer
        Get
            Try
                Return oRegistration.HardwareID_V1
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_OldFormat As Integer
        Get
            Try
                Return oRegistration.HardwareID_OldFormat
            Catch e As Exception
                Return -1
            End Try
        End Get
    End Property

    Public Function getLicenseSaveInfo() As String
        Dim xmlDoc As New XmlDocument
        ' The declaration is appended first, and the root element is appended at the end, so the
        ' declaration remains the document's first node.
        Dim xmlDec As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
        xmlDoc.AppendChild(xmlDec)

        Dim xmlLFileElem As XmlElement = xmlDoc.CreateElement("ApplicationLicenseFile")

        Dim xmlElem As XmlElement = xmlDoc.CreateElement("LicenseVersion")
        ' Written as a plain number, for example "7".
        xmlElem.InnerText = CInt(SupportedLicenseVersion).ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("ProductID")
        ' Written as a decimal integer, so ConfigToolPro (&HFFFF) is written as "65535".
        xmlElem.InnerText = Me.ProductID.ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("CustomerKey")
        xmlElem.InnerText = Me.CustomerKey.ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("ProductKey")
        xmlElem.InnerText = Me.ProductKey.ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("ActivationKey")
        xmlElem.InnerText = Me.ActivationKey.ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("ActivationDate")
        ' DateTime.ToString uses the current culture's format, so the stored text depends on the
        ' machine's regional settings.
        xmlElem.InnerText = Me.ActivationDate.ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("RequestKey")
        xmlElem.InnerText = Me.RequestKey.ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("HardwareID")
        ' Written as -1 when the hardware ID could not be computed.
        xmlElem.InnerText = Me.LocalHardwareID.ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlElem = xmlDoc.CreateElement("Finger")
        ' The spaced " ||| " is replaced first, then any remaining bare "|||", so "A ||| B|||C"
        ' becomes "A#!#B!#!C". checkFinger splits only on "#!#", so that example reads back as the
        ' two entries "A" and "B!#!C".
        xmlElem.InnerText = FingerSrc.Replace(" ||| ", "#!#").Replace("|||", "!#!").ToString
        xmlLFileElem.AppendChild(xmlElem)

        xmlDoc.AppendChild(xmlLFileElem)

        ' OuterXml returns the whole document as one unindented string that starts with the
        ' declaration.
        Return (xmlDoc.OuterXml)
    End Function

End Class
