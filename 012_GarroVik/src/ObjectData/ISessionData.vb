Imports GarroVik.Communication
Imports GarroVik.GUICommunication

Namespace ObjectData
    ''' <summary>
    ''' Session state shared by the logic layer: the selected controlbox and firmware, the customer,
    ''' security role, branding and metadata sources. The parameterless getters return this current
    ''' selection.
    ''' </summary>
    Public Interface ISessionData

        ''' <summary>
        ''' Produktkonfiguration
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property BigFlatTable As clsBigFlatTable

        ''' <summary>
        ''' XML-Datei(en) (im ZIP-Format), die als (globale) Quelle für Metadaten dient (kein Limit an XML-Dateien innerhalb der ZIP-Datei)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property XMLZipFileHandler As SQLDBXMLStore.clsXmlZipFileHandler

        ''' <summary>
        ''' the current customer configuration
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property Customer() As clsCustomer

        ''' <summary>
        ''' Security role for currently activated customer
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property SecurityRole() As clsSecurityrole


        ''' <summary>
        ''' A settable list: assigning it replaces the whole collection reference rather than
        ''' editing the entries of the previous list.
        ''' </summary>
        Property UserStickList() As List(Of clsUserstick)


        ''' <summary>
        ''' Branding for user-specific design (LOCKED per default)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Property Brandings() As List(Of clsBranding)

        ''' <summary>
        ''' indicates whether current customer is a LD member
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property IsLDMember As Boolean

        ''' <summary>
        ''' Liefert das Lizenzlevel
        ''' </summary>
        ''' <returns>Lizenzlevel-Nr.</returns>
        ''' <remarks></remarks>
        Function getLDLevel() As Integer

        ''' <summary>
        ''' Service login
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property IsCCLT As Boolean

        ''' <summary>
        ''' Check this before relying on SecurityRole. getSecurityRoleFromCustomer throws instead of
        ''' returning Nothing when its precondition is not met.
        ''' </summary>
        ReadOnly Property IsSecurityRoleLoaded As Boolean

        ''' <summary>
        ''' Returns whether diagnostics mode is active
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ReadOnly Property IsDiagnosticsModeActive As Boolean

        ''' <summary>
        ''' Gibt die gewünschte Controlbox anhand der ID in der DB wieder.
        ''' Existiert keine Controlbox mit der passenden ID, so wird eine Exception geworfen.
        ''' </summary>
        ''' <param name="intControlboxID"></param>
        ''' <remarks></remarks>
        Function setControlbox(ByVal intControlboxID As Integer, Optional bIncludeUnsupportedCBType As Boolean = False) As Boolean

        ''' <summary>
        ''' sets current controlbox
        ''' </summary>
        ''' <param name="oControlbox">controlbox</param>
        ''' <remarks></remarks>
        Sub setControlbox(oControlbox As clsControlbox)

        ''' <summary>
        ''' setzt Controlbox: entweder eine im Command-Argument übergebene Controlbox oder (ohne Angabe, dah. optionaler Parameter) die Standard-Eingestellte ControlboxType
        ''' </summary>
        ''' <param name="oCBType">Optional: default = default setting of type from DB table Controlbox</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function setControlbox(ByVal oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice, Optional bIncludeUnsupportedCBType As Boolean = False) As Boolean

        ''' <summary>
        ''' Setzt anhand der Idenfizier-CAN-Info (aus FW struct) die entsprechende Controlbos (eine gewisse Typenvariante)
        ''' </summary>
        ''' <returns>True = Erzeugen der Controlbox von Identifizier-CAN-Info erfolgreich</returns>
        Function setDefaultControlbox() As Boolean

        ''' <summary>
        ''' Gibt die aktuell gewählte Controlbox wieder.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function getControlbox() As clsControlbox

        ''' <summary>
        ''' Gibt die Controlbox zu einem gegebenen key (ControlboxType) wieder.
        ''' </summary>
        ''' <param name="oControlboxType">Der als key verwendete ControlboxType</param>
        ''' <returns>Die passende Controlbox oder Nothing.</returns>
        ''' <remarks></remarks>
        Function getControlbox(oControlboxType As Global.GarroVik.Communication.Base.DataTypes.EDevice, Optional bIncludeUnsupportedCBType As Boolean = False) As clsControlbox

        ''' <summary>
        ''' Gibt die Controlbox zu einem gegebenen key (ControlboxID) wieder.
        ''' </summary>
        ''' <param name="intCBID">Die als key verwendete ControlboxID</param>
        ''' <returns>Die passende Controlbox oder Nothing.</returns>
        ''' <remarks></remarks>
        Function getControlbox(intCBID As Integer, Optional ByVal bIncludeUnsupportedCBType As Boolean = False) As clsControlbox

        ''' <summary>
        ''' Prüft ob eine bestimmte Kontrollbox in den aktuell gefundenen enthalten ist.
        ''' </summary>
        ''' <param name="oCBType">die auf Vorhandensein zu prüfende Kontrollbox.</param>
        ''' <returns>Bool OK oder nicht OK.</returns>
        ''' <remarks></remarks>
        Function isControlboxAvailable(oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice) As enCommunicationErrors

        ''' <summary>
        ''' Prüft anhand von ControlBoxType, ob die entsprechende Controlbox in der DB existiert
        ''' </summary>
        ''' <param name="oCBType">Criterium: ControlBoxType als Wert gesucht in der DB</param>
        ''' <param name="intControlBoxID">Out: Integer - ControlboxID von gefundener Controlbox-Typ in der DB</param>
        ''' <returns>true = gefunden, false = nicht gefunden</returns>
        ''' <remarks></remarks>
        Function isControlboxTypeAvailableInCBList(ByVal oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice,
                                   Optional ByRef intControlboxID As Integer = -1) As Boolean

        ''' <summary>
        ''' Gibt die gewünschte Firmware anhand der ID in der DB wieder.
        ''' Bei Fehler wird eine Exception geworfen.
        ''' </summary>
        ''' <param name="intFirmwareID"></param>
        ''' <param name="bFWInterlockSubFWRevs">Gibt an, ob nur der Teil vor dem Schrägstrich verglichen werden soll. bei sub-FW behavior</param>
        ''' <remarks></remarks>
        Function getFirmware(intFirmwareID As Integer, bFWInterlockSubFWRevs As Boolean) As clsFirmware

        ''' <summary>
        ''' Überladung der Funktion getFirmware (siehe oben): Abruf über Firmware-Revision als Alternative zu ID
        ''' </summary>
        ''' <param name="strFWRevision">FW-Revision</param>
        ''' <param name="bFWInterlockSubFWRevs">Gibt an, ob nur der Teil vor dem Schrägstrich verglichen werden soll. bei sub-FW behavior</param>
        ''' <returns>Antriebs-Firmware</returns>
        ''' <remarks></remarks>
        Function getFirmware(ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware

        ''' <summary>
        ''' Überladung der Funktion getFirmware: Abruf über Firmware-Revision unter Selektierung der enspr. Firmware einer ausgesuchten Controlbox
        ''' </summary>
        ''' <param name="oCB">Controlbox</param>
        ''' <param name="strFWRevision">FW-Revision</param>
        ''' <param name="bFWInterlockSubFWRevs">Gibt an, ob nur der Teil vor dem Schrägstrich verglichen werden soll. bei sub-FW behavior</param>
        ''' <returns>Antriebs-Firmware</returns>
        ''' <remarks></remarks>
        Function getFirmware(ByVal oCB As clsControlbox, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware

        ''' <summary>
        ''' Überladung der Funktion getFirmware: Abruf über ControlboxID unter Firmware-Revision
        ''' </summary>
        ''' <param name="intCBID">Controlbox-ID</param>
        ''' <param name="strFWRevision">FW-Revision</param>
        ''' <param name="bFWInterlockSubFWRevs">Gibt an, ob nur der Teil vor dem Schrägstrich verglichen werden soll. bei sub-FW behavior</param>
        ''' <returns>Antriebs-Firmware</returns>
        ''' <remarks></remarks>
        Function getFirmware(ByVal intCBID As Integer, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As clsFirmware

        ''' <summary>
        ''' Ermittlung einer FW-Instanz entsprechend der FW-Auswahl-Kennzeichnung
        ''' </summary>
        ''' <param name="oFWInterlockFWSelection"></param>
        ''' <returns></returns>
        ''' <remarks>Bitte einsetzen, wo auf .FWInterlockFWSelection zugegriffen wird</remarks>
        Function getFirmware(oFWInterlockFWSelection As enFWInterlockFWSelection) As clsFirmware

        ''' <summary>
        ''' Gibt die aktuell gewählte Firmware wieder.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function getFirmware() As clsFirmware

        ''' <summary>
        ''' Firmware anhand der Firmware-Revision setzen
        ''' </summary>
        ''' <param name="strFWRevision">Firmware-Revision als Key</param>
        ''' <param name="bFWInterlockSubFWRevs">Gibt an, ob nur der Teil vor dem Schrägstrich verglichen werden soll. bei sub-FW behavior</param>
        ''' <returns>True = Erfolg beim Aktivieren der Firmware anhand der Revision</returns>
        ''' <remarks></remarks>
        Function setFirmware(ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' Firmware setzen
        ''' </summary>
        ''' <param name="oFW">Firmware</param>
        ''' <param name="bFWInterlockSubFWRevs">Gibt an, ob nur der Teil vor dem Schrägstrich verglichen werden soll. bei sub-FW behavior</param>
        ''' <returns>True = Erfolg beim Aktivieren der Firmware</returns>
        ''' <remarks></remarks>
        Function setFirmware(oFW As clsFirmware, bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' Prüft ob eine bestimmte Firmware existiert
        ''' </summary>
        ''' <param name="strFWRevision">FW-Revision</param>
        ''' <param name="bFWInterlockSubFWRevs">Gibt an, ob nur der Teil vor dem Schrägstrich verglichen werden soll. bei sub-FW behavior</param>
        ''' <returns>true = Firmware ist unter aufgestellten Bedingungen existierend, false = expl. nicht vorhanden</returns>
        ''' <remarks></remarks>
        Function isFirmwareAvailable(strFWRevision As String, bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' Availability check limited to the controlbox with the given database ID. With
        ''' bFWInterlockSubFWRevs True, only the part before the slash is compared, so "1.2/3" and
        ''' "1.2/7" count as the same revision.
        ''' </summary>
        Function isFirmwareAvailable(ByVal intCBID As Integer, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' Same check, but the controlbox is selected by its device type.
        ''' </summary>
        Function isFirmwareAvailable(ByVal oCBType As Global.GarroVik.Communication.Base.DataTypes.EDevice, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' Same check against a controlbox instance.
        ''' </summary>
        Function isFirmwareAvailable(ByVal oCB As clsControlbox, ByVal strFWRevision As String, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' This is the only overload where bFWInterlockSubFWRevs is optional. It defaults to True,
        ''' which means only the part before the slash is compared, while the get and set methods
        ''' require the flag explicitly.
        ''' </summary>
        Function isFirmwareAvailable(oFW As clsFirmware, Optional bFWInterlockSubFWRevs As Boolean = True) As Boolean

        ''' <summary>
        ''' Checks a firmware instance against the controlbox with the given ID. The slash rule
        ''' follows bFWInterlockSubFWRevs.
        ''' </summary>
        Function isFirmwareAvailable(ByVal intCBID As Integer, oFW As clsFirmware, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' Checks a firmware instance against a controlbox instance.
        ''' </summary>
        Function isFirmwareAvailable(ByVal oCB As clsControlbox, oFW As clsFirmware, ByVal bFWInterlockSubFWRevs As Boolean) As Boolean

        ''' <summary>
        ''' Gibt das Brandung des aktuellen Kunden wieder. Bei Inexistenz wird das Default-Branding wiedergegeben!
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function getBranding() As clsBranding

        ''' <summary>
        ''' Branding for the given customer. The documented fallback to the default branding belongs
        ''' to the parameterless overload.
        ''' </summary>
        Function getBranding(ByVal oCustomer As clsCustomer) As clsBranding

        ''' <summary>
        ''' Lookup by branding ID.
        ''' </summary>
        Function getBranding(ByVal intBrandingID As Integer) As clsBranding

        ''' <summary>
        ''' Lookup by enBranding member. Locked is the zero member, which matches Brandings being
        ''' LOCKED per default.
        ''' </summary>
        Function getBranding(ByVal oEnBranding As enBranding) As clsBranding

        ''' <summary>
        ''' Bestimmen der Rolle mit geforderten ACL-Kriterien im XML-Security
        ''' </summary>
        ''' <param name="oCustomer">ausgesuchter Kunde, für den die SecurityRole zu suchen ist</param>
        ''' <returns>Wenn keine Anwendung vorhanden ist, so wird eine Exception geworfen. Die aufrufende Funktion
        ''' muss daher sicher stellen, dass eine Anwendung geladen wurde, bevor diese Funktion aufgerufen wird. </returns>
        ''' <remarks></remarks>
        Function getSecurityRoleFromCustomer(ByVal oCustomer As clsCustomer) As clsSecurityrole

        ''' <summary>
        ''' GUI notification hooks. Each raises a display update for one specific cause, while
        ''' updateGUIDisplayUpdate accepts an arbitrary clsDisplayUpdateInfo.
        ''' </summary>
        Sub updateGUIDisplayUpdate_CBSwitch()
        Sub updateGUIDisplayUpdate_COMStateChanged()
        Sub updateGUIDisplayUpdate_BusCollisionError()
        ''' <summary>
        ''' This overload carries the multi-device error reported for the CAN device.
        ''' </summary>
        Sub updateGUIDisplayUpdate_BusCollisionError(ByVal oCANDeviceError As GarroVik.Communication.IMultiDeviceControlbox.EnumMultiDeviceError)
        ''' <summary>
        ''' Add and remove form a pair. A subscriber should remove the same delegate instance it
        ''' registered once it no longer wants updates.
        ''' </summary>
        Sub addGUIDisplayUpdateInfoDelegate(ByVal d As delegateDisplayUpdateInfo)
        Sub removeGUIDisplayUpdateInfoDelegate(ByVal d As delegateDisplayUpdateInfo)
        Sub updateGUIDisplayUpdate(ByVal oDisplayUpdateInfo As clsDisplayUpdateInfo)
        Function getPCParameterCommonHT(intPCCID As Integer) As clsPCParamCommon

    End Interface

End Namespace
