''' <summary>
''' Messages between the DriveTestClient and the DriveTest server (ConfigTool /dtserver). A message
''' travels as plain ASCII text "DTCMD|MessageID|Command|Data": the command by its enCMD name, and
''' Data as the rest of the text, so it may itself hold "|".
''' </summary>
Public Class clsDTCMD

    Public Const C_PREFIX As String = "DTCMD"
    Public Const C_SEPARATOR As Char = "|"c

    Public Enum enCMD
        CMD_INVALID = 0
        CMD_ECHO
        CMD_ECHO_REPLY
        CMD_DTCMD
        CMD_DTCMD_ACCEPTED
        CMD_DTCMD_FAILED_MEASUREMENT_ALREADY_IN_PROGRESS
        CMD_STOP_MEASUREMENT
        CMD_EXIT_DTSERVER
        CMD_GET_SERVERSTATUS
        CMD_STATUS_IDLE
        CMD_STATUS_MEASUREMENT_IN_PROGRESS
        CMD_STATUS_MEASUREMENT_FINISHED
        CMD_MEASUREMENT_FINISHED
        CMD_SERVER_DISCONNECTED
    End Enum

    ''' <summary>
    ''' One message. The default value (Nothing) is not Valid; New(id, cmd, data) builds a message
    ''' and setting RawMessage parses one.
    ''' </summary>
    Public Structure S_DTCMD
        Private strRawMessage As String
        Private bValid As Boolean
        Private strMessageID As String
        Private oDTCMD As enCMD
        Private strData As String

        Public Sub New(ByVal MessageID As String, ByVal DTCMD As enCMD, ByVal Data As String)
            RawMessage = String.Join(C_SEPARATOR, {C_PREFIX, MessageID, DTCMD.ToString, Data})
        End Sub

        Public Property RawMessage As String
            Get
                Return strRawMessage
            End Get
            Set(ByVal value As String)
                strRawMessage = value
                bValid = ParseMessage(value, C_PREFIX, GetType(enCMD), strMessageID, oDTCMD, strData)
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

        Public ReadOnly Property DTCMD As enCMD
            Get
                Return oDTCMD
            End Get
        End Property

        Public ReadOnly Property Data As String
            Get
                Return strData
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Splits "PREFIX|MessageID|Command|Data" into its fields. True only when the prefix matches,
    ''' all four fields are there, the ID is not empty and the command is a defined name of the
    ''' enum; otherwise the fields come back empty.
    ''' </summary>
    Friend Shared Function ParseMessage(Of T As Structure)(ByVal strRaw As String, ByVal strPrefix As String, ByVal oEnumType As Type,
                                                          ByRef strMessageID As String, ByRef oCMD As T, ByRef strData As String) As Boolean
        strMessageID = "" : oCMD = Nothing : strData = ""
        If strRaw Is Nothing Then Return False
        Dim strFields() As String = strRaw.Split({C_SEPARATOR}, 4)
        If strFields.Length <> 4 OrElse strFields(0) <> strPrefix OrElse strFields(1) = "" Then Return False
        If Not [Enum].IsDefined(oEnumType, strFields(2)) Then Return False
        strMessageID = strFields(1)
        oCMD = CType([Enum].Parse(oEnumType, strFields(2)), T)
        strData = strFields(3)
        Return True
    End Function

End Class
