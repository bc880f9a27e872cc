Namespace GarroVik.Communication
''' <summary>
''' base interface class for a virtual remote controller, considering commands for individual projects
''' </summary>
''' <remarks>
''' individual classes implement methods for a single project, so there are no methods for lifting up, by commanding a certain height
''' </remarks>
Public Interface IVirtualHandset
    ''' <summary>
    '''  Connects the virtual handset with the device on the given com port.
    ''' </summary>
    Function Connect(ComPort As String) As SCommunicationError

    ''' <summary>
    ''' disconnects from the device
    ''' </summary>
    Function Disconnect() As SCommunicationError

    ''' <summary>
    ''' Motor group enumeration
    ''' </summary>
    ''' <remarks>represents bit flags</remarks>
    <Flags()>
    Enum enumMotorGroup As Integer
        ''' <summary>motor group 1</summary>
        MotorGroup1 = 1
        ''' <summary>motor group 2</summary>
        MotorGroup2 = 2
        ''' <summary>motor group 3</summary>
        MotorGroup3 = 4
        ''' <summary>motor group 4</summary>
        MotorGroup4 = 8
        ''' <summary>motor group 5</summary>
        MotorGroup5 = 16
        ''' <summary>motor group 6</summary>
        MotorGroup6 = 32
        ''' <summary>motor group 7</summary>
        MotorGroup7 = 64
        ''' <summary>motor group 8</summary>
        MotorGroup8 = 128
        ''' <summary>motor group 9</summary>
        MotorGroup9 = 256
        ''' <summary>motor group 10</summary>
        MotorGroup10 = 512
    End Enum
End Interface
End Namespace
