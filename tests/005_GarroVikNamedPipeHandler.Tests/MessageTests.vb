Imports GarroVik.NamedPipeHandler

Public Class MessageTests

    <Fact>
    Public Sub DriveTestMessageRoundTripsThroughRawText()
        ' The data holds a pipe inside a quoted path, the same character the raw lines below use
        ' between fields, and it must still come back whole.
        Dim oSent As New clsDTCMD.S_DTCMD("4711.3", clsDTCMD.enCMD.CMD_DTCMD, "/port=COM1 /drivetestconfig=""c:\a|b.ldt""")
        Dim oReceived As New clsDTCMD.S_DTCMD
        ' A message built with no arguments is not valid until a raw message is set.
        Assert.False(oReceived.Valid)
        oReceived.RawMessage = oSent.RawMessage
        Assert.True(oReceived.Valid)
        Assert.Equal("4711.3", oReceived.MessageID)
        Assert.Equal(clsDTCMD.enCMD.CMD_DTCMD, oReceived.DTCMD)
        Assert.Equal("/port=COM1 /drivetestconfig=""c:\a|b.ldt""", oReceived.Data)
    End Sub

    <Fact>
    Public Sub ConfigToolMessageStartsWithCTCMDAndRoundTrips()
        Dim oSent As New clsCTCMD.S_CTCMD("12.1", clsCTCMD.enCMD.ErrorLevelAck, "SERVER_SEND_ERROR")
        ' Config-tool raw messages begin with CTCMD, just as the drive-test cases below begin with
        ' DTCMD.
        Assert.StartsWith("CTCMD", oSent.RawMessage)
        Dim oReceived As New clsCTCMD.S_CTCMD(oSent.RawMessage, True)
        Assert.True(oReceived.Valid)
        Assert.Equal("12.1", oReceived.MessageID)
        Assert.Equal(clsCTCMD.enCMD.ErrorLevelAck, oReceived.CTCMD)
        Assert.Equal("SERVER_SEND_ERROR", oReceived.Data)
    End Sub

    ''' <summary>
    ''' Each row breaks one rule: empty input, no fields, a missing last field, an empty ID, an
    ''' unknown command, or the config-tool prefix.
    ''' </summary>
    <Theory>
    <InlineData("")>
    <InlineData("garbage")>
    <InlineData("DTCMD|1.1|CMD_ECHO")>
    <InlineData("DTCMD||CMD_ECHO|")>
    <InlineData("DTCMD|1.1|CMD_NOSUCHCOMMAND|")>
    <InlineData("CTCMD|1.1|Ping|")>
    Public Sub InvalidRawDriveTestMessageIsNotValid(strRaw As String)
        Dim oReceived As New clsDTCMD.S_DTCMD
        oReceived.RawMessage = strRaw
        Assert.False(oReceived.Valid)
        ' An invalid raw message leaves the ID empty as well as Valid False.
        Assert.Equal("", oReceived.MessageID)
    End Sub

End Class
