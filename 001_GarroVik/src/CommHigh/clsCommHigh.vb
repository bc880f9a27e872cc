' Holds the session data given at construction and hands out the connection check thread, the GUI
' handler and the command handler, each created on first access and cached for this instance. Both
' handlers are built from the same helper object, which is itself created on first use with this
' instance as its owner, so the two handlers share one helper.
Imports GarroVik.ObjectData

Namespace CommHigh

    Public Class clsCommHigh
        Private oSessionDataObject As ISessionData = Nothing
        Private oCommunicationHelper As clsCommunicationBaseHelper = Nothing
        Private oConnectionCheckThread As clsConnectionCheckThread = Nothing
        Private oCommunicationGUIHandler As clsCommunicationGUIHandler = Nothing
        Private oCommunicationCMDHandler As clsCommunicationCMDHandler = Nothing
        Private oCommunicationBaseHelper As clsCommunicationBaseHelper = Nothing

        ''' <summary>
        ''' The session data is stored once here; the setter is private, so code outside this class
        ''' cannot replace it afterwards.
        ''' </summary>
        Public Sub New(oSessionData As ISessionData)
            SessionData = oSessionData
        End Sub

        ''' <summary>
        ''' Created on first read and kept in oCommunicationBaseHelper, so every later read,
        ''' including the ones made while building either handler, returns that same object.
        ''' </summary>
        Friend ReadOnly Property CommunicationHelper As clsCommunicationBaseHelper
            Get
                If oCommunicationBaseHelper Is Nothing Then
                    oCommunicationBaseHelper = New clsCommunicationBaseHelper(Me)
                End If
                Return oCommunicationBaseHelper
            End Get
        End Property

        Friend Property SessionData As ISessionData
            Get
                Return oSessionDataObject
            End Get
            Private Set(value As ISessionData)
                oSessionDataObject = value
            End Set
        End Property

        ''' <summary>
        ''' Built with this instance as its owner on first access, then cached, so every caller gets
        ''' the same thread object.
        ''' </summary>
        Public ReadOnly Property ConnectionCheckThread As clsConnectionCheckThread
            Get
                If oConnectionCheckThread Is Nothing Then
                    oConnectionCheckThread = New clsConnectionCheckThread(Me)
                End If
                Return oConnectionCheckThread
            End Get
        End Property

        Public ReadOnly Property CommunicationGUIHandler As clsCommunicationGUIHandler
            Get
                If oCommunicationGUIHandler Is Nothing Then
                    oCommunicationGUIHandler = New clsCommunicationGUIHandler(CommunicationHelper)
                End If
                Return oCommunicationGUIHandler
            End Get
        End Property

        ''' <summary>
        ''' Reading this property also creates the shared helper if it does not exist yet, because
        ''' the constructor argument comes from CommunicationHelper.
        ''' </summary>
        Public ReadOnly Property CommunicationCMDHandler As clsCommunicationCMDHandler
            Get
                If oCommunicationCMDHandler Is Nothing Then
                    oCommunicationCMDHandler = New clsCommunicationCMDHandler(CommunicationHelper)
                End If
                Return oCommunicationCMDHandler
            End Get
        End Property
    End Class

End Namespace
