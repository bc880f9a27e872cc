Namespace GarroVik.Communication
    ''' <summary>
    ''' Plays a parsed step list through a virtual handset on the COM port given at construction.
    ''' </summary>
    Public Class HandsetSimulator
        Private sComPort As String

        Public Sub New(ByVal sComPort As String)
            Me.sComPort = sComPort
        End Sub

        ''' <summary>
        ''' Returns False only when the handset cannot connect, and then no step runs. Steps run in
        ''' list order, each for Item2 seconds, e.g. (up, 5) sends move-up commands for about five
        ''' seconds.
        ''' </summary>
        Public Function ExecuteList(ByVal liCommands As List(Of Tuple(Of enumHSSimCmd, Integer))) As Boolean
            'initializing the virtual PDP handset
            Dim _VirtualHandset As New LOGIClinkVirtualHandset : _
            If _VirtualHandset.Connect(sComPort).IsError Then : _
            Return False : _
            End If

            'executing the commands
            For Each _tupleCommand In liCommands

                'calculating the end time for this command
                Dim dtEndTime As Date = DateTime.Now.AddSeconds(_tupleCommand.Item2)

                'executing the command until the timer is done
                Do
                    ' The loop body runs once before the end time is checked, so a step with time
                    ' -1 or 0 still sends one command or sleeps once.
                    Select Case _tupleCommand.Item1
                        Case enumHSSimCmd.up
                            _VirtualHandset.SendMoveUpCmd(0)
                            'waiting for a little
                            Threading.Thread.Sleep(20)

                        Case enumHSSimCmd.down
                            _VirtualHandset.SendMoveDownCmd(0)
                            'waiting for a little
                            Threading.Thread.Sleep(20)

                        Case enumHSSimCmd.pause
                            ' Pause sends nothing, and its 200 ms sleep can run up to 200 ms past
                            ' the step's end time.
                            Threading.Thread.Sleep(200)

                        Case enumHSSimCmd.reset
                            _VirtualHandset.SendS0()
                            'waiting for a little
                            Threading.Thread.Sleep(20)
                    End Select
                Loop While dtEndTime > DateTime.Now
            Next


            'disconnecting
            _VirtualHandset.Disconnect()

            'returning true
            Return True
        End Function
        ''' <summary>
        ''' Parses the string to a list of cmds
        ''' </summary>
        ''' <param name="sInputString"></param>
        ''' <param name="liCmds"></param>
        ''' <returns></returns>
        Public Shared Function TryParseStringInput(ByVal sInputString As String, ByRef liCmds As List(Of Tuple(Of enumHSSimCmd, Integer))) As Boolean
            'spliting the string
            Dim aList() As String = sInputString.Split(",")
            'checking if the parsing did work

            liCmds = New List(Of Tuple(Of enumHSSimCmd, Integer))

            ' liCmds is replaced before any check, so on False it holds the steps parsed before
            ' the failing token.
            If aList.Length < 1 Then _
            Return False

            'going to the whole list and parsing it
            For Each _string In aList
                'gathering the time value if it is there
                Dim sCmdNameOnly As String = Text.RegularExpressions.Regex.Replace(_string, "[0-9]*", String.Empty).ToLower
                ' -1 marks a token written without digits, e.g. "reset". Digits are stripped
                ' anywhere in the token, so they must follow the name: "up5" gives up for 5, but
                ' "u5p" fails because "5p" is not an integer.
                Dim iTime As Integer = -1
                'parsing the remaining value
                If _
            _string.Length <> sCmdNameOnly.Length AndAlso _
            Not Integer.TryParse(_string.Remove(0, sCmdNameOnly.Length), iTime) _
            Then : _
            Return False : _
            End If
                'parsing the command
                Dim enCmd As enumHSSimCmd
                'checking if the command parsing is successfull
                If Not System.Enum.TryParse(sCmdNameOnly, enCmd) Then : Return False : End If

                'adding the command to the list
                liCmds.Add(New Tuple(Of enumHSSimCmd, Integer)(enCmd, iTime))
            Next

            'returning true
            Return True
        End Function

        ''' <summary>
        ''' Member names are lowercase because the parser lowercases each token before
        ''' Enum.TryParse.
        ''' </summary>
        Public Enum enumHSSimCmd
            up = 1
            down
            pause
            reset
        End Enum
    End Class
End Namespace
