' Holds the licensing state of one installation (product, customer, request and activation keys,
' activation flag and date) and drives the activation dialogs. showUserDialog chooses between the
' registered-application dialog and the activation dialog. A confirmed activation copies the
' customer and product IDs from the shared registration object and sets SaveLicense.
' getLicenseSaveInfo serializes the state to an XML string, and checkFinger matches a stored
' hardware fingerprint against the current machine by rules that differ per license file version.
' Key checks and hardware IDs go through the one clsRegistration instance, so the copy constructor
' must set keys and version before it asks that object for the request key and hardware ID.
Imports ObjectData.clsLDObject

Public Class clsSoftwareActivation


    ''' <summary>
    ''' Kept as fields so the dialog methods can read DeLicensingRequested and ProductKey back after
    ''' ShowDialog returns.
    ''' </summary>
    Private oSWActivationForm As ApplicationActivationDialog
    Private oSWRegisteredForm As ApplicationRegisteredAppDialog

    ''' <summary>
    ''' One registration object per instance, used for key checks, hardware IDs and the fingerprint
    ''' source. After the activation dialog (which receives Me) returns OK, customer and product IDs
    ''' are read back from it.
    ''' </summary>
    Private oRegistration As New clsRegistration

    Private _strProductKey As String = ""

    ''' <summary>
    ''' Stays "0000" until the copy constructor takes a customer key from another instance or a
    ''' confirmed activation stores the registration's hex customer ID.
    ''' </summary>
    Private _strCustomerKey As String = "0000"
    ''' <summary>
    ''' Starts at 65535 (UInt16.MaxValue) until a product is set. ProductID and ProductIDEn both
    ''' read and write this field.
    ''' </summary>
    Private _intProductID As enLDProducts = UInt16.MaxValue

    Private _strRequestKey As String = ""
    Private _strActivationKey As String = ""
    Private _bActivated As Boolean = False
    Private _bSaveLicense As Boolean = False
    ''' <summary>
    ''' Defaults to the moment of construction unless ActivationDate is assigned. The copy
    ''' constructor does not copy it.
    ''' </summary>
    Private _dtActivationDate As DateTime = Now()

    ''' <summary>
    ''' Starts unactivated, with empty product, request and activation keys.
    ''' </summary>
    Public Sub New()
        _bActivated = False
    End Sub
    Public Sub New(ByVal bAlreadyActivated As Boolean, ByVal strProductKey As String)
        _bActivated = bAlreadyActivated
        _strRequestKey = strProductKey
    End Sub
    ''' <summary>
    ''' Stores the keys as given and calculates nothing, unlike the copy constructor.
    ''' </summary>
    Public Sub New(ByVal bAlreadyActivated As Boolean, ByVal strProductKey As String, ByVal strRequestKey As String)
        _bActivated = bAlreadyActivated
        _strProductKey = strProductKey
        _strRequestKey = strRequestKey
    End Sub
    ''' <summary>
    ''' Copies another instance assuming license file Version_7.
    ''' </summary>
    Public Sub New(ByVal bAlreadyActivated As Boolean, ByVal o As clsSoftwareActivation)
        Me.New(bAlreadyActivated, enLicenseFileVersionEnum.Version_7, o)
    End Sub
    ''' <summary>
    ''' Copies keys but takes the activation flag from the parameter, not from o. ProductID,
    ''' ActivationDate and SaveLicense keep their defaults. FileLicenseVersion is set before
    ''' calcSoftwareRequestKey because that call passes it to the registration object. The hardware
    ''' ID is then fetched for the same version, and the integer result of the request key call is
    ''' dropped.
    ''' </summary>
    Public Sub New(ByVal bAlreadyActivated As Boolean, ByVal oVersion As enLicenseFileVersionEnum, ByVal o As clsSoftwareActivation)
        _bActivated = bAlreadyActivated
        _strProductKey = o.ProductKey
        _strCustomerKey = o.CustomerKey
        _strActivationKey = o.ActivationKey
        _strRequestKey = o.RequestKey
        FileLicenseVersion = oVersion
        calcSoftwareRequestKey()
        oRegistration.getLocalHardwareID(oVersion)
    End Sub
    ''' <summary>
    ''' Shared language settings, used for dialog language and localized strings.
    ''' </summary>
    Private Shared ReadOnly Property CultureSettings() As clsCultureSettings
        Get
            Return clsCultureSettings.GetInstance
        End Get
    End Property
    ''' <summary>
    ''' Write-only. showUserDialog overwrites the same field with its own argument on every call.
    ''' </summary>
    Friend WriteOnly Property ActivationWebServiceURL As String
        Set(value As String)
            _strActivationWebServiceURL = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the file license version, the product key and the stored request key to the
    ''' registration object and returns its integer result unchanged.
    ''' </summary>
    Friend Function calcSoftwareRequestKey() As Integer
        Return oRegistration.generateRequestActivationKey(Me.FileLicenseVersion, _strProductKey, _strRequestKey)
    End Function
    Public Function checkProductKey(ByVal sProductKey As String, ByRef sCustomerID As String, ByRef sProductID As String) As Boolean
        Return oRegistration.checkProductKey(sProductKey, sCustomerID, sProductID)
    End Function
    ''' <summary>
    ''' A zero result from checkActivationKey marks the instance activated. Any other value clears
    ''' the flag, so a failed check also deactivates an instance that was activated before. The raw
    ''' code is returned to the caller.
    ''' </summary>
    Friend Function checkSoftwareActivationKey() As Integer
        Dim iResult As Integer
        iResult = oRegistration.checkActivationKey(_strRequestKey, _strActivationKey)
        If iResult = 0 Then
            _bActivated = True
        Else
            _bActivated = False
        End If
        Return iResult

    End Function
    ''' <summary>
    ''' Handed to each activation dialog constructor. Because showUserDialog assigns it
    ''' unconditionally, calling that method with the default "" replaces a URL set earlier through
    ''' ActivationWebServiceURL.
    ''' </summary>
    Private _strActivationWebServiceURL As String = ""
    ''' <summary>
    ''' Returns True only when a licensing dialog ends with OK. The language is set first so that
    ''' every dialog created afterwards is built under it.
    ''' </summary>
    Public Function showUserDialog(Optional ByVal oDisplayLanguage As clsCultureSettings.enLanguage = clsCultureSettings.enLanguage.de_DE,
                            Optional strLastProductKeyInput As String = "",
                            Optional strActivationWebServiceURL As String = "",
                            Optional ByVal strRegisteredUser As String = "",
                            Optional ByVal lstAllowedProducts As List(Of enLDProducts) = Nothing,
                            Optional bOverrideLicensensingDialog As Boolean = False
                            ) As Boolean

        CultureSettings.setLanguage(oDisplayLanguage)

        _strActivationWebServiceURL = strActivationWebServiceURL

        ' An activated instance sees the registered dialog unless bOverrideLicensensingDialog is
        ' set. An unactivated one goes straight to the activation dialog.
        If IsActivated And Not bOverrideLicensensingDialog Then
            Me.oSWRegisteredForm = New ApplicationRegisteredAppDialog(True)
            Me.oSWRegisteredForm.tbProductKey.Text = _strProductKey

            ' An empty or whitespace-only user name leaves the alert label hidden.
            If strRegisteredUser.Trim <> "" Then
                Me.oSWRegisteredForm.lblAlert.Text = CultureSettings.getRMAStringSafe("RegisteredToString", "Registered to:") & " " & strRegisteredUser
                Me.oSWRegisteredForm.lblAlert.Visible = True
            End If

            Me.oSWRegisteredForm.ShowDialog()

            ' Relicensing happens only when the registered dialog reports a de-licensing request.
            ' Closing it any other way returns False.
            If Me.oSWRegisteredForm.DeLicensingRequested Then
                If showLicensingDialog(strLastProductKeyInput, lstAllowedProducts) Then
                    ' Old license files are renamed only after the new licensing dialog succeeded.
                    ' If it is cancelled they stay in place.
                    clsSoftwareActivation.renamePreviousLicenseFile()
                    Return True
                End If
            End If
            Return False
        Else
            Return showLicensingDialog(strLastProductKeyInput, lstAllowedProducts)
        End If
    End Function
    ''' <summary>
    ''' Shows the activation dialog. On OK it shows the confirmation dialog with a restart notice,
    ''' copies IDs and flags the license for saving.
    ''' </summary>
    Private Function showLicensingDialog(Optional strLastProductKeyInput As String = "", Optional ByVal lstAllowedProducts As List(Of enLDProducts) = Nothing) As Boolean
        ' A Nothing list makes the comparison Nothing, which If treats as False. Both Nothing and
        ' an empty list therefore open the plain product key dialog.
        If lstAllowedProducts?.Count > 0 Then
            Me.oSWActivationForm = New ApplicationActivationDialog(lstAllowedProducts, Me, _strActivationWebServiceURL)
        Else
            Me.oSWActivationForm = New ApplicationActivationDialog(enActivationFormFunction.ApplicationProductKeyDialog, Me, _strActivationWebServiceURL)
        End If
        ' Pre-fills only input of exactly PRODUCTKEYLENGTH (12) characters. Anything shorter or
        ' longer leaves the field blank.
        If strLastProductKeyInput.Length = clsSoftwareActivation.PRODUCTKEYLENGTH Then
            oSWActivationForm.tbKey1.Text = strLastProductKeyInput
        End If

        If oSWActivationForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.oSWRegisteredForm = New ApplicationRegisteredAppDialog(False)
            Me.oSWRegisteredForm.tbProductKey.Text = _strProductKey
            Me.oSWRegisteredForm.showRestartAlert()
            Me.oSWRegisteredForm.ShowDialog()

            ' Customer and product IDs are taken from the registration object only after the
            ' confirmation dialog closes.
            Me.CustomerKey = oRegistration.CustomerIDHexString
            Me.ProductID = oRegistration.ProductID
            SaveLicense = True
            Return True
        Else
            ' On cancel, a full 12-character key typed in the dialog is still kept in ProductKey.
            ' Shorter input leaves the previous key untouched.
            If oSWActivationForm.ProductKey.Length = clsSoftwareActivation.PRODUCTKEYLENGTH Then
                _strProductKey = oSWActivationForm.ProductKey
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Renames license.ldc and license.ldl in the startup folder by appending an underscore, a
    ''' yyyyMMdd-HHmmss stamp and the original extension, e.g. license.ldc becomes
    ''' license.ldc_&lt;stamp&gt;.ldc. It returns False if any move threw, tries the second file
    ''' even when the first fails, and returns True when neither file exists.
    ''' </summary>
    Public Shared Function renamePreviousLicenseFile() As Boolean
        Dim retVal As Boolean = True

        Dim strOldLicPath2 As String = IO.Path.Combine(Application.StartupPath, C_LICENSEFILE2_CONTAINER)
        Dim strOldLicPath As String = IO.Path.Combine(Application.StartupPath, C_LICENSEFILE_CONTAINER)

        Dim ofi2 As System.IO.FileInfo = New System.IO.FileInfo(strOldLicPath2)
        Dim ofi As System.IO.FileInfo = New System.IO.FileInfo(strOldLicPath)

        If ofi2.Exists Then
            Try
                ' If a file with the stamped name already exists, for instance after two renames
                ' within one second, MoveTo throws and the result becomes False.
                Dim strNewName As String = System.IO.Path.Combine(Application.StartupPath, ofi2.Name & "_" & Now.ToString("yyyyMMdd-HHmmss") & ".ldc")
                ofi2.MoveTo(strNewName)
            Catch ex As Exception
                retVal = False
            End Try
        End If

        If ofi.Exists Then
            Try
                Dim strNewName As String = System.IO.Path.Combine(Application.StartupPath, ofi.Name & "_" & Now.ToString("yyyyMMdd-HHmmss") & ".ldl")
                ofi.MoveTo(strNewName)
            Catch ex As Exception
                retVal = False
            End Try
        End If
        Return retVal
    End Function

    Public Property ActivationDate As DateTime
        Get
            Return _dtActivationDate
        End Get
        Set(ByVal value As DateTime)
            _dtActivationDate = value
        End Set
    End Property
    ''' <summary>
    ''' Settable directly, so callers can bypass checkSoftwareActivationKey.
    ''' </summary>
    Public Property IsActivated() As Boolean
        Get
            Return _bActivated
        End Get
        Set(ByVal value As Boolean)
            _bActivated = value
        End Set
    End Property
    Public Property ProductKey As String
        Get
            Return _strProductKey
        End Get
        Set(ByVal value As String)
            _strProductKey = value
        End Set
    End Property
    Public Property RequestKey() As String
        Get
            Return _strRequestKey
        End Get
        Set(ByVal value As String)
            _strRequestKey = value
        End Set
    End Property
    Public Property ActivationKey() As String
        Get
            Return _strActivationKey
        End Get
        Set(ByVal value As String)
            _strActivationKey = value
        End Set
    End Property
    ''' <summary>
    ''' The V-prefixed members are aliases with the same values, so V7 equals Version_7 and
    ''' V0_OldFormat equals NotSupported.
    ''' </summary>
    Public Enum enLicenseFileVersionEnum
        NotSupported = 0
        Version_1 = 1
        Version_2 = 2
        Version_3 = 3
        Version_4 = 4
        Version_5 = 5
        Version_6 = 6
        Version_7 = 7
        ' The names 012's licence loader (clsXmlZipFileHandler) uses for the same versions.
        V0_OldFormat = NotSupported
        V1 = Version_1
        V2 = Version_2
        V3 = Version_3
        V4 = Version_4
        V5 = Version_5
        V6 = Version_6
        V7 = Version_7
    End Enum

    ''' <summary>
    ''' Set by 012's licence loader to the trust flag it was called with; the checks here do not read it.
    ''' </summary>
    Public Property Trust As Boolean

    ''' <summary>
    ''' Key lengths in characters. PRODUCTKEYLENGTH decides when typed product keys are pre-filled
    ''' or kept.
    ''' </summary>
    Friend Const PRODUCTKEYLENGTH As Integer = 12
    Friend Const ACTIVATIONKEYLENGTH As Integer = 8
    Friend Const REQUESTKEYLENGTH As Integer = 16

    ''' <summary>
    ''' The version this class writes: getLicenseSaveInfo puts it in LicenseVersion, and
    ''' LocalHardwareID selects on it. It starts at Version_7 and nothing in this class assigns it
    ''' again.
    ''' </summary>
    Private intSupportedLicenseVersion As enLicenseFileVersionEnum = enLicenseFileVersionEnum.Version_7
    Public Const C_SUPPORTEDLICENSEVERSION As enLicenseFileVersionEnum = enLicenseFileVersionEnum.Version_7
    Public ReadOnly Property SupportedLicenseVersion As enLicenseFileVersionEnum
        Get
            Return intSupportedLicenseVersion
        End Get
    End Property
    ''' <summary>
    ''' The version of the license file being handled. It is used for the request key and, via the
    ''' copy constructor, for the hardware ID lookup.
    ''' </summary>
    Private intLicenseFileLicenseVersion As enLicenseFileVersionEnum = enLicenseFileVersionEnum.Version_7
    Public Property FileLicenseVersion() As enLicenseFileVersionEnum
        Get
            Return intLicenseFileLicenseVersion
        End Get
        Set(ByVal value As enLicenseFileVersionEnum)
            intLicenseFileLicenseVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Both file names resolve to license.ldl and license.ldc, which renamePreviousLicenseFile
    ''' looks for under Application.StartupPath.
    ''' </summary>
    Public Const C_LICENSEFILEEXTENSION As String = "ldl"
    Public Const C_LICENSE2FILEEXTENSION As String = "ldc"
    Public Const C_LICENSEFILE_CONTAINER As String = "license." & C_LICENSEFILEEXTENSION
    Public Const C_LICENSEFILE2_CONTAINER As String = "license." & C_LICENSE2FILEEXTENSION

    Private _DeleteReRegisterLicense As Boolean
    Public Property DeleteReRegisterLicense() As Boolean
        Get
            Return _DeleteReRegisterLicense
        End Get
        Set(ByVal value As Boolean)
            _DeleteReRegisterLicense = value
        End Set
    End Property
    ''' <summary>
    ''' Set to True by showLicensingDialog after a confirmed activation.
    ''' </summary>
    Public Property SaveLicense() As Boolean
        Get
            Return _bSaveLicense
        End Get
        Set(ByVal value As Boolean)
            _bSaveLicense = value
        End Set
    End Property
    Public Property CustomerKey() As String
        Get
            Return _strCustomerKey
        End Get
        Set(ByVal value As String)
            _strCustomerKey = value
        End Set
    End Property

    ''' <summary>
    ''' Integer view of the same field that ProductIDEn exposes as enLDProducts.
    ''' </summary>
    Public Property ProductID() As Integer
        Get
            Return _intProductID
        End Get
        Set(ByVal value As Integer)
            _intProductID = value
        End Set
    End Property
    Public Property ProductIDEn() As enLDProducts
        Get
            Return _intProductID
        End Get
        Set(ByVal value As enLDProducts)
            _intProductID = value
        End Set
    End Property

    ''' <summary>
    ''' Any exception from the registration object yields "", which leaves the saved Finger element
    ''' empty.
    ''' </summary>
    Private ReadOnly Property FingerSrc As String
        Get
            Try
                Return oRegistration.FingerSRC
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Counts fingerprint components that match this machine and accepts Version_7 at 3 or more,
    ''' and Versions 3 to 6 at 2 or more. Version 1, 2, NotSupported and unknown numbers return
    ''' False, as does any exception. Example: a Version_7 fingerprint whose board, BIOS and OS
    ''' segments match but whose machine GUID and UUID differ scores 3 and passes.
    ''' </summary>
    Public Function checkFinger(ByVal iVersion As Integer, ByVal sFinger As String) As Boolean
        Dim bRückgabe As Boolean = False
        Try
            If iVersion = enLicenseFileVersionEnum.Version_7 Then
                Dim iExact As Integer = 0
                ' Comparison is case-insensitive because both sides are upper-cased.
                ' RemoveEmptyEntries drops blank segments, which shifts the later segments'
                ' positions.
                Dim sFingerSplit() As String = sFinger.ToUpper.Split(New String() {"#!#"}, StringSplitOptions.RemoveEmptyEntries)
                ' With at least five segments each component is compared at its fixed position.
                ' With fewer, each local value only needs to appear anywhere in the list.
                If sFingerSplit IsNot Nothing AndAlso sFingerSplit.Length >= 5 Then
                    If sFingerSplit(0).ToUpper = clsHWFingerprint.getBaseSer().ToUpper Then iExact += 1

                    If sFingerSplit(1).ToUpper = clsHWFingerprint.getBiosSer().ToUpper Then iExact += 1

                    If sFingerSplit(2).ToUpper = clsHWFingerprint.getOSID().ToUpper Then iExact += 1

                    If sFingerSplit(3).ToUpper = clsHWFingerprint.getMachineGUID().ToUpper Then iExact += 1

                    If sFingerSplit(4).ToUpper = clsHWFingerprint.getUUID().ToUpper Then iExact += 1
                Else
                    Dim lst As New List(Of String)(sFingerSplit)

                    If lst.Contains(clsHWFingerprint.getBaseSer().ToUpper) Then iExact += 1
                    If lst.Contains(clsHWFingerprint.getBiosSer().ToUpper) Then iExact += 1

                    If lst.Contains(clsHWFingerprint.getOSID().ToUpper) Then iExact += 1

                    If lst.Contains(clsHWFingerprint.getMachineGUID().ToUpper) Then iExact += 1
                    If lst.Contains(clsHWFingerprint.getUUID().ToUpper) Then iExact += 1
                End If
                bRückgabe = iExact >= 3

            ElseIf iVersion = enLicenseFileVersionEnum.Version_6 Then
                Dim iExact As Integer = 0
                ' Version_6 checks three components, board and BIOS serials plus the
                ' timezone-independent short OS ID, and needs any two.
                Dim sFingerSplit() As String = sFinger.ToUpper.Split(New String() {"#!#"}, StringSplitOptions.RemoveEmptyEntries)
                Dim lst As New List(Of String)(sFingerSplit)

                If lst.Contains(clsHWFingerprint.getBaseSer().ToUpper) Then iExact += 1
                If lst.Contains(clsHWFingerprint.getBiosSer().ToUpper) Then iExact += 1

                If lst.Contains(clsHWFingerprint.getShortOSID_TimezoneIndependent().ToUpper) Then iExact += 1

                bRückgabe = iExact >= 2
            ElseIf iVersion = enLicenseFileVersionEnum.Version_5 Then
                Dim iExact As Integer = 0
                ' Version_5 strips whitespace from the stored string and from every local value
                ' before comparing, so spacing differences do not affect the match.
                Dim sFingerSplit() As String = clsHWFingerprint.removeWhitespace(sFinger).ToUpper.Split(New String() {"#!#"}, StringSplitOptions.RemoveEmptyEntries)

                Dim lst As New List(Of String)(sFingerSplit)

                If lst.Contains(clsHWFingerprint.removeWhitespace(clsHWFingerprint.getShortBaseID()).ToUpper) Then iExact += 1
                If lst.Contains(clsHWFingerprint.removeWhitespace(clsHWFingerprint.getShortPCSystemID()).ToUpper) Then iExact += 1

                If lst.Contains(clsHWFingerprint.removeWhitespace(clsHWFingerprint.getShortOSID_TimezoneIndependent()).ToUpper) Then iExact += 1

                bRückgabe = iExact >= 2

            ElseIf iVersion = enLicenseFileVersionEnum.Version_4 Then
                Dim iExact As Integer = 0
                ' Versions 3 and 4 use " | " with spaces as the separator, so a bare "|" does not
                ' split.
                Dim sFingerSplit() As String = sFinger.ToUpper.Split(New String() {" | "}, StringSplitOptions.RemoveEmptyEntries)
                Dim lst As New List(Of String)(sFingerSplit)

                If lst.Contains(clsHWFingerprint.getShortBaseID().ToUpper) Then iExact += 1
                If lst.Contains(clsHWFingerprint.getShortPCSystemID().ToUpper) Then iExact += 1
                If lst.Contains(clsHWFingerprint.getShortOSID().ToUpper) Then iExact += 1
                bRückgabe = iExact >= 2
            ElseIf iVersion = enLicenseFileVersionEnum.Version_3 Then
                ' Version_3 checks four short IDs but still needs only two matches.
                Dim iExact As Integer = 0
                Dim sFingerSplit() As String = sFinger.ToUpper.Split(New String() {" | "}, StringSplitOptions.RemoveEmptyEntries)
                Dim lst As New List(Of String)(sFingerSplit)
                If lst.Contains(clsHWFingerprint.getShortBaseID().ToUpper) Then iExact += 1
                If lst.Contains(clsHWFingerprint.getShortBiosID().ToUpper) Then iExact += 1
                If lst.Contains(clsHWFingerprint.getShortPCSystemID().ToUpper) Then iExact += 1
                If lst.Contains(clsHWFingerprint.getShortOSID().ToUpper) Then iExact += 1
                bRückgabe = iExact >= 2
            End If
        Catch ex As Exception
            bRückgabe = False
        End Try

        Return bRückgabe
    End Function
    ''' <summary>
    ''' Selects on SupportedLicenseVersion, not FileLicenseVersion. A failed getter or a CInt
    ''' overflow returns -1, as does an unlisted version.
    ''' </summary>
    Public ReadOnly Property LocalHardwareID As Integer
        Get
            Try
                Select Case Me.SupportedLicenseVersion
                    Case enLicenseFileVersionEnum.Version_7
                        Return CInt(oRegistration.HardwareID_V7)
                    Case enLicenseFileVersionEnum.Version_6
                        Return CInt(oRegistration.HardwareID_V6)
                    Case enLicenseFileVersionEnum.Version_5
                        Return CInt(oRegistration.HardwareID_V5)
                    Case enLicenseFileVersionEnum.Version_4
                        Return CInt(oRegistration.HardwareID_V4)
                    Case enLicenseFileVersionEnum.Version_3
                        Return CInt(oRegistration.HardwareID_V3)
                    Case enLicenseFileVersionEnum.Version_2
                        Return CInt(oRegistration.HardwareID_V2)
                    Case enLicenseFileVersionEnum.Version_1
                        Return CInt(oRegistration.HardwareID_V1)
                    Case enLicenseFileVersionEnum.NotSupported
                        Return CInt(oRegistration.HardwareID_OldFormat)
                    Case Else
                        Return -1
                End Select
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Per-version hardware IDs, each returning -1 when the registration getter throws or the value
    ''' does not fit in an Integer.
    ''' </summary>
    Public ReadOnly Property LocalHardwareID_V7 As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_V7)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V6 As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_V6)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V5 As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_V5)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V4 As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_V4)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V3 As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_V3)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V2 As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_V2)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_V1 As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_V1)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    Public ReadOnly Property LocalHardwareID_OldFormat As Integer
        Get
            Try
                Return CInt(oRegistration.HardwareID_OldFormat)
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Builds the license XML in memory and returns it as a string. UTF-16 appears only in the
    ''' declaration text, and no bytes are written here. The children under ApplicationLicenseFile
    ''' follow a fixed order, ending with HardwareID and Finger.
    ''' </summary>
    Public Function getLicenseSaveInfo() As String
        Dim xmlDocument As New System.Xml.XmlDocument()

        ' Xml declaration statement 

        Dim xmlDeclaration As System.Xml.XmlDeclaration

        xmlDeclaration = xmlDocument.CreateXmlDeclaration("1.0", "UTF-16", "yes")

        xmlDocument.AppendChild(xmlDeclaration)

        ' Create and append root collection element first 

        Dim xmlRootLicenseFile As System.Xml.XmlElement
        Dim xmlElement As System.Xml.XmlElement

        xmlRootLicenseFile = xmlDocument.CreateElement("ApplicationLicenseFile")

        xmlElement = xmlDocument.CreateElement("LicenseVersion")
        ' Written as a number, e.g. "7" for Version_7.
        xmlElement.InnerText = CType(Me.SupportedLicenseVersion, Integer).ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("ProductID")
        ' Reads "65535" if no product ID was ever set.
        xmlElement.InnerText = Me.ProductID.ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("CustomerKey")
        xmlElement.InnerText = Me.CustomerKey.ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("ProductKey")
        xmlElement.InnerText = Me.ProductKey.ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("ActivationKey")
        xmlElement.InnerText = Me.ActivationKey.ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("ActivationDate")
        xmlElement.InnerText = Me.ActivationDate.ToString("yyyy-MM-dd HH:mm:ss")
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("RequestKey")
        xmlElement.InnerText = Me.RequestKey.ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("HardwareID")
        ' Reads "-1" when the hardware ID could not be obtained.
        xmlElement.InnerText = Me.LocalHardwareID.ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlElement = xmlDocument.CreateElement("Finger")
        ' " ||| " is replaced before the bare "|||". Reversing the order would turn " ||| " into "
        ' !#! " and keep the spaces. Example: "A ||| B|||C" becomes "A#!#B!#!C", which the
        ' Version_7 check splits into "A" and "B!#!C".
        xmlElement.InnerText = Me.FingerSrc.Replace(" ||| ", "#!#").Replace("|||", "!#!").ToString
        xmlRootLicenseFile.AppendChild(xmlElement)

        xmlDocument.AppendChild(xmlRootLicenseFile)

        ' OuterXml includes the declaration as well as the root element.
        Return xmlDocument.OuterXml
    End Function

End Class

''' <summary>
''' Handler signature for a completed activate call, carrying clsActivateCompletedEventArgs.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")>
Public Delegate Sub delegateActivateCompletedHandler(ByVal sender As Object, ByVal e As clsActivateCompletedEventArgs)

''' <summary>
''' Passed to the activation dialog constructor. showLicensingDialog uses
''' ApplicationProductKeyDialog whenever no allowed-product list is given.
''' </summary>
Public Enum enActivationFormFunction
    ApplicationProductKeyDialog = 0
    ApplicationActivationKeyDialog = 1
End Enum
