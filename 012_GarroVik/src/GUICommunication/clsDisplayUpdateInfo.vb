Imports Garrovik.GUICommunication

Namespace GUICommunication
''' <summary>
''' Message telling the GUI what to refresh. The scope defaults to NOTSPECIFIED. Tag carries an
''' extra payload of any type, which the receiver has to cast itself.
''' </summary>
Public Class clsDisplayUpdateInfo


    Private strDisplayText As String = ""
    Private oDisplayUpdateScope As enDisplayUpdateScope = enDisplayUpdateScope.NOTSPECIFIED
    Private oTag As Object

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Members have implicit values 0, 1, 2 in declaration order. Inserting a member shifts every
    ''' later value wherever the number rather than the name is used.
    ''' </summary>
    Public Enum enDisplayUpdateScope
        '' Do not specify the update
        NOTSPECIFIED
        '' Update only the form text
        FORMTITLE
        '' Ask the GUI to reconnect to the database only.
        DATABASECONNECTION
        '' The GUI should request the current interface list of the communication
        '' module to display them
        COMINTERFACES_UPDATE
        '' The Com ports state changed
        COMPORT_STATE_CHANGED
        '' Event gets raised if the state of the ControlBoxFW_Switch changes
        CONTROLBOX_FW_SWITCH
        '' Automatic config test detected changes in the connected controlbox
        '' (Product family objects)
        CONNECTEDCONTROLBOXINFO_CHANGED
        ''' Some other module send AUTOMATIC_CONFIG_TEST take this as information to perform
        ''' the Automatic config test
        AUTOMATICCONFIGTEST
        '''' ZedUup or ZedDown detected collisions on Busses
        BUS_COLLISIONS_DETECTED
    End Enum

    Public Sub New(ByVal oScope As enDisplayUpdateScope)
        Me.DisplayUpdateScope = oScope
    End Sub

    Public Property DisplayText() As String
        Get
            Return strDisplayText
        End Get
        Set(ByVal value As String)
            strDisplayText = value
        End Set
    End Property

    Public Property DisplayUpdateScope() As enDisplayUpdateScope
        Get
            Return oDisplayUpdateScope
        End Get
        Set(ByVal value As enDisplayUpdateScope)
            oDisplayUpdateScope = value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return oTag
        End Get
        Set(ByVal value As Object)
            oTag = value
        End Set
    End Property
End Class
End Namespace
