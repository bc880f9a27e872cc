' A wrapper that pairs a control box with one of its firmware objects and exposes a combined
' config export flag. It copies the firmware's flag at construction, so
' doRestoreConfigExportToDBDefined can write that value back to the firmware later.
Namespace ObjectData
''' <summary>
''' Class needed, to add the control property ConfigExport to the relation between
''' controlbox and its supported Firmware.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class clsCBFWWrapper

    Private oCB As clsControlbox
    Private oFW As clsFirmware
    ''' <summary>
    ''' The constructor overwrites the initial True with the firmware's flag as it was when wrapped.
    ''' </summary>
    Private bConfigExportDBDefined As Boolean = True

    Public Sub New(ByVal oControlbox As clsControlbox, ByVal oFirmware As clsFirmware)
        oCB = oControlbox
        oFW = oFirmware
        bConfigExportDBDefined = oFW.ConfigExport
    End Sub

    Public Property Controlbox As clsControlbox
        Get
            Return Me.oCB
        End Get
        Set(ByVal value As clsControlbox)
            Me.oCB = value
        End Set
    End Property

    Public Property Firmware As clsFirmware
        Get
            Return Me.oFW
        End Get
        Set(ByVal value As clsFirmware)
            Me.oFW = value
        End Set
    End Property

    Public Property ConfigExport As Boolean
        Get
            ' Both flags must be set, for example firmware True and control box False gives False.
            ' The setter writes only the firmware, so setting True still reads False while the
            ' control box flag is False.
            Return oFW.ConfigExport And Controlbox.ConfigExport
        End Get
        Set(ByVal value As Boolean)
            oFW.ConfigExport = value
        End Set
    End Property

    Public ReadOnly Property ConfigExport_DBDefined As Boolean
        Get
            Return bConfigExportDBDefined
        End Get
    End Property

    Public Sub doRestoreConfigExportToDBDefined()
        Me.ConfigExport = ConfigExport_DBDefined
    End Sub

    Public ReadOnly Property IsPrototype As Boolean
        Get
            Return oFW.Prototype
        End Get
    End Property

    Public ReadOnly Property IsReleased As Boolean
        Get
            Return oFW.Released
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The prototype marker "(*)" follows the firmware text directly, with no space.
        Return oCB.ToString & " " & oFW.ToString & IIf(oFW.Prototype, "(*)", "").ToString
    End Function

End Class
End Namespace
