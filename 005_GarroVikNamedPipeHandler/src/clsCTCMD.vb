''' <summary>
''' Messages between the ConfigToolClient and the ConfigTool server (ConfigTool /ctserver). A message
''' travels as plain ASCII text "CTCMD|MessageID|Command|Data", the same layout as clsDTCMD.
''' </summary>
Public Class clsCTCMD

    Public Const C_PREFIX As String = "CTCMD"

    Public Enum enCMD
        NAck = 0
        Ping
        ExitServer
        ProcessCMD
        CMDLineAck
        TaskInProgress
        Result
        ErrorLevel
        ErrorLevelAck
        ServerDisconnect
        LoginAck
        EnquireVersion
        EnquireVersionAck
    End Enum

    ''' <summary>
    ''' One message. The default value is not Valid; New(id, cmd, data) builds a message and
    ''' New(raw, True) or setting RawMessage parses one.
    ''' </summary>
    Public Structure S_CTCMD
        Private strRawMessage As String
        Private bValid As Boolean
        Private strMessageID As String
        Private oCTCMD As enCMD
        Private strData As String

        Public Sub New(ByVal MessageID As String, ByVal CTCMD As enCMD, ByVal Data As String)
            RawMessage = String.Join(clsDTCMD.C_SEPARATOR, {C_PREFIX, MessageID, CTCMD.ToString, Data})
        End Sub

        Public Sub New(ByVal strRawMessage As String, ByVal bParse As Boolean)
            If bParse Then RawMessage = strRawMessage
        End Sub

        Public Property RawMessage As String
            Get
                Return strRawMessage
            End Get
            Set(ByVal value As String)
                strRawMessage = value
                bValid = clsDTCMD.ParseMessage(value, C_PREFIX, GetType(enCMD), strMessageID, oCTCMD, strData)
            End Set
        End Property

        Public ReadOnly Property Valid As Boolean
            Get
                Return bValid
            End Get
        End Property

        Public ReadOnly Property MessageID As String
            Get
                Return strMessageID
            End Get
        End Property

        Public ReadOnly Property CTCMD As enCMD
            Get
                Return oCTCMD
            End Get
        End Property

        Public ReadOnly Property Data As String
            Get
                Return strData
            End Get
        End Property
    End Structure

End Class
