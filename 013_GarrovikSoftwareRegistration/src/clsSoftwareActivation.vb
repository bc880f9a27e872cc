Imports System
Imports System.Windows.Forms

''' <summary>
''' Class for handling the software registration process
''' </summary>
''' <remarks></remarks>
Public Class clsSoftwareActivation

#Region "Variables"
    Private oRegistration As New clsRegistration

    Private oSWActivationForm As ApplicationActivationDialog
    Private oSWRegisteredForm As ApplicationRegisteredAppDialog

    Private _strProductKey As String = ""        ' Product Key entered by user, as string
    ''' <summary>
    ''' Kept in the license file as text; replaced only after a successful activation dialog.
    ''' </summary>
    Private _strCustomerKey As String = "0000"      ' Customer Key for the supplier of the software
    Private _intProductID As enLDProducts = enLDProducts.ConfigToolPro   ' Garrovik product ID
    Private _strRequestKey As String = ""            ' Request Key (base64)
    Private _strActivationKey As String = ""         ' Activation Key (base64)
    Private _bActivated As Boolean = False          ' Activation tag
    Private _bSaveLicense As Boolean = False          ' Save active license to file
    ''' <summary>
    ''' Set to the time this object is created, not the time of activation, unless ActivationDate is
    ''' assigned later.
    ''' </summary>
    Private _dtActivationDate As DateTime = Now     ' Date of the activation
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor, should be used together with a dialog after this
    ''' need to be created. To create the dialog
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()

        ' Starts unactivated, so showUserDialog opens the activation dialog.
        _bActivated = False

    End Sub

    ''' <summary>
    ''' Constructor. Will be used to present the product keys if activated = True
    ''' </summary>
    ''' <param name="bAlreadyActivated">Already activated, true/false</param>
    ''' <param name="strProductKey">Base64 encoded product key, string</param>
    ''' <remarks></remarks>
    Sub New(ByVal bAlreadyActivated As Boolean, ByVal strProductKey As String)
        ' Only initialise an activated state
        _bActivated = bAlreadyActivated
        _strRequestKey = strProductKey
    End Sub


    ''' <summary>
    ''' Constructor. Used to initialise an activated state.
    ''' </summary>
    ''' <param name="bAlreadyActivated">Already activated, true/false</param>
    ''' <param name="strProductKey">Base64 encoded product key</param>
    ''' <param name="strRequestKey">Base64 encoded request key</param>
    ''' <remarks></remarks>
    Sub New(ByVal bAlreadyActivated As Boolean, ByVal strProductKey As String, _
                    ByVal strRequestKey As String)
        _bActivated = bAlreadyActivated
        _strProductKey = strProductKey
        _strRequestKey = strRequestKey
    End Sub
#End Region

#Region "Internals"
    Friend Const PRODUCTKEYLENGTH As Integer = 12   ' Length of Base64 encoded ProductKey
    Friend Const ACTIVATIONKEYLENGTH As Integer = 8 ' Length of Base64 encoded ActivationKey
    ''' <summary>
    ''' 16 = PRODUCTKEYLENGTH 12 + 4.
    ''' </summary>
    Friend Const REQUESTKEYLENGTH As Integer = 16   ' Product Key + 4 carrige returns
    Friend _strActivationWebServiceURL As String = ""
#End Region

#Region "Private variables"
    ''' <summary>
    ''' Fixed at Version_4, the version written by getLicenseSaveInfo.
    ''' </summary>
    Private intSupportedLicenseVersion As enLicenseFileVersionEnum = enLicenseFileVersionEnum.Version_4
    ''' <summary>
    ''' Stays NotSupported (0) until a loaded license file sets FileLicenseVersion.
    ''' </summary>
    Private intLicenseFileLicenseVersion As enLicenseFileVersionEnum = enLicenseFileVersionEnum.NotSupported
#End Region

    ''' <summary>
    ''' Enumerator of sopported license file versions
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum enLicenseFileVersionEnum As Integer
        NotSupported = 0
        Version_1 = 1
        Version_2 = 2
        Version_3 = 3
        Version_4 = 4
    End Enum

    ''' <summary>
    ''' Write-only, and showUserDialog replaces the value on each call.
    ''' </summary>
    Friend WriteOnly Property ActivationWebServiceURL() As String
        Set(ByVal value As String)
            _strActivationWebServiceURL = value

        End Set
    End Property


#Region "Registration and Activation wrappers"
    ''' <summary>
    ''' Calculates the CRC of the product key
    ''' </summary>
    ''' <returns>intGenerateActivationReturn</returns>
    ''' <remarks></remarks>
    Friend Function calcSoftwareRequestKey() As Integer
        ' Works on the current ProductKey, so set it before calling.
        Return oRegistration.generateRequestActivationKey(_strProductKey, _strRequestKey)
    End Function

    ''' <summary>
    ''' Function calls a method on a local class to get information if ProductKey is valid
    ''' </summary>
    ''' <param name="sProductKey">ProductKey</param>
    ''' <param name="sCustomerID">customerID</param>
    ''' <param name="sProductID">productID</param>
    ''' <returns>bKeyIsOk</returns>
    ''' <remarks></remarks>
    Function checkProductKey(ByVal sProductKey As String, ByRef sCustomerID As String, ByRef sProductID As String) As Boolean
        Return oRegistration.checkProductKey(sProductKey, sCustomerID, sProductID)
    End Function

    Friend Function checkSoftwareActivationKey() As Integer
        ' Both RequestKey and ActivationKey must be set before this call; the check uses only
        ' these two fields.
        Dim local_checkActivationKeyReturn As Integer = oRegistration.checkActivationKey(_strRequestKey, _strActivationKey)
        ' Any nonzero result clears the activated flag, even on an instance built as already
        ' activated, so only a zero return counts as success.
        _bActivated = (local_checkActivationKeyReturn = 0)
        Return local_checkActivationKeyReturn
    End Function

#End Region


    ''' <summary>
    ''' Shows the validation dialog
    ''' </summary>
    ''' <returns>bDialogOK</returns>
    ''' <remarks></remarks>
    Public Function showUserDialog(Optional ByVal oDisplayLanguage As clsCultureSettings.enLanguage = clsCultureSettings.enLanguage.ENGLISH, _
                                    Optional ByVal strLastProductKeyInput As String = "", _
                                    Optional ByVal strActivationWebServiceURL As String = "", _
                                    Optional ByVal strRegisteredUser As String = "") As Boolean

        ' Set language ...
        CultureSettings.setLanguage(oDisplayLanguage)
        ' This overwrites any URL set through ActivationWebServiceURL, even with the empty
        ' default, so callers must pass it here.
        _strActivationWebServiceURL = strActivationWebServiceURL

        ' Dialog stuff
        If IsActivated Then
            ' When already activated, no key is checked; the dialog only shows the stored product
            ' key and the call returns True.
            oSWRegisteredForm = New ApplicationRegisteredAppDialog
            oSWRegisteredForm.tbProductKey.Text = _strProductKey
            If Not strRegisteredUser.Trim = "" Then
                oSWRegisteredForm.lblAlert.Text = CultureSettings.getRMAStringSafe("RegisteredToString", "Registered to:") & " " & strRegisteredUser
                oSWRegisteredForm.lblAlert.Visible = True
            End If
            oSWRegisteredForm.ShowDialog()
            Return True
        Else
            oSWActivationForm = New ApplicationActivationDialog
            ' Opens the dialog in request-key mode with the same URL stored above.
            oSWActivationForm.setFormSettings(enActivationFormFunction.ApplicationRequestKeyDialog, Me, _strActivationWebServiceURL)

            ' The earlier input is prefilled only at exactly 12 characters; any other length
            ' starts the dialog empty.
            If strLastProductKeyInput.Length = PRODUCTKEYLENGTH Then
                oSWActivationForm.tbKey1.Text = strLastProductKeyInput
            End If

            ' Make the call different to get dialog result
            Dim local_DialogResult As DialogResult = oSWActivationForm.ShowDialog()
            ' Success depends only on the activation dialog result; the registered dialog that
            ' follows does not change the return value.
            If local_DialogResult = DialogResult.OK Then
                oSWRegisteredForm = New ApplicationRegisteredAppDialog
                oSWRegisteredForm.tbProductKey.Text = _strProductKey
                oSWRegisteredForm.showRestartAlert()
                local_DialogResult = oSWRegisteredForm.ShowDialog()
                ' Ask for saving 
                CustomerKey = oRegistration.CustomerIDHexString
                ProductID = oRegistration.ProductID
                ' Suggest the user to save the license on disk without asking
                SaveLicense = True

                Return True
            Else
                ' On cancel the typed key is kept only if it is exactly PRODUCTKEYLENGTH (12)
                ' characters; otherwise the earlier ProductKey value stays.
                If oSWActivationForm.ProductKey.Length = PRODUCTKEYLENGTH Then _strProductKey = oSWActivationForm.ProductKey
                Return False
            End If
        End If


    End Function

#Region "Localization"
    Private Shared ReadOnly Property CultureSettings() As clsCultureSettings
        Get
            Return clsCultureSettings.getInstance
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Get/set activation date.
    ''' </summary>
    ''' <value>DateTime</value>
    ''' <remarks></remarks>
    Public Property ActivationDate() As DateTime
        Get
            Return _dtActivationDate
        End Get
        Set(ByVal value As DateTime)
            _dtActivationDate = value
        End Set
    End Property

    ''' <summary>
    ''' Get/set if activated. Should normally not be set manually
    ''' </summary>
    ''' <value>bool</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsActivated() As Boolean
        Get

            ' Assigning to the property name sets the value the getter returns.
            IsActivated = _bActivated

        End Get
        Set(ByVal value As Boolean)
            _bActivated = value
        End Set    
    End Property
    
    ''' <summary>
    ''' Get/set Garrovik product key
    ''' </summary>
    ''' <value>string</value>
    ''' <remarks></remarks>
    Public Property ProductKey() As String
        Get
            Return _strProductKey
        End Get
        Set(ByVal sValue As String)
            _strProductKey = sValue
        End Set
    End Property

    ''' <summary>
    ''' Get/set Garrovik request key
    ''' </summary>
    ''' <value>string</value>
    ''' <remarks></remarks>
    Public Property RequestKey() As String
        Get
            Return _strRequestKey
        End Get
        Set(ByVal sValue As String)
            _strRequestKey = sValue
        End Set
    End Property

    ''' <summary>
    ''' Get/set Garrovik activation key
    ''' </summary>
    ''' <value>string</value>
    ''' <remarks></remarks>
    Public Property ActivationKey() As String
        Get
            Return _strActivationKey
        End Get
        Set(ByVal sValue As String)
            _strActivationKey = sValue
        End Set
    End Property

    ''' <summary>
    ''' Get the file format version. Currently not settable. Returns the current version.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportedLicenseVersion() As enLicenseFileVersionEnum
        Get
            Return intSupportedLicenseVersion
        End Get
    End Property

    ''' <summary>
    ''' Version of the current loaded License file. If 0, then the file is not valid. 
    ''' Otherwise it will contain the version of the file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FileLicenseVersion() As enLicenseFileVersionEnum
        Set(ByVal value As enLicenseFileVersionEnum)
            intLicenseFileLicenseVersion = value
        End Set
        Get
            Return intLicenseFileLicenseVersion
        End Get
    End Property

    ''' <summary>
    ''' Should the license be saved to disk at next exit? True/False
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks></remarks>
    Public Property SaveLicense() As Boolean
        Get
            Return _bSaveLicense
        End Get
        Set(ByVal value As Boolean)
            _bSaveLicense = value
        End Set
    End Property

    ''' <summary>
    ''' Set/get customer ID.
    ''' </summary>
    ''' <value>strCustomerID</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CustomerKey() As String
        Get
            Return _strCustomerKey
        End Get
        Set(ByVal value As String)
            _strCustomerKey = value
        End Set
    End Property

    ''' <summary>
    ''' Set/get a version independend Product ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProductID() As Integer
        Get
            Return _intProductID
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is stored, whether or not it matches an enLDProducts value.
            _intProductID = value
        End Set
    End Property

    ''' <summary>
    ''' Set/get a version independed Product ID as enumerated type enLDProducts
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProductIDEn() As enLDProducts
        Get
            ' Shares its backing field with ProductID, so setting either changes both.
            Return _intProductID
        End Get
        Set(ByVal value As enLDProducts)
            _intProductID = value
        End Set
    End Property

    Public ReadOnly Property LocalHardwareID_V4() As Integer
        Get
            Return oRegistration.HardwareID_V4
        End Get
    End Property

    Public ReadOnly Property LocalHardwareID_V3() As Integer
        Get
            Return oRegistration.HardwareID_V3
        End Get
    End Property

    Public ReadOnly Property LocalHardwareID_V2() As Integer
        Get
            Return oRegistration.HardwareID_V2
        End Get
    End Property

    Public ReadOnly Property LocalHardwareID_V1() As Integer
        Get
            Return oRegistration.HardwareID_V1
        End Get
    End Property

    Public ReadOnly Property LocalHardwareID_OldFormat() As Integer
        Get
            Return oRegistration.HardwareID_OldFormat
        End Get
    End Property

    ''' <summary>
    ''' Makes an XML packed string with the activation info.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getLicenseSaveInfo() As String
        Dim local_xd As New Xml.XmlDocument
        Dim local_xdecl As Xml.XmlDeclaration
        Dim xe_work As Xml.XmlElement
        Dim xe_root As Xml.XmlElement

        ' Make the XML Declaration
        local_xdecl = local_xd.CreateXmlDeclaration("1.0", "UTF-8", "yes")

        ' Append declaration to XmlDocument
        local_xd.AppendChild(local_xdecl)

        ' Create root element

        ' Conststruct it here
        xe_root = local_xd.CreateElement("ApplicationLicenseFile")

        ' Create and add license version (one child element):
        xe_work = local_xd.CreateElement("LicenseVersion")
        ' CInt makes the file hold the number, e.g. "4" for Version_4, rather than the enum name.
        xe_work.InnerText = CInt(Me.SupportedLicenseVersion).ToString
        xe_root.AppendChild(xe_work)

        ' Create and add product ID (one child element):
        xe_work = local_xd.CreateElement("ProductID")
        ' Written in decimal, e.g. ConfigToolPro (&HFFFF) is saved as "65535".
        xe_work.InnerText = Me.ProductID.ToString
        xe_root.AppendChild(xe_work)

        ' Create and add customer key (one child element):
        xe_work = local_xd.CreateElement("CustomerKey")
        xe_work.InnerText = Me.CustomerKey.ToString
        xe_root.AppendChild(xe_work)

        ' Create and add Product key (one child element):
        xe_work = local_xd.CreateElement("ProductKey")
        xe_work.InnerText = Me.ProductKey.ToString
        xe_root.AppendChild(xe_work)

        ' Create and add Activation key (one child element):
        xe_work = local_xd.CreateElement("ActivationKey")
        xe_work.InnerText = Me.ActivationKey.ToString
        xe_root.AppendChild(xe_work)

        xe_work = local_xd.CreateElement("ActivationDate")
        ' DateTime.ToString uses the current culture, so the stored text differs between machines
        ' with different regional settings.
        xe_work.InnerText = Me.ActivationDate.ToString
        xe_root.AppendChild(xe_work)

        ' Create and add the Request key (one child element):
        xe_work = local_xd.CreateElement("RequestKey")
        xe_work.InnerText = Me.RequestKey.ToString
        xe_root.AppendChild(xe_work)

        ' Create and add the Hardware ID (one child element):
        xe_work = local_xd.CreateElement("HardwareID")
        ' Only the V4 hardware ID is written, matching the version 4 that LicenseVersion records.
        xe_work.InnerText = Me.LocalHardwareID_V4.ToString
        xe_root.AppendChild(xe_work)

        ' Now append the information to the xmld doc
        local_xd.AppendChild(xe_root)

        ' OuterXml is an unindented string; the UTF-8 in the declaration applies only once the
        ' string is written out with that encoding.
        getLicenseSaveInfo = local_xd.OuterXml

    End Function

End Class
