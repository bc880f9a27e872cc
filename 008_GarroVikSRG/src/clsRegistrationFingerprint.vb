''' <summary>
''' The hardware IDs of license versions 5 to 7, the fingerprint source written to the license file
''' and the choice of hardware ID by license version (the rest of clsRegistration is in 013).
''' </summary>
Partial Friend Class clsRegistration

    Private strHardwareID_V7 As String = ""
    Private strHardwareID_V6 As String = ""
    Private strHardwareID_V5 As String = ""

    ''' <summary>
    ''' License version whose hardware ID goes into the request key; 3 for the two-argument call.
    ''' </summary>
    Private _iRequestKeyLicenseVersion As Integer = 3

    Friend Function generateRequestActivationKey(ByVal iLicenseVersion As Integer, ByVal sProductKey As String, ByRef sRequestActivationKey As String) As Integer
        _iRequestKeyLicenseVersion = iLicenseVersion
        Return generateRequestActivationKey(sProductKey, sRequestActivationKey)
    End Function

    ''' <summary>
    ''' Hardware ID of this machine for a license version (0 = old format); negative on failure.
    ''' </summary>
    Friend Function getLocalHardwareID(ByVal iLicenseVersion As Integer) As Integer
        Select Case iLicenseVersion
            Case 7 : Return getLocalHardwareID_Vn(7, strHardwareID_V7)
            Case 6 : Return getLocalHardwareID_Vn(6, strHardwareID_V6)
            Case 5 : Return getLocalHardwareID_Vn(5, strHardwareID_V5)
            Case 4 : Return getLocalHardwareID_V4()
            Case 3 : Return getLocalHardwareID_V3()
            Case 2 : Return getLocalHardwareID_V2()
            Case 1 : Return getLocalHardwareID_V1()
            Case Else : Return getLocalHardwareID_OldFormat()
        End Select
    End Function

    Private Function getLocalHardwareID_Vn(ByVal iLicenseVersion As Integer, ByRef strHardwareID As String) As Integer
        Try
            Dim strHWID As String = clsHWFingerprint.GetUniqueHWID(iLicenseVersion)
            If strHWID = Nothing Then Return -10
            Dim intHWIDChecksum As Integer = getLocalHWIDChecksum(strHWID)
            strHardwareID = intHWIDChecksum.ToString
            Return intHWIDChecksum
        Catch exp As Exception
            Return -100
        End Try
    End Function

    Friend ReadOnly Property HardwareID_V7() As String
        Get
            If strHardwareID_V7 = "" Then getLocalHardwareID(7)
            Return strHardwareID_V7
        End Get
    End Property

    Friend ReadOnly Property HardwareID_V6() As String
        Get
            If strHardwareID_V6 = "" Then getLocalHardwareID(6)
            Return strHardwareID_V6
        End Get
    End Property

    Friend ReadOnly Property HardwareID_V5() As String
        Get
            If strHardwareID_V5 = "" Then getLocalHardwareID(5)
            Return strHardwareID_V5
        End Get
    End Property

    ''' <summary>
    ''' The five identifiers of the version 7 fingerprint (base board serial, BIOS serial, OS ID,
    ''' machine GUID, UUID) joined by " ||| ".
    ''' </summary>
    Friend ReadOnly Property FingerSRC() As String
        Get
            Return String.Join(" ||| ", clsHWFingerprint.getBaseSer(), clsHWFingerprint.getBiosSer(), clsHWFingerprint.getOSID(),
                               clsHWFingerprint.getMachineGUID(), clsHWFingerprint.getUUID())
        End Get
    End Property
End Class
