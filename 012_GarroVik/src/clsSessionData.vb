Imports Garrovik.SQLDBXMLStore
Imports Garrovik.GUICommunication
Imports Garrovik.Communication
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities

''' <summary>
''' Die Klasse clsSessionData übernimmt die Daten aller geladenen Objekte
''' Wird als Übergabeparameter an alle Klassen weitergegeben.
''' </summary>
''' <remarks></remarks>
Public Class clsSessionData
    Implements ISessionData

#Region "Class Variables"
    Dim _oPrimaryCustomer As clsCustomer
    Dim _oCustomer As clsCustomer = Nothing
    Dim _oCB As clsControlbox = Nothing

    ''' <summary>
    ''' Current security role.
    ''' </summary>
    ''' <remarks>Nothing: no role has been assigned (yet)</remarks>
    Private oSecurityRole As clsSecurityrole

    ''' <summary>
    ''' Holds Security Role instance before a user switch
    ''' </summary>
    ''' <remarks>Holds Security Role instance before a user switch</remarks>
    Private oSecurityRoleBeforeUserSwitch As clsSecurityrole

    Private _lstControlbox As New List(Of clsControlbox)
    Private _lstAllControlbox As New List(Of clsControlbox) 'all controlbox type

    'these static variables will be set when parameter structure list has been exported to xml
    Private Shared _lstMetadataTemplate As New List(Of clsMetadataTemplate) 'MetadataTemplates
    Private Shared dicMetadataTemplate As New Dictionary(Of ObjectData.enParameterStructureType, Dictionary(Of enMetadataScope, List(Of clsMetadataTemplate))) 'MetadataTemplates

    Private Shared dicPCParameterCommon As New Dictionary(Of Integer, clsPCParamCommon) 'DIC with PCParameterCommon LD

    'this variables must be reseted at the end of a transfer to trigger a gui update
    Private dDisplayUpdateInfo As New List(Of delegateDisplayUpdateInfo) 'delegate for Display-Update in Form

    Private Shared ReadOnly padlockD1 As New Object() 'Shared object for thread locking
#End Region

#Region "GUIUpdate"
    Public Sub updateGUIDisplayUpdate_CBSwitch() Implements ISessionData.updateGUIDisplayUpdate_CBSwitch
        Dim oUpdate As New clsDisplayUpdateInfo()
        oUpdate.DisplayUpdateScope = clsDisplayUpdateInfo.enDisplayUpdateScope.CONTROLBOX_FW_SWITCH
        oUpdate.DisplayText = ""
        updateGUIDisplayUpdate(oUpdate)
    End Sub
    Public Sub updateGUIDisplayUpdate_COMStateChanged() Implements ISessionData.updateGUIDisplayUpdate_COMStateChanged
        Dim oUpdate As New clsDisplayUpdateInfo()
        oUpdate.DisplayUpdateScope = clsDisplayUpdateInfo.enDisplayUpdateScope.COMPORT_STATE_CHANGED
        oUpdate.DisplayText = ""
        updateGUIDisplayUpdate(oUpdate)
    End Sub
    Public Sub updateGUIDisplayUpdate_BusCollisionError() Implements ISessionData.updateGUIDisplayUpdate_BusCollisionError
        Dim oUpdate As New clsDisplayUpdateInfo()
        oUpdate.DisplayUpdateScope = clsDisplayUpdateInfo.enDisplayUpdateScope.BUS_COLLISIONS_DETECTED
        oUpdate.DisplayText = clsDisplayUpdateInfo.enDisplayUpdateScope.BUS_COLLISIONS_DETECTED.ToString()
        oUpdate.Tag = clsDisplayUpdateInfo.enDisplayUpdateScope.BUS_COLLISIONS_DETECTED
        updateGUIDisplayUpdate(oUpdate)
    End Sub
    Public Sub updateGUIDisplayUpdate_BusCollisionError(oCANDeviceError As Communication.IMultiDeviceControlbox.EnumMultiDeviceError) Implements ISessionData.updateGUIDisplayUpdate_BusCollisionError
        Dim oUpdate As New clsDisplayUpdateInfo()
        oUpdate.DisplayUpdateScope = clsDisplayUpdateInfo.enDisplayUpdateScope.BUS_COLLISIONS_DETECTED
        oUpdate.DisplayText = oCANDeviceError.ToString()
        oUpdate.Tag = oCANDeviceError
        updateGUIDisplayUpdate(oUpdate)
    End Sub
    ''' <summary>
    ''' Füge Delegate ein
    ''' </summary>
    ''' <param name="d"></param>
    ''' <remarks></remarks>
    ''' <note>
    ''' Thread Safety
    ''' </note> 
    Public Sub addGUIDisplayUpdateInfoDelegate(ByVal d As delegateDisplayUpdateInfo) Implements ISessionData.addGUIDisplayUpdateInfoDelegate
        SyncLock padlockD1
            dDisplayUpdateInfo.Add(d)
        End SyncLock
    End Sub

    ''' <summary>
    ''' entferne Delegate
    ''' </summary>
    ''' <param name="d"></param>
    ''' <remarks></remarks>
    ''' <note>
    ''' Thread Safety
    ''' </note> 
    Public Sub removeGUIDisplayUpdateInfoDelegate(ByVal d As delegateDisplayUpdateInfo) Implements ISessionData.removeGUIDisplayUpdateInfoDelegate
        SyncLock padlockD1
            If dDisplayUpdateInfo.Contains(d) Then
                dDisplayUpdateInfo.Remove(d)
            End If
        End SyncLock
    End Sub
    Public Sub updateGUIDisplayUpdate(oDisplayUpdateInfo As clsDisplayUpdateInfo) Implements ISessionData.updateGUIDisplayUpdate
        SyncLock padlockD1
            For Each del As delegateDisplayUpdateInfo In dDisplayUpdateInfo
                If Not del Is Nothing Then
                    Try
                        'execute delegate
                        del.BeginInvoke(oDisplayUpdateInfo, Nothing, Nothing)
                    Catch ex As Exception

                    End Try
                End If
            Next
        End SyncLock
    End Sub
#End Region

#Region "Session Cotrollbox"
    ''' <summary>
    ''' ist controlbox vorhanden mit den Stand der Firmware vom Device
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function isControlboxAndFWRevAvailable(intFKCBID As Integer, strFirmwareRev As String) As enCommunicationErrors
        isControlboxAndFWRevAvailable = enCommunicationErrors.CONTROLBOX_NOT_SUPPORTED
        For Each controlbox As clsControlbox In Me.ControlboxList
            If controlbox.ID = intFKCBID Then
                isControlboxAndFWRevAvailable = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED
                For Each oFW As clsFirmware In controlbox.FirmwareList
                    If oFW.Revision = strFirmwareRev Then
                        Return enCommunicationErrors.OK
                    End If
                Next
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Checks if the Control box is available in the controlboxes list.
    ''' This DeviceType value helps the user switch between the Node to Node Enhanced and the Node to Node Basic Mode 
    ''' </summary>
    ''' <param name="oDeviceTypeEn">Machine Control box No 52 (previously known as Expert Lite No 50)</param>
    ''' <param name="strFirmwareRev">Firmware revision that's used for limiting the selection of devices </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isControlboxAndFWRevAvailable(ByVal oDeviceTypeEn As Global.GarroVik.Communication.Base.DataTypes.EDevice, strFirmwareRev As String) As enCommunicationErrors

        isControlboxAndFWRevAvailable = enCommunicationErrors.CONTROLBOX_NOT_SUPPORTED

        'controlboxen and fw process the securityrole checks
        For Each controlbox As clsControlbox In Me.ControlboxList
            'if the controlbox is available
            If controlbox.DeviceTypeEn = oDeviceTypeEn Then
                'and the firmware is available in the list then return ok
                Dim oDeviceTypeErrorStatus As enCommunicationErrors = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED

                For Each oFW As clsFirmware In controlbox.FirmwareList
                    If oFW.Revision = strFirmwareRev Then
                        Return enCommunicationErrors.OK
                    End If
                Next

                Return oDeviceTypeErrorStatus 'FIRMWARE_REV_NOT_SUPPORTED
            End If
        Next

    End Function



    ''' <summary>
    ''' Checks if the Control box is available in the controlboxes list.
    ''' This DeviceType value helps the user switch between the Node to Node Enhanced and the Node to Node Basic Mode 
    ''' </summary>
    ''' <param name="intFKCBID">The currently selected Controlbox ID value from the Database controlboxes table</param>
    ''' <param name="strFirmwareRev">The currently selected Firmware ID value from the Database firmware table</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isControlboxAvailableInControlboxList(intFKCBID As Integer, strFirmwareRev As String) As enCommunicationErrors

        isControlboxAvailableInControlboxList = enCommunicationErrors.CONTROLBOX_NOT_SUPPORTED

        'controlboxen and fw process the securityrole checks
        For Each controlbox As clsControlbox In Me.ControlboxList

            If controlbox.ID = intFKCBID Then

                isControlboxAvailableInControlboxList = enCommunicationErrors.FIRMWARE_REV_NOT_SUPPORTED

                For Each oFW As clsFirmware In controlbox.FirmwareList
                    If oFW.Revision = strFirmwareRev Then
                        Return enCommunicationErrors.OK
                    End If
                Next
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Check if Controlbox Type is available in the Controlbox List
    ''' </summary>
    ''' <param name="oCBType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isControlboxTypeAvailableInCBList(oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice, Optional ByRef intControlboxID As Integer = -1) As Boolean Implements ISessionData.isControlboxTypeAvailableInCBList
        isControlboxTypeAvailableInCBList = False
        For Each controlbox As clsControlbox In Me.ControlboxList
            If controlbox.DeviceTypeEn = oCBType Then
                intControlboxID = controlbox.ID
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' Is current user LD-member?
    ''' </summary>
    ''' <returns>True: User is/has LD member; False: No LD member.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsLDMember() As Boolean Implements ISessionData.IsLDMember
        Get
            If SecurityRole IsNot Nothing Then
                Return SecurityRole.IsLD
            Else
                Return Customer.LDSC
            End If
        End Get
    End Property

    Public ReadOnly Property IsCCLT() As Boolean Implements ISessionData.IsCCLT
        Get
            If IsLDMember Then
                Return False
            ElseIf Me.Customer IsNot Nothing Then
                Return Me.Customer.CCLT
            Else
                Return False
            End If


        End Get
    End Property

    Public ReadOnly Property IsPrimaryCustomerLDMember() As Boolean
        Get
            If PrimaryCustomer IsNot Nothing Then
                Return PrimaryCustomer.LDSC
            Else
                Return False
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property IsDiagnosticsModeActive() As Boolean Implements ISessionData.IsDiagnosticsModeActive
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Class Property"

    Private _XMLZipFileHandler As clsXmlZipFileHandler = New clsXmlZipFileHandler(Me)
    Public Property XMLZipFileHandler() As clsXmlZipFileHandler Implements ISessionData.XMLZipFileHandler
        Get
            Return _XMLZipFileHandler
        End Get
        Set(value As clsXmlZipFileHandler)
            _XMLZipFileHandler = value
        End Set
    End Property

    Private _BigFlatTable As clsBigFlatTable
    Public Property BigFlatTable() As clsBigFlatTable Implements ISessionData.BigFlatTable
        Get
            Return _BigFlatTable
        End Get
        Set(value As clsBigFlatTable)
            _BigFlatTable = value
        End Set
    End Property

    Public Property SWSettings() As Dictionary(Of enSWSettingKey, clsSoftwareSettings)
        Get
            Return _SWSettings
        End Get
        Set(value As Dictionary(Of enSWSettingKey, clsSoftwareSettings))
            _SWSettings = value
        End Set
    End Property
    Private _SWSettings As New Dictionary(Of enSWSettingKey, clsSoftwareSettings)

#End Region

#Region "Application settings"
    Public Shared Property ApplicationSettingsList() As List(Of clsApplicationSetting)
        Get
            Return _ApplicationSettingsList
        End Get
        Set(value As List(Of clsApplicationSetting))
            _ApplicationSettingsList = value
        End Set
    End Property
    Private Shared _ApplicationSettingsList As New List(Of clsApplicationSetting)


    Public Shared Property CurrentCustomerApplicationSettings() As Dictionary(Of enApplicationElement, clsApplicationSetting)
        Get
            Return _CurrentCustomerApplicationSettings
        End Get
        Set(value As Dictionary(Of enApplicationElement, clsApplicationSetting))
            _CurrentCustomerApplicationSettings = value
        End Set
    End Property
    Private Shared _CurrentCustomerApplicationSettings As New Dictionary(Of enApplicationElement, clsApplicationSetting)

    Public Shared Function isApplicationSettingDefined(oApplicationElement As enApplicationElement) As Boolean
        Return CurrentCustomerApplicationSettings.ContainsKey(oApplicationElement)
    End Function
    Public Shared Function isFunctionAllowedForApplication(oApplication As enApplication, oApplicationElement As enApplicationElement) As Boolean
        isFunctionAllowedForApplication = False
        Try
            If isApplicationSettingDefined(oApplicationElement) Then
                Dim oAppSetting As clsApplicationSetting = getApplicationSetting(oApplicationElement)
                Return (oAppSetting IsNot Nothing) AndAlso oAppSetting.isApplicationSet(oApplication) AndAlso CBool(oAppSetting.Value)
            End If
        Catch ex As Exception
            isFunctionAllowedForApplication = False
        End Try
    End Function
    Public Shared Function getApplicationSetting(oApplicationElement As enApplicationElement) As clsApplicationSetting
        If CurrentCustomerApplicationSettings.ContainsKey(oApplicationElement) Then
            Return CurrentCustomerApplicationSettings(oApplicationElement)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Sub setCustomerApplicationSettings(oCustomer As clsCustomer)
        Dim oCustomerApplicationSettings As New Dictionary(Of enApplicationElement, clsApplicationSetting)
        For Each oApplicationSetting As clsApplicationSetting In ApplicationSettingsList
            If oApplicationSetting.FK_CustomerID = oCustomer.ID Then
                If Not oCustomerApplicationSettings.ContainsKey(oApplicationSetting.ApplicationElementKeyEn) Then
                    oCustomerApplicationSettings.Add(oApplicationSetting.ApplicationElementKeyEn, oApplicationSetting)
                End If
            End If
        Next

        CurrentCustomerApplicationSettings = oCustomerApplicationSettings

    End Sub


#End Region

#Region "Customer"
    Public Property Customers() As List(Of clsCustomer)
        Get
            Return _Customers
        End Get
        Set(value As List(Of clsCustomer))
            _Customers = value
        End Set
    End Property
    Private _Customers As New List(Of clsCustomer)

    Public Sub setDefaultCustomer()
        'check if LD_SC is present
        Dim bFoundCustomer As Boolean = False
        'First try to find LD_SC customer
        Dim strCustomerKey As String = "0000"
        Dim oCustomer As clsCustomer = Nothing
        bFoundCustomer = setCustomerFromCustomerKey(strCustomerKey, oCustomer)

        If Not bFoundCustomer AndAlso (Customers IsNot Nothing) Then
            'Try to find a LD customer
            For Each dbCustomer As clsCustomer In Customers
                If (Not dbCustomer.LDSC) And (dbCustomer.FK_BrandingID = 2) Then
                    setCustomer(dbCustomer)
                    bFoundCustomer = True
                    Exit For
                End If
            Next
        End If

        If Not bFoundCustomer Then
            If Customers Is Nothing Then
                Me.Customers = New List(Of clsCustomer)
            End If

            Dim oDefaultCustomer = New clsCustomer()
            oDefaultCustomer.CustomerKey = "0000"
            oDefaultCustomer.FK_BrandingID = 2
            oDefaultCustomer.CustomerName = "Default"
            oDefaultCustomer.LDSC = False
            oDefaultCustomer.Branding = getBranding(oDefaultCustomer.FK_BrandingID)
            Me.Customers.Add(oDefaultCustomer)
            setCustomer(oDefaultCustomer)

        End If

    End Sub


    Public Sub setCustomer(oCustomer As clsCustomer)
        Me._oCustomer = oCustomer

        If Not Me._oCustomer.LDSC Then
            'Set Activated Application Settings for the current Customer in case that the active customer is changed
            setCustomerApplicationSettings(Me._oCustomer)
        End If

    End Sub

    ''' <summary>
    ''' Try to find a non-LD customer with the specified CustomerKey
    ''' </summary>
    ''' <param name="strCustomerKey">CustomerKey of a customer which should be searched for</param>
    ''' <param name="oFoundCustomer">Customer which is found with search </param>
    ''' <returns>Customer found</returns>
    Public Function getCustomerFromCustomerKey(strCustomerKey As String, ByRef oFoundCustomer As clsCustomer) As Boolean
        getCustomerFromCustomerKey = False
        For Each oCustomer As clsCustomer In Customers
            If (Not oCustomer.LDSC) AndAlso (oCustomer.CustomerKey = strCustomerKey) Then
                oFoundCustomer = oCustomer
                Return True
            End If
        Next
    End Function


    ''' <summary>
    ''' Try to find a customer with the specified CustomerKey
    ''' </summary>
    ''' <param name="strCustomerKey">CustomerKey of a customer which should be searched for</param>
    ''' <param name="oFoundCustomer">Customer which is found with search </param>
    ''' <returns>Customer found</returns>
    Public Function setCustomerFromCustomerKey(strCustomerKey As String, Optional ByRef oFoundCustomer As clsCustomer = Nothing) As Boolean
        setCustomerFromCustomerKey = False
        If Customers IsNot Nothing Then
            For Each oCustomer As clsCustomer In Customers
                If oCustomer.CustomerKey = strCustomerKey Then
                    setCustomer(oCustomer)
                    oFoundCustomer = oCustomer
                    Return True
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Gibt aktuellen Kunden (Besitzer) zurück
    ''' </summary>
    ''' <value>Aktueller Kunde (gesetzt aus Login view)</value>
    ''' <returns>Aktueller Kunde</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Customer() As clsCustomer Implements ISessionData.Customer
        Get
            If _oCustomer Is Nothing Then
                setDefaultCustomer()
            End If
            Return _oCustomer
        End Get
    End Property
    Public Property PrimaryCustomer() As clsCustomer
        Get
            If _oPrimaryCustomer Is Nothing Then
                _oPrimaryCustomer = Customer
            End If
            Return _oPrimaryCustomer
        End Get
        Set(value As clsCustomer)
            _oPrimaryCustomer = value
        End Set
    End Property

#End Region

#Region "Branding"
    Public Property Brandings() As List(Of clsBranding) Implements ISessionData.Brandings
        Get
            Return _Brandings
        End Get
        Set(value As List(Of clsBranding))
            _Brandings = value
        End Set
    End Property
    Private _Brandings As New List(Of clsBranding)

    ''' <summary>
    ''' Gets current Brandings
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getBranding() As clsBranding Implements ISessionData.getBranding
        getBranding = getBranding(Customer)
    End Function

    ''' <summary>
    ''' Get Branding from customer
    ''' </summary>
    ''' <param name="oCustomer">customer</param>
    ''' <returns>Branding</returns>
    ''' <remarks></remarks>
    Public Function getBranding(ByVal oCustomer As clsCustomer) As clsBranding Implements ISessionData.getBranding
        getBranding = Nothing
        For Each oItem As clsBranding In Brandings
            If (oCustomer.FK_BrandingID = 0) Or (oCustomer.FK_BrandingID = -1) Then
                If oItem.BrandingEn = enBranding.LD Then
                    Return oItem
                End If
            Else
                If oItem.ID = oCustomer.FK_BrandingID Then
                    Return oItem
                End If
            End If
        Next

        If getBranding Is Nothing Then
            'create empty minimal branding object
            getBranding = New clsBranding()
            'take ld as default
            getBranding.BrandingEn = enBranding.LD
        End If

    End Function

    ''' <summary>
    ''' Hole Branding über Custmer
    ''' </summary>
    ''' <param name="intBrandingID">intBrandingID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getBranding(ByVal intBrandingID As Integer) As clsBranding Implements ISessionData.getBranding
        getBranding = Nothing
        For Each oItem As clsBranding In Brandings
            If oItem.ID = intBrandingID Then
                Return oItem
            End If
        Next

        If getBranding Is Nothing Then
            'create empty minimal branding object
            getBranding = New clsBranding()
            'take ld as default
            getBranding.BrandingEn = enBranding.LD
        End If

    End Function

    ''' <summary>
    ''' Hole Branding
    ''' </summary>
    ''' <param name="oEnBranding">EnBranding</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getBranding(ByVal oEnBranding As enBranding) As clsBranding Implements ISessionData.getBranding
        getBranding = Nothing
        For Each oItem As clsBranding In Brandings
            If oItem.BrandingEn = oEnBranding Then
                Return oItem
            End If
        Next

        If getBranding Is Nothing Then
            'create empty minimal branding object
            getBranding = New clsBranding()
            getBranding.ID = -1
            'take ld as default
            getBranding.BrandingEn = enBranding.LD
        End If

    End Function


#End Region

#Region "Class Controlbox"

    ''' <summary>
    ''' Gibt aus Datenbank gelesene Liste der Geräten zurück, die von Instanziierungszeit des Geräts sich nicht geändert hat.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ControlboxList As List(Of clsControlbox)
        Get
            Return _lstControlbox
        End Get
        Set(value As List(Of clsControlbox))
            _lstControlbox = value
            setDefaultControlbox()
        End Set
    End Property

    ''' <summary>
    ''' Gibt aus Datenbank gelesene Liste der Geräten zurück, die von Instanziierungszeit des Geräts sich nicht geändert hat.
    ''' </summary>
    ''' <remarks>Includes all controlbox e.g. type 20 and 30 and 50</remarks>
    Public Property ControlboxListAll As List(Of clsControlbox)
        Get
            Return _lstAllControlbox
        End Get
        Set(value As List(Of clsControlbox))
            _lstAllControlbox = value
            setDefaultControlbox()
        End Set
    End Property

#Region "Set Controlbox"

    ''' <summary>
    ''' Setzt ein aktüllen CB eins aus der CB Liste
    ''' </summary>
    ''' <param name="intControlboxID"></param>
    ''' <remarks></remarks>
    Public Function setControlbox(ByVal intControlboxID As Integer, Optional ByVal bIncludeUnsupportedCBType As Boolean = False) As Boolean Implements ISessionData.setControlbox
        setControlbox = False
        'filter available controlbox
        Dim lstCB As List(Of clsControlbox) = ControlboxList
        If bIncludeUnsupportedCBType Then
            lstCB = ControlboxListAll
        End If
        For Each oCB As clsControlbox In lstCB
            If oCB.ID = intControlboxID Then
                setControlbox(oCB)
                Return True
            End If
        Next
    End Function


    Public Sub setControlbox(ByVal oControlbox As clsControlbox) Implements ISessionData.setControlbox
        If _oCB IsNot oControlbox Then
            _oCB = oControlbox
            'Gui updaten
            updateGUIDisplayUpdate_CBSwitch()
        End If
    End Sub

    ''' <summary>
    ''' Setzt ein aktüllen CB eins aus der CB Liste
    ''' </summary>
    ''' <param name="oCBType"></param>
    ''' <remarks></remarks>
    Public Function setControlbox(oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice, Optional ByVal bIncludeUnsupportedCBType As Boolean = False) As Boolean Implements ISessionData.setControlbox
        setControlbox = False
        'filter available controlbox
        Dim lstCB As List(Of clsControlbox) = ControlboxList
        If bIncludeUnsupportedCBType Then
            lstCB = ControlboxListAll
        End If

        For Each oCB As clsControlbox In lstCB
            If oCB.DeviceTypeEn = oCBType Then
                setControlbox(oCB)
                Return True
            End If
        Next
    End Function

#End Region

#Region "Query Controlbox"


    ''' <summary>
    ''' Setzt default CB ohne die Parameterstruktur zu löschen.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setDefaultControlbox() As Boolean Implements ISessionData.setDefaultControlbox
        setDefaultControlbox = False
        If Me.ControlboxList.Count > 0 Then
            _oCB = Me.ControlboxList(0)
            setDefaultControlbox = True
        End If
    End Function


    ''' <summary>
    ''' Gibt aktuellen Geräte (Besitzer) zurück
    ''' </summary>
    ''' <value>Aktueller Geräte (gesetzt aus Login view)</value>
    ''' <returns>Aktueller Geräte</returns>
    ''' <remarks></remarks>
    Public Function getControlbox() As clsControlbox Implements ISessionData.getControlbox
        If Me._oCB Is Nothing Then
            setDefaultControlbox()
        End If
        Return Me._oCB
    End Function

    ''' <summary>
    ''' Query Controlbox with specified CBID
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getControlbox(ByVal intCBID As Integer, Optional ByVal bIncludeUnsupportedCBType As Boolean = False) As clsControlbox Implements ISessionData.getControlbox
        'filter available controlbox
        Dim lstCB As List(Of clsControlbox) = ControlboxList
        If bIncludeUnsupportedCBType Then
            lstCB = ControlboxListAll
        End If

        For Each oCB As clsControlbox In lstCB
            If oCB.ID = intCBID Then
                Return oCB
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Query Controlbox with specified Type
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getControlbox(oControlboxType As Global.GarroVik.Communication.Base.DataTypes.EDevice, Optional ByVal bIncludeUnsupportedCBType As Boolean = False) As clsControlbox Implements ISessionData.getControlbox

        'filter available controlbox
        Dim lstCB As List(Of clsControlbox) = ControlboxList
        If bIncludeUnsupportedCBType Then
            lstCB = ControlboxListAll
        End If

        For Each oCB As clsControlbox In lstCB
            If oCB.DeviceTypeEn = oControlboxType Then
                Return oCB
            End If
        Next
        Return Nothing
    End Function

    Public ReadOnly Property CurrentlySetControlboxInfo() As String
        Get
            Return getControlbox().getControlboxInfo() & " " & RevisionOfActiveFWRevision
        End Get
    End Property


#End Region

#End Region

#Region "isControlboxAvailable"

    ''' <summary>
    ''' Check if Controlbox Type is available in the Controlbox List
    ''' </summary>
    ''' <param name="oCBType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isControlboxAvailable(ByVal oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice) As enCommunicationErrors Implements ISessionData.isControlboxAvailable
        isControlboxAvailable = enCommunicationErrors.OK
        If Not isControlboxTypeAvailableInCBList(oCBType) Then
            'wrong controlbox
            isControlboxAvailable = enCommunicationErrors.WRONG_CONTROLBOX_TYPE_ERROR
        End If
    End Function
#End Region

#Region "Class Firmware"
    Public Property CBFWMappings() As List(Of clsCBFWMapping)
        Get
            Return _CBFWMappings
        End Get
        Set(value As List(Of clsCBFWMapping))
            _CBFWMappings = value
        End Set
    End Property
    Private _CBFWMappings As List(Of clsCBFWMapping)

    ''' <summary>
    ''' Aktuell verwendete Firmware
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property Firmware() As clsFirmware
        Get
            Return _Firmware
        End Get
        Set(value As clsFirmware)
            _Firmware = value
        End Set
    End Property
    Private _Firmware As clsFirmware

    ''' <summary>
    ''' Hole Liste der Firmwares im Datenbank für aktuelle Controlbox 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getFirmwareList(Optional ByVal bIncludeSubFWRevisionsFWInterlock As Boolean = False) As List(Of clsFirmware)
        If bIncludeSubFWRevisionsFWInterlock Then
            Return getAllFirmwareListFWInterlock()
        Else
            Return getAllMainFirmwareList()
        End If
    End Function


    ''' <summary>
    ''' Hole Liste der Firmwares im Datenbank für aktuelle Controlbox 
    ''' </summary>
    ''' <remarks></remarks>
    Private Function getAllMainFirmwareList() As List(Of clsFirmware)
        Return getControlbox().FirmwareList
    End Function

    ''' <summary>
    ''' Hole Liste der Firmwares im Datenbank für aktuelle Controlbox (alle sub firmware revs included)
    ''' </summary>
    ''' <remarks></remarks>
    Private Function getAllFirmwareListFWInterlock() As List(Of clsFirmware)
        Return getControlbox().AllFirmwareListFWInterlock
    End Function

    ''' <summary>
    ''' Liest neueste Fw Revision aus der Datenbank
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getRevisionOfLatestFirmware() As String
        getRevisionOfLatestFirmware = ""

        If getControlbox() Is Nothing Then
            Return "0.0.0"
        Else
            Try
                Dim oFWLatest As clsFirmware = Nothing

                If getControlbox().getLatestFWRevision(oFWLatest) Then
                    getRevisionOfLatestFirmware = oFWLatest.RevisionDisplayParsed
                Else
                    getRevisionOfLatestFirmware = "0.0.0"
                End If

            Catch ex As Exception

                'Set current Firmware to 0.0.0 if no CB is connected
                If getFirmware() IsNot Nothing Then
                    getRevisionOfLatestFirmware = getFirmware().RevisionDisplayParsed
                Else
                    getRevisionOfLatestFirmware = "0.0.0"
                End If
            End Try
            Return getRevisionOfLatestFirmware
        End If

    End Function


    ''' <summary>
    ''' Setzt eine Firmware
    ''' </summary>
    ''' <param name="strFWRevision"></param>
    ''' <param name="bFWInterlockSubFWRevs">True: Include sub firmware revs for parameter interlock</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setFirmware(ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.setFirmware
        'Führende 0en (leading zeros) entfernen
        strFWRevision = clsFirmware.getFormattedRevisionString(strFWRevision)

        For Each oFW As clsFirmware In getFirmwareList(bFWInterlockSubFWRevs)

            If oFW.Revision = strFWRevision Then
                'set correct controlbox first
                setControlbox(oFW.FK_ControlboxID)
                Return setFirmware(oFW, bFWInterlockSubFWRevs)
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Prüft, ob die aktuell geladene Firmware mit diesen Revisionsstand ist
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareActive(ByVal strFWRevision As String) As Boolean
        'Führende 0en (leading zeros) entfernen
        strFWRevision = clsFirmware.getFormattedRevisionString(strFWRevision)
        Return (getFirmware().Revision = strFWRevision)
    End Function

    ''' <summary>
    ''' Check that controlbox TypeId is active and is flashing with right fw revision
    ''' </summary>
    ''' <param name="intCBID"></param>
    ''' <param name="strFWRevision"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareActive(intCBID As Integer, strFWRevision As String) As Boolean
        Dim oCB As clsControlbox = getControlbox(intCBID)
        Return isFirmwareActive(oCB, strFWRevision)
    End Function

    ''' <summary>
    ''' Check that controlbox TypeId is active and is flashing with right fw revision
    ''' </summary>
    ''' <param name="oCB"></param>
    ''' <param name="strFWRevision"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareActive(oCB As clsControlbox, strFWRevision As String) As Boolean
        isFirmwareActive = False
        If oCB Is getControlbox() Then
            Return isFirmwareActive(strFWRevision)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Prüft, ob diese Firmware available und aktiv ist
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailable(ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.isFirmwareAvailable
        'Führende 0en (leading zeros) entfernen
        strFWRevision = clsFirmware.getFormattedRevisionString(strFWRevision)
        For Each oFW As clsFirmware In getFirmwareList(bFWInterlockSubFWRevs)
            If oFW.Revision = strFWRevision Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Prüft, ob diese Firmware available und aktiv ist
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailable(ByVal intCBID As Integer, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.isFirmwareAvailable
        Dim oCB As clsControlbox = getControlbox(intCBID)
        Return isFirmwareAvailable(oCB, strFWRevision, bFWInterlockSubFWRevs)
    End Function

    ''' <summary>
    ''' Prüft, ob diese Firmware available und aktiv ist
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailable(oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.isFirmwareAvailable
        Dim oCB As clsControlbox = getControlbox(oCBType)
        Return isFirmwareAvailable(oCB, strFWRevision, bFWInterlockSubFWRevs)
    End Function

    ''' <summary>
    ''' Prüft, ob diese Firmware available und aktiv ist
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailable(oCB As clsControlbox, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.isFirmwareAvailable
        isFirmwareAvailable = False
        'Führende 0en (leading zeros) entfernen
        strFWRevision = clsFirmware.getFormattedRevisionString(strFWRevision)

        If Not oCB Is Nothing Then
            Dim lstFW As List(Of clsFirmware)

            If bFWInterlockSubFWRevs Then
                lstFW = oCB.AllFirmwareListFWInterlock
            Else
                lstFW = oCB.FirmwareList
            End If
            If (Not (lstFW Is Nothing)) Then
                For Each oFW As clsFirmware In lstFW
                    If oFW.Revision = strFWRevision Then
                        Return True
                    End If
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' Prüft, ob diese Firmware available
    ''' </summary>
    ''' <param name="oFW">Firmware</param>
    ''' <param name="bFWInterlockSubFWRevs">bFWInterlockSubFWRevs</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailable(oFW As clsFirmware, Optional bFWInterlockSubFWRevs As Boolean = True) As Boolean Implements ISessionData.isFirmwareAvailable
        Return getFirmwareList(bFWInterlockSubFWRevs).Contains(oFW)
    End Function


    ''' <summary>
    ''' Prüft, ob diese Firmware available
    ''' </summary>
    ''' <param name="oFW">Firmware</param>
    ''' <param name="bFWInterlockSubFWRevs">bFWInterlockSubFWRevs</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailable(intCBID As Integer, oFW As clsFirmware, bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.isFirmwareAvailable
        Dim oCB As clsControlbox = getControlbox(intCBID)
        Return isFirmwareAvailable(oCB, oFW, bFWInterlockSubFWRevs)
    End Function


    ''' <summary>
    ''' Prüft, ob diese Firmware available
    ''' </summary>
    ''' <param name="oCB">Controlbox to check firmare revision</param>
    ''' <param name="oFW">Firmware</param>
    ''' <param name="bFWInterlockSubFWRevs">bFWInterlockSubFWRevs</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailable(oCB As clsControlbox, oFW As clsFirmware, bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.isFirmwareAvailable
        If oCB Is Nothing Then
            Return False
        End If

        Dim oFWList As List(Of clsFirmware)

        If bFWInterlockSubFWRevs Then
            oFWList = oCB.AllFirmwareListFWInterlock
        Else
            oFWList = oCB.FirmwareList
        End If

        If oFWList IsNot Nothing Then
            Return oFWList.Contains(oFW)
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Gibt angegbene Firmware zurück mit angegebene Controlboxtype and Firmware revision
    ''' </summary>
    ''' <param name="intControlboxID"></param>
    ''' <param name="strRevision"></param>
    ''' <param name="bFWInterlockSubFWRevs">True: Find sub firmware revision</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmware(ByVal intControlboxID As Integer, ByVal strRevision As String, ByVal bFWInterlockSubFWRevs As Boolean, ByRef oFirmware As clsFirmware) As Boolean
        If isFirmwareAvailable(intControlboxID, strRevision, bFWInterlockSubFWRevs) = True Then
            oFirmware = getFirmware(intControlboxID, strRevision, bFWInterlockSubFWRevs)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gibt angegbene Firmware zuück direkt aus der Firmwareliste.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmware(ByVal strRevision As String, ByVal bFWInterlockSubFWRevs As Boolean, ByRef oFirmware As clsFirmware) As Boolean
        If isFirmwareAvailable(strRevision, bFWInterlockSubFWRevs) Then
            oFirmware = getFirmware(strRevision, bFWInterlockSubFWRevs)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gibt Liste der Firmwares in der aktuell gewählten Controlbox auslesen
    ''' </summary>
    ''' <param name="bIncludeSubFWRevisionsFWInterlock">True: Include sub firmware revs for parameter interlock</param>
    ''' <returns>Liste der Firmwares</returns>
    ''' <remarks></remarks>
    Public Function getFWRevisions(Optional ByVal bIncludeSubFWRevisionsFWInterlock As Boolean = False, Optional ByVal strRemoveRev As String = "") As List(Of clsFirmware)
        Dim oListFW As List(Of clsFirmware) = getFirmwareList(bIncludeSubFWRevisionsFWInterlock)
        Dim oReturnList As New List(Of clsFirmware)

        'Leere zurückgegebene firmwarelist filtern
        For Each oFW As clsFirmware In oListFW
            If (strRemoveRev <> "" And oFW.Revision = strRemoveRev) Then
                'skip a specified rev. from list
            Else
                'add fw to return list
                oReturnList.Add(oFW)
            End If
        Next
        If (oReturnList Is Nothing) OrElse (oReturnList.Count = 0) Then
            'if following code has problems use old behavior
            oReturnList = oListFW
        End If

        Return oReturnList
    End Function

    Public Function setFirmwareInterlockBranch(oFW As clsFirmware) As Boolean
        Return setFirmwareInterlockBranch(oFW.Revision)
    End Function

    ''' <summary>
    ''' Zusetzender Firmware innerhalb gleicher Parameterstruktur
    ''' </summary>
    ''' <param name="strFWRevision"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setFirmwareInterlockBranch(strFWRevision As String) As Boolean
        setFirmwareInterlockBranch = False
        Dim oFW As clsFirmware = getFirmwareInterlockBranch(strFWRevision)
        If Not oFW Is Nothing Then
            Dim bOK As Boolean = False
            'Switch Controlbox
            bOK = setControlbox(oFW.FK_ControlboxID)
            If bOK Then
                Me.Firmware = oFW 'update active firmware
                updateGUIDisplayUpdate_CBSwitch()
            End If

            Return bOK
        End If
    End Function

    ''' <summary>
    ''' Zusetzender Firmware innerhalb gleicher Parameterstruktur
    ''' </summary>
    ''' <param name="intFirmwareID">intFirmwareID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setFirmwareInterlockBranch(intFirmwareID As Integer) As Boolean
        setFirmwareInterlockBranch = False
        Dim oFW As clsFirmware = getFirmwareInterlockBranch(intFirmwareID)
        If Not oFW Is Nothing Then
            Dim bOK As Boolean = False
            'Switch Controlbox
            bOK = setControlbox(oFW.FK_ControlboxID)
            If bOK Then
                Me.Firmware = oFW 'update active firmware
                updateGUIDisplayUpdate_CBSwitch()
            End If

            Return bOK
        End If
    End Function


    ''' <summary>
    ''' Hole Firmware zu um von aktueller Firmware zu andere Firmware zu schalten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmwareInterlockBranch(oFW As clsFirmware) As clsFirmware
        Return getFirmwareInterlockBranch(oFW.Revision)
    End Function


    ''' <summary>
    ''' Hole Firmware zu um von aktueller Firmware zu andere Firmware zu schalten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmwareInterlockBranch(ByVal strFWRevision As String) As clsFirmware
        Dim oCurrentFW As clsFirmware = getFirmware()
        getFirmwareInterlockBranch = Nothing
        If oCurrentFW Is Nothing Then Return Nothing
        Dim oFirmawareEnd As clsFirmware = oCurrentFW.FWInterlockEndpoint
        If oFirmawareEnd.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock Then
            Dim bEndLoop As Boolean = False
            Do
                If oFirmawareEnd.Revision = strFWRevision Then
                    getFirmwareInterlockBranch = oFirmawareEnd
                    Exit Do
                Else
                    If Not oFirmawareEnd.IsFWInterlockBase Then
                        'change to base firmware
                        oFirmawareEnd = oFirmawareEnd.FWInterlockPrecursor
                    Else
                        bEndLoop = True
                    End If
                End If
            Loop Until bEndLoop
        End If
    End Function


    ''' <summary>
    ''' Hole Firmware zu um von aktueller Firmware zu andere Firmware zu schalten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmwareInterlockBranch(ByVal intFirmwareID As Integer) As clsFirmware
        Dim oCurrentFW As clsFirmware = getFirmware()
        getFirmwareInterlockBranch = Nothing
        If oCurrentFW Is Nothing Then Return Nothing
        Dim oFirmawareEnd As clsFirmware = oCurrentFW.FWInterlockEndpoint
        If oFirmawareEnd.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock Then
            Dim bEndLoop As Boolean = False
            Do
                If oFirmawareEnd.ID = intFirmwareID Then
                    getFirmwareInterlockBranch = oFirmawareEnd
                    Exit Do
                Else
                    If Not oFirmawareEnd.IsFWInterlockBase Then
                        'change to base firmware
                        oFirmawareEnd = oFirmawareEnd.FWInterlockPrecursor
                    Else
                        bEndLoop = True
                    End If
                End If
            Loop Until bEndLoop
        End If
    End Function


    ''' <summary>
    ''' Prüft, ob diese Firmware available
    ''' </summary>
    ''' <param name="oFW">Firmware</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailableFWInterlockBranch(oFW As clsFirmware) As Boolean
        Return (getFirmwareInterlockBranch(oFW.Revision) IsNot Nothing)
    End Function

    ''' <summary>
    ''' Prüft, ob diese Firmware available
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFirmwareAvailableFWInterlockBranch(strFWRevision As String) As Boolean
        Return (getFirmwareInterlockBranch(strFWRevision) IsNot Nothing)
    End Function


    ''' <summary>
    ''' Query Firmware object with firmware ID
    ''' </summary>
    ''' <param name="intFirmwareID">Firmware ID</param>
    ''' <param name="bFWInterlockSubFWRevs">True: Include sub firmware revs (eg. 11.0) for parameter interlock</param>
    ''' <returns>Firmware</returns>
    ''' <remarks></remarks>
    Public Function getFirmware(intFirmwareID As Integer, bFWInterlockSubFWRevs As Boolean) As clsFirmware Implements ISessionData.getFirmware
        For Each oFW As clsFirmware In getFirmwareList(bFWInterlockSubFWRevs)
            If oFW.ID = intFirmwareID Then
                Return oFW
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Query Firmware object with firmware revision
    ''' </summary>
    ''' <param name="strFWRevision">Firmware revision</param>
    ''' <param name="bFWInterlockSubFWRevs">True: Include sub firmware revs (eg. 11.0) for parameter interlock</param>
    ''' <returns>Firmware or Nothing</returns>
    ''' <remarks></remarks>
    Public Function getFirmware(ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware Implements ISessionData.getFirmware
        'Führende 0en entfernen (leading zeros).
        strFWRevision = clsFirmware.getFormattedRevisionString(strFWRevision)
        For Each oFW As clsFirmware In getFirmwareList(bFWInterlockSubFWRevs)
            If oFW.Revision = strFWRevision Then
                Return oFW
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Query firmware from specified controlbox and firmware revision
    ''' </summary>
    ''' <param name="oCB">Controlbox</param>
    ''' <param name="strFWRevision">Firmware revision</param>
    ''' <param name="bFWInterlockSubFWRevs">True: Include sub firmware revs (eg. 11.0) for parameter interlock</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmware(oCB As clsControlbox, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware Implements ISessionData.getFirmware
        'Führende 0en (leading zeros) entfernen
        strFWRevision = clsFirmware.getFormattedRevisionString(strFWRevision)

        If isFirmwareAvailable(oCB, strFWRevision, bFWInterlockSubFWRevs) Then
            Dim lstFW As List(Of clsFirmware)

            If bFWInterlockSubFWRevs Then
                lstFW = oCB.AllFirmwareListFWInterlock
            Else
                lstFW = oCB.FirmwareList
            End If

            If lstFW IsNot Nothing Then
                For Each oFW As clsFirmware In lstFW
                    If oFW.Revision = strFWRevision Then
                        Return oFW
                    End If
                Next
            End If
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Query firmware from specified controlbox and firmware revision
    ''' </summary>
    ''' <param name="intCBID">Controlbox ID</param>
    ''' <param name="strFWRevision">Firmware revision</param>
    ''' <param name="bFWInterlockSubFWRevs">True: Include sub firmware revs (eg. 11.0) for parameter interlock</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmware(intCBID As Integer, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware Implements ISessionData.getFirmware
        'Führende 0en (leading zeros) entfernen
        strFWRevision = clsFirmware.getFormattedRevisionString(strFWRevision)

        If isFirmwareAvailable(intCBID, strFWRevision, bFWInterlockSubFWRevs) Then

            Dim oCB As clsControlbox = getControlbox(intCBID)
            Return getFirmware(oCB, strFWRevision, bFWInterlockSubFWRevs)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Gibt aktuell angezeigt Firmware zurück
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmware() As clsFirmware Implements ISessionData.getFirmware
        If Firmware Is Nothing AndAlso getControlbox() IsNot Nothing Then
            Dim oFWLatest As clsFirmware = Nothing
            If getControlbox().getLatestFWRevision(oFWLatest) Then
                Return oFWLatest
            End If
        End If
        Return Firmware
    End Function

    ''' <summary>
    ''' Gibt aktuell angezeigt Firmware zurück  (beim FWInterlock kann man angeben welche Firmware zurückgegebene werden soll).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFirmware(oFWInterlockFWSelection As ObjectData.enFWInterlockFWSelection) As clsFirmware Implements ISessionData.getFirmware
        If Firmware Is Nothing AndAlso getControlbox() IsNot Nothing Then
            Dim oFWLatest As clsFirmware = Nothing
            If getControlbox().getLatestFWRevision(oFWLatest) Then
                Firmware = oFWLatest
            End If
        End If
        If (Not Firmware Is Nothing) AndAlso (Firmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
            'adapt firmware everytime it is queried if there is a parameterinterlock
            Select Case oFWInterlockFWSelection
                Case ObjectData.enFWInterlockFWSelection.ActualFW
                    'do nothing
                Case ObjectData.enFWInterlockFWSelection.BaseFW
                    Firmware = Firmware.FWInterlockBase
                Case ObjectData.enFWInterlockFWSelection.EndPointFW
                    Firmware = Firmware.FWInterlockEndpoint
                Case ObjectData.enFWInterlockFWSelection.CurrentLocalParameterFW
                    'Achtung, kann auch die Original FW sein
                    If Firmware.HasFWInterlockCurrentLCL Then
                        Firmware = Firmware.FWInterlockCurrentLCL
                    End If

                Case ObjectData.enFWInterlockFWSelection.DefinedLocalParameterFW
                    If Firmware.HasFWInterlockLCL Then
                        Firmware = Firmware.FWInterlockLCL
                    End If
            End Select
        End If
        Return Firmware
    End Function

    ''' <summary>
    ''' Setzt Firmware
    ''' </summary>
    ''' <param name="oFW">Firmware</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setFirmware(oFW As clsFirmware, bFWInterlockSubFWRevs As Boolean) As Boolean Implements ISessionData.setFirmware
        For Each oFWTemp As clsFirmware In getFirmwareList(bFWInterlockSubFWRevs)
            If oFWTemp.ID = oFW.ID Then
                If setControlbox(oFW.FK_ControlboxID) Then
                    Me.Firmware = oFW 'update active firmware
                    updateGUIDisplayUpdate_CBSwitch()
                    Return True
                End If
                Return False
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Revision of active firmware revision
    ''' </summary>
    ''' <returns>Version of current firmware revision as string or "0.0.0" if no firmware is set</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RevisionOfActiveFWRevision() As String
        Get
            Dim oFW As clsFirmware = Me.getFirmware()

            If oFW Is Nothing Then
                Return "0.0.0"
            Else
                Return oFW.RevisionDisplayParsed
            End If
        End Get
    End Property

    ''' <summary>
    ''' Ermittelt die letzte Firmware aus der Fimareliste (die zületzt von Studio gelesene Firmware)
    ''' </summary>
    ''' <param name="arFirmwareRevs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getIndexOfLatestFWRevision(ByRef arFirmwareRevs() As clsFirmware) As Integer

        Dim intMainIndex As Integer = 0
        Dim intSubIndex As Integer = 0
        Dim intTempMainIndex As Integer = 0
        Dim intTempSubIndex As Integer = 0
        Dim arNewFW As String()
        Dim intReturnIndex As Integer = 0
        Dim intArrayIndex As Integer = 0

        For Each oItem As clsFirmware In arFirmwareRevs
            arNewFW = oItem.Revision.Split(CType(".", Char))
            If arNewFW.Length >= 1 Then
                intTempMainIndex = CType(arNewFW(0), Integer)
                intTempSubIndex = If(arNewFW.Length > 1, CType(arNewFW(1), Integer), 0)

                'Change main revision
                If intTempMainIndex > intMainIndex Then
                    intMainIndex = intTempMainIndex
                    intSubIndex = intTempSubIndex
                    intReturnIndex = intArrayIndex
                ElseIf (intTempMainIndex = intMainIndex) AndAlso (intTempSubIndex >= intSubIndex) Then
                    'Change sub revision
                    intMainIndex = intTempMainIndex
                    intSubIndex = intTempSubIndex
                    intReturnIndex = intArrayIndex
                End If
            End If
            intArrayIndex += 1
        Next
        Return intReturnIndex

    End Function
#End Region

#Region "MetadataTemplate"
    Public Shared Property MetadataTemplateList() As List(Of clsMetadataTemplate)
        Get
            Return _lstMetadataTemplate
        End Get
        Set(value As List(Of clsMetadataTemplate))
            _lstMetadataTemplate = value
            dicMetadataTemplate = New Dictionary(Of ObjectData.enParameterStructureType, Dictionary(Of enMetadataScope, List(Of clsMetadataTemplate)))
            For Each oMT As clsMetadataTemplate In _lstMetadataTemplate
                If Not dicMetadataTemplate.ContainsKey(oMT.ParameterStructureEn) Then
                    dicMetadataTemplate.Add(oMT.ParameterStructureEn, New Dictionary(Of enMetadataScope, List(Of clsMetadataTemplate)))
                End If

                If Not dicMetadataTemplate(oMT.ParameterStructureEn).ContainsKey(oMT.MetadataScopeEn) Then
                    dicMetadataTemplate(oMT.ParameterStructureEn).Add(oMT.MetadataScopeEn, New List(Of clsMetadataTemplate))
                End If

                dicMetadataTemplate(oMT.ParameterStructureEn)(oMT.MetadataScopeEn).Add(oMT)
            Next
        End Set
    End Property

    Public Shared Function getMetadataTemplateList(oParameterStructureType As ObjectData.enParameterStructureType, oMetadataScope As enMetadataScope) As List(Of clsMetadataTemplate)
        If dicMetadataTemplate IsNot Nothing AndAlso dicMetadataTemplate.ContainsKey(oParameterStructureType) AndAlso dicMetadataTemplate(oParameterStructureType).ContainsKey(oMetadataScope) Then

            Return dicMetadataTemplate(oParameterStructureType)(oMetadataScope)
        Else
            Return Nothing
        End If
    End Function


#End Region


#Region "ListOfValue"
    ''List of values are globally set in all sessions
    Public Property ListOfValues() As List(Of clsPCListOfValueElement)
        Get
            Return _lstListOfValues
        End Get
        Set(value As List(Of clsPCListOfValueElement))
            _lstListOfValues = value
            generateListOfValueHashtable()
        End Set
    End Property
    Private _lstListOfValues As New List(Of clsPCListOfValueElement)

    ''' <summary>
    ''' Liefert eine Liste mit den gewünschten Listen of value
    ''' </summary>
    ''' <param name="intLOVPairID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getListOfValueList(ByVal intLOVPairID As Integer) As List(Of clsPCListOfValueElement)
        If Not dicListOfvalues Is Nothing Then
            If dicListOfvalues.ContainsKey(intLOVPairID) Then
                Return dicListOfvalues(intLOVPairID)
            Else
                Return New List(Of clsPCListOfValueElement)
            End If
        Else
            Return New List(Of clsPCListOfValueElement)
        End If
    End Function

    Private dicListOfvalues As New Dictionary(Of Integer, List(Of clsPCListOfValueElement))

    ''' <summary>
    ''' Generate Hashtables für Zugriff auf ListOfValues
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub generateListOfValueHashtable()
        dicListOfvalues = New Dictionary(Of Integer, List(Of clsPCListOfValueElement))
        For Each oLOV As clsPCListOfValueElement In ListOfValues

            If dicListOfvalues.ContainsKey(oLOV.PairID) Then
                dicListOfvalues(oLOV.PairID).Add(oLOV)
            Else
                Dim oNewLOVList As New List(Of clsPCListOfValueElement)
                oNewLOVList.Add(oLOV)
                dicListOfvalues.Add(oLOV.PairID, oNewLOVList)
            End If
        Next

    End Sub
#End Region

#Region "UserSticks"

    Public Property UserStickList() As List(Of clsUserstick) Implements ISessionData.UserStickList
        Get
            Return _UserstickList
        End Get
        Set(value As List(Of clsUserstick))
            _UserstickList = value
        End Set
    End Property
    Private _UserstickList As List(Of clsUserstick)


    Public ReadOnly Property UserStickSortedList() As SortedList(Of Integer, clsUserstick)
        Get
            Dim oUserstickList As New SortedList(Of Integer, clsUserstick)
            For Each oItem As clsUserstick In UserStickList
                oUserstickList.Add(oItem.ID, oItem)
            Next
            Return oUserstickList
        End Get
    End Property

#End Region

#Region "PC Parameter Common"

    ''' <summary>
    ''' Liste of alle PCParameterCommon links (e.g. for reset)
    ''' </summary>
    ''' <value>List of all PCParameterCommon object which are compatibel with controlbox and firmware rev</value>
    ''' <returns>List of PCParameterCommon</returns>
    ''' <remarks></remarks>
    Public Property PCParameterCommonListAll() As List(Of clsPCParamCommon)
        Get
            Return _PCParameterCommonListAll
        End Get
        Set(value As List(Of clsPCParamCommon))
            _PCParameterCommonListAll = value
        End Set
    End Property
    Private _PCParameterCommonListAll As List(Of clsPCParamCommon)

    ''' <summary>
    ''' Delete all PCParameterCommons in Hashtable
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub clearPCParameterCommonHashTable()
        dicPCParameterCommon = New Dictionary(Of Integer, clsPCParamCommon)
    End Sub

    ''' <summary>
    ''' Check if PCParameterCommon object is defined
    ''' </summary>
    ''' <param name="iPCCID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isPCParameterCommonDefined(iPCCID As Integer) As Boolean
        Return dicPCParameterCommon.ContainsKey(iPCCID)
    End Function

    ''' <summary>
    ''' fügt PCParameterCommon Beziehung zu Hashtable hinzu (denn von mehrere Objekte aus Datenbank wurde entscheidet, welche PC Parameter common anzuwenden ist)
    ''' </summary>
    ''' <param name="oPCCObj">PCParameterCommon die nach Mergevorgang anzuwenden ist</param>
    ''' <remarks></remarks>
    Public Sub addPCParameterCommonHT(oPCCObj As clsPCParamCommon)
        If Not dicPCParameterCommon.ContainsKey(oPCCObj.ID) Then
            dicPCParameterCommon.Add(oPCCObj.ID, oPCCObj)
        End If
    End Sub

    ''' <summary>
    ''' Gibt angegebene PCParamCommon aus dem Hashtable PCParamCommon zurück
    ''' </summary>
    ''' <param name="intPCCID">ID of PCParamCommon</param>
    ''' <returns>PCParamCommon</returns>
    ''' <remarks></remarks>
    Public Function getPCParameterCommonHT(intPCCID As Integer) As clsPCParamCommon Implements ISessionData.getPCParameterCommonHT
        getPCParameterCommonHT = Nothing
        If dicPCParameterCommon.ContainsKey(intPCCID) Then
            Return dicPCParameterCommon(intPCCID)
        Else
            Return Nothing
        End If
    End Function
#End Region

#Region "Class Security role"
    Public Sub New()
    End Sub

    Public Property SecurityRoles() As List(Of clsSecurityrole)
        Get
            Return _SecurityRoles
        End Get
        Set(value As List(Of clsSecurityrole))
            _SecurityRoles = value
        End Set
    End Property
    Private _SecurityRoles As New List(Of clsSecurityrole)


    ''' <summary>
    ''' Have user a SecurityRole?
    ''' </summary>
    ''' <returns>True: defined</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsSecurityRoleLoaded() As Boolean Implements ISessionData.IsSecurityRoleLoaded
        Get
            Return Not Me.SecurityRole Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Current Securityrole
    ''' </summary>
    ''' <returns>Securityrole</returns>
    ''' <remarks></remarks>
    Public Property SecurityRole() As clsSecurityrole Implements ISessionData.SecurityRole
        Get
            Return oSecurityRole
        End Get
        Set(value As clsSecurityrole)
            oSecurityRole = value

            'Set only for revert to form SecurityRoleBeforeSwitch. Never overwirte field!
            If Me.SecurityRoleBeforeUserSwitch Is Nothing Then
                Me.SecurityRoleBeforeUserSwitch = oSecurityRole
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds Security Role instance before a user switch
    ''' </summary>
    ''' <returns>Security Role instance</returns>
    ''' <remarks>Holds Security Role instance before a user switch</remarks>
    Public Property SecurityRoleBeforeUserSwitch() As clsSecurityrole
        Get
            Return oSecurityRoleBeforeUserSwitch
        End Get
        Set(value As clsSecurityrole)
            oSecurityRoleBeforeUserSwitch = value
        End Set
    End Property

    Public Function setSecurityRoleToFormerSecurityRole() As Boolean
        setSecurityRoleToFormerSecurityRole = False

        If SecurityRoleBeforeUserSwitch Is Nothing Then
            Return False
        End If
        'reset to original state
        SecurityRole = SecurityRoleBeforeUserSwitch
        Return True
    End Function

    ''' <summary>
    ''' Setzt current Securityrole mit Hilfe des Passphrase
    ''' </summary>
    ''' <param name="strPassphrase"></param>
    ''' <remarks></remarks>
    Public Function setSecurityRoleFromPassPhrase(ByVal strPassphrase As String) As Boolean
        Dim strHashedPassPhrase As String = clsCryptor.getMD5Hash(strPassphrase)
        setSecurityRoleFromPassPhrase = False
        If SecurityRoles Is Nothing Then
            Return False
        End If

        If SecurityRoleBeforeUserSwitch Is Nothing Then
            SecurityRoleBeforeUserSwitch = SecurityRole
        End If

        Dim bFound As Boolean = False
        For Each oSecurityRole As clsSecurityrole In SecurityRoles
            If oSecurityRole.UserPwd = strHashedPassPhrase Then
                'SR Lock
                SecurityRole = oSecurityRole
                bFound = True
                Exit For
            End If
        Next
        Return bFound
    End Function

    ''' <summary>
    ''' Setzt Primäre Customer und seine Security Role
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setPrimaryCustomerAndSecurityRole() As Boolean
        Return setCustomerAndSecurityRole(PrimaryCustomer)
    End Function

    ''' <summary>
    ''' Setzt neue Customer und seine Security Role
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setCustomerAndSecurityRole(oCustomer As clsCustomer) As Boolean
        Me.setCustomer(oCustomer)
        Return setSecurityRoleFromActiveCustomer()
    End Function

    ''' <summary>
    ''' Hole Security Role des aktuellen Benutzers
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setSecurityRoleFromActiveCustomer() As Boolean
        'Bei Controlboxanbindung müssen Security Role dynamisch geändert werden, um festzustellen, ob bestimmter Wert änderbar ist.
        setSecurityRoleFromActiveCustomer = False

        If Me.Customer IsNot Nothing Then
            setSecurityRoleFromActiveCustomer = setSecurityRoleFromCustomer(Customer)
        Else
            setSecurityRoleFromActiveCustomer = False
        End If

        If Not setSecurityRoleFromActiveCustomer Then
            setDefaultSecurityRole()

            If Me.Customer IsNot Nothing Then
                setSecurityRoleFromActiveCustomer = setSecurityRoleFromCustomer(Customer)
            Else
                setSecurityRoleFromActiveCustomer = False
            End If
        End If

    End Function


    ''' <summary>
    ''' Hole Security Role aus Kunde
    ''' </summary>
    ''' <param name="oCustomer">Customer</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getSecurityRoleFromCustomer(oCustomer As clsCustomer) As clsSecurityrole Implements ISessionData.getSecurityRoleFromCustomer
        getSecurityRoleFromCustomer = Nothing
        For Each oSecurityRole As clsSecurityrole In SecurityRoles
            If oSecurityRole.ID = oCustomer.FK_SecurityRoleID Then
                Return oSecurityRole
            End If
        Next
    End Function


    ''' <summary>
    ''' Hole Security Role aus Kunde
    ''' </summary>
    ''' <param name="oCustomer">Customer</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setSecurityRoleFromCustomer(oCustomer As clsCustomer) As Boolean
        setSecurityRoleFromCustomer = False
        Dim oSecurityRole As clsSecurityrole = getSecurityRoleFromCustomer(oCustomer)
        If Not oSecurityRole Is Nothing Then
            setSecurityRoleFromCustomer = True
            Me.SecurityRole = oSecurityRole
        End If

    End Function

    ''' <summary>
    ''' Setzt erstmal LD Default
    ''' </summary>
    ''' <remarks></remarks>
    Public Function setDefaultSecurityRole() As Boolean
        setDefaultSecurityRole = False

        'Try to find "Default" Security role
        For Each oSecurityRole As clsSecurityrole In SecurityRoles
            If oSecurityRole.SecurityRoleName = "Default" Then
                'Set Security Role (IsFormerSecurityRole = current SR)
                setDefaultSecurityRole = True
                SecurityRole = oSecurityRole
                Exit For
            End If
        Next

        If Not setDefaultSecurityRole Then
            'Search Security role LD and subst. control (1)
            For Each oSecurityRole As clsSecurityrole In SecurityRoles
                If oSecurityRole.ID = 1 Then
                    'Set Security Role (IsFormerSecurityRole = current SR)
                    setDefaultSecurityRole = True
                    SecurityRole = oSecurityRole
                    Exit For
                End If
            Next
        End If
    End Function
#End Region

    ''' <summary>The LD level of the security role in force (0 without one).</summary>
    Public Function getLDLevel() As Integer Implements ISessionData.getLDLevel
        If SecurityRole Is Nothing Then Return 0
        Return SecurityRole.LDLevel
    End Function

End Class
