Namespace GarroVik.Communication.PDPObjects
    ''' <summary>
    ''' Frame with the S-function id in byte 0 and bytes 1 to 5 taken from a sub command. Byte 1
    ''' selects the kind of sub command.
    ''' </summary>
    Public Class SFunctions
        Implements PDPCommand

        'members
        Private oSubCommand As SFunctionsCommands

        Public Sub New()
            'standard constructor, nothing to do
        End Sub

        ''' <summary>
        ''' Byte 1 picks the sub command type; each sub command then reads its own fields from the
        ''' same six-byte frame.
        ''' </summary>
        Public Sub New(ByVal aData() As Byte)
            'creating the sub command from the package
            Select Case aData(1)
                ' Any selector other than 0, 1 or 2 leaves the sub command as Nothing.
                Case 0
                    Me.oSubCommand = New SKey(aData)
                Case 1
                    Me.oSubCommand = New EnterMenu(aData)
                Case 2
                    Me.oSubCommand = New ExecuteMenu(aData)
            End Select
        End Sub

        ''' <summary>
        ''' The sub command is kept by reference, and RawPackage reads it anew on each call.
        ''' </summary>
        Public Sub New(ByVal oSubCommand As SFunctionsCommands)
            Me.oSubCommand = oSubCommand
        End Sub

        Private _Command As IPDPVirtualHandset.enumPDPCommands = IPDPVirtualHandset.enumPDPCommands.S_Functions
        ''' <summary>
        ''' Returns the command as enumerator
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public Overridable ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands Implements GarroVik.Communication.PDPObjects.PDPCommand.Command
            Get
                Command = Me._Command
            End Get
        End Property

        ''' <summary>
        ''' Returns the raw package with the sub command package
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public Overridable ReadOnly Property RawPackage() As Byte() Implements GarroVik.Communication.PDPObjects.PDPCommand.RawPackage
            Get
                Dim _RawPackage(5) As Byte
                _RawPackage(0) = Me.Command
                ' Copies exactly five sub-package bytes into frame bytes 1 to 5, so sub-package
                ' index i lands at frame byte i+1. Every RawSubPackages must return at least five
                ' bytes.
                Array.Copy(Me.oSubCommand.RawSubPackages, 0, _RawPackage, 1, 5)
                RawPackage = _RawPackage
            End Get
        End Property

        ''' <summary>
        ''' Returns the sub command
        ''' </summary>
        ''' <role>
        ''' Property, read only
        ''' </role>
        Public ReadOnly Property SubCommand() As SFunctionsCommands
            Get
                SubCommand = Me.oSubCommand
            End Get
        End Property

        ''' <summary>
        ''' Key sub command. State and input state sit at sub-package index 3, which is frame byte
        ''' 4, the same place as in movement frames.
        ''' </summary>
        Public Class SKey
            Inherits SFunctionsCommands

            Private enState As IPDPVirtualHandset.enumState
            Private enInputState As IPDPVirtualHandset.enumInputState

            Public Sub New()
                MyBase.New()
                'standard constructor, nothing to do
            End Sub

            ''' <summary>
            ''' Reads byte 4 of the full frame, not of the sub package; bytes 2, 3 and 5 are
            ''' ignored.
            ''' </summary>
            Public Sub New(ByVal aData() As Byte)
                MyBase.New()

                Me.enState = (aData(4) And &HF)
                Me.enInputState = (aData(4) And &H80) >> 7
            End Sub

            Public Sub New(ByVal enState As IPDPVirtualHandset.enumState, ByVal enInputState As IPDPVirtualHandset.enumInputState)
                MyBase.New()

                Me.enState = enState
                Me.enInputState = enInputState
            End Sub


            Private _SubCommand As IPDPVirtualHandset.enumS_Functions = IPDPVirtualHandset.enumS_Functions.S_Key
            Public Overrides ReadOnly Property SubCommand() As IPDPVirtualHandset.enumS_Functions
                Get
                    SubCommand = Me._SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' State goes in the low nibble and input state in bit 7, e.g. state 1 with
                    ' input state 1 gives &H81.
                    RawSubPackages = {Me.SubCommand, &H0, &H0, ((Me.enState And &HF) Or ((Me.enInputState << 7) And &H80)), &H0}
                End Get
            End Property

            ''' <summary>
            ''' Returns the state
            ''' </summary>
            ''' <role>
            ''' Property, read only
            ''' </role>
            Public ReadOnly Property State() As IPDPVirtualHandset.enumState
                Get
                    State = Me.enState
                End Get
            End Property

            ''' <summary>
            ''' Returns the input state, which specifies wether there are concurrent inputs or not
            ''' </summary>
            ''' <role>
            ''' Property, read only
            ''' </role>
            Public ReadOnly Property InputState() As IPDPVirtualHandset.enumInputState
                Get
                    InputState = Me.enInputState
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Menu-entry sub command carrying one menu type byte at frame byte 2.
        ''' </summary>
        Public Class EnterMenu
            Inherits SFunctionsCommands

            Private bMenuType As Byte

            ''' <summary>
            ''' replacement for micro without parameter
            ''' </summary>
            ''' <remarks></remarks>
            Public Sub New()
                MyBase.New()
                'standard constructor, nothing to do
            End Sub

            Public Sub New(ByVal aData() As Byte)
                MyBase.New()

                Me.bMenuType = aData(2)
            End Sub

            Public Sub New(ByVal bMenuType As Byte)
                MyBase.New()

                Me.bMenuType = bMenuType
            End Sub

            Private _SubCommand As IPDPVirtualHandset.enumS_Functions = IPDPVirtualHandset.enumS_Functions.EnterMenu
            Public Overrides ReadOnly Property SubCommand() As IPDPVirtualHandset.enumS_Functions
                Get
                    SubCommand = Me._SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Index 1 here becomes frame byte 2, the byte the frame constructor reads.
                    RawSubPackages = {Me.SubCommand, Me.bMenuType, &H0, &H0, &H0}
                End Get
            End Property

            ''' <summary>
            ''' returns the menu type as byte
            ''' </summary>
            ''' <role>
            ''' Property, read only
            ''' </role>
            Public ReadOnly Property MenuType() As Byte
                Get
                    MenuType = Me.bMenuType
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Menu-execution sub command with three layer bytes at frame bytes 2, 3 and 4; frame byte
        ''' 5 stays zero.
        ''' </summary>
        Public Class ExecuteMenu
            Inherits SFunctionsCommands

            Private bMenuLayer0 As Byte
            Private bMenuLayer1 As Byte
            Private bMenuLayer2 As Byte

            ''' <summary>
            ''' replacement for micro
            ''' </summary>
            ''' <remarks></remarks>
            Public Sub New()
                MyBase.New()
                'standard constructor, nothing to do
            End Sub

            Public Sub New(ByVal aData() As Byte)
                MyBase.New()

                Me.bMenuLayer0 = aData(2)
                Me.bMenuLayer1 = aData(3)
                Me.bMenuLayer2 = aData(4)
            End Sub

            Public Sub New(ByVal bMenuLayer0 As Byte, ByVal bMenuLayer1 As Byte, ByVal bMenuLayer2 As Byte)
                MyBase.New()

                Me.bMenuLayer0 = bMenuLayer0
                Me.bMenuLayer1 = bMenuLayer1
                Me.bMenuLayer2 = bMenuLayer2
            End Sub

            Private _SubCommand As IPDPVirtualHandset.enumS_Functions = IPDPVirtualHandset.enumS_Functions.ExecuteMenu
            Public Overrides ReadOnly Property SubCommand() As IPDPVirtualHandset.enumS_Functions
                Get
                    SubCommand = Me._SubCommand
                End Get
            End Property

            Friend Overrides ReadOnly Property RawSubPackages() As Byte()
                Get
                    ' Layers at sub-package indexes 1 to 3 end up at frame bytes 2 to 4, matching
                    ' what the frame constructor reads.
                    RawSubPackages = {Me.SubCommand, Me.bMenuLayer0, Me.bMenuLayer1, Me.bMenuLayer2, &H0}
                End Get
            End Property

            ''' <summary>
            ''' returns the menu layer 0 as byte, e.g. pos, col, tilt
            ''' </summary>
            ''' <role>
            ''' Property, read only
            ''' </role>
            Public ReadOnly Property MenuLayer0() As Byte
                Get
                    MenuLayer0 = Me.bMenuLayer0
                End Get
            End Property

            ''' <summary>
            ''' returns the menu layer 1 as byte, e.g. Pos_In
            ''' </summary>
            ''' <role>
            ''' Property, read only
            ''' </role>
            Public ReadOnly Property MenuLayer1() As Byte
                Get
                    MenuLayer1 = Me.bMenuLayer1
                End Get
            End Property

            ''' <summary>
            ''' returns the menu layer 2 as byte, e.g. Pos_In
            ''' </summary>
            ''' <role>
            ''' Property, read only
            ''' </role>
            Public ReadOnly Property MenuLayer2() As Byte
                Get
                    MenuLayer2 = Me.bMenuLayer2
                End Get
            End Property
        End Class
    End Class
End Namespace
