' Holds the settings of a drive test sequence and turns them into XML. Scalar settings are plain
' properties whose clsFieldDescriptor attributes name the DriveTestTestSequence table. The common
' and firmware-dependent measurement lists are kept separately and created on first access. Enum
' settings are also exposed as Integer properties, and those carry the descriptors. Construction
' stamps PC, user and date of modification, and toXML writes the serialized properties followed by
' both measurement lists inside an ldtestsequence element.
Option Strict On
Imports Garrovik.Tools.Utilities
Imports Garrovik.SQLDBXMLStore
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml.Serialization

Namespace DriveTest

    ''' <summary>
    ''' The class descriptor names the same DriveTestTestSequence table that every field descriptor
    ''' below refers to.
    ''' </summary>
    <Serializable(), clsClassDescriptorAttribut(enTableNames.DriveTestTestSequence)>
    Public Class clsDriveTestTestSequence
        Implements ISerializationInterface

        ''' <summary>
        ''' Starts at -1, the same value given as the default in the ID descriptor.
        ''' </summary>
        Private intID As Integer = -1
        ''' <summary>
        ''' Has no initial value, so a new sequence starts in TRANSPARENT mode (0).
        ''' </summary>
        Private oDriveTestMode As enDriveTestMode
        Private bLocked As Boolean = False

        ''' <summary>
        ''' New sequences start at Version_2, which FileFormatVersion reports as 2.
        ''' </summary>
        Private oVersion As enFileFormatVersion = enFileFormatVersion.Version_2
        Private strPCModified As String = ""
        Private strUserModified As String = ""
        ''' <summary>
        ''' Filled by setModifiedInfo with a date only, without a time part.
        ''' </summary>
        Private strDateTimeModified As String = ""
        Private intDAQTimeIntervall As Integer = 30 '[msec]

        Private intMotGrp As Integer = 0

        Private bAutoClose As Boolean = False
        Private bAutoCloseOnSuccessOnly As Boolean = False
        Private intAutoClose As Integer = 10 '[sec] 'Automatic Dialog Close after x seconds
        Private bAutoMove As Boolean = False
        Private intAutoMoveCycles As Integer = 0

        ''' <summary>
        ''' Starts at 1, matching the default in its descriptor.
        ''' </summary>
        Private intLastCyclesCalcStatisticals As Integer = 1

        Private intElapsedTime As Integer = 0 '[sec]

        Private bStartAtLowestPos As Boolean = False
        Private bFinalMove As Boolean = False
        Private intFinalMoveToPos As Integer = 0
        ''' <summary>
        ''' Starts at 1 while intFinalMoveToPos starts at 0, matching their descriptors' defaults.
        ''' </summary>
        Private intFinalMoveToMemPos As Integer = 1
        Private strLogFilePath As String = "" '=Master LPR File
        Private strLogFilePrefix As String = ""

        ''' <summary>
        ''' Left Nothing here. The CommonParameter and FWDependendParameter getters create empty
        ''' lists on first read.
        ''' </summary>
        Private lstCommonParameter As List(Of clsDriveTestMeasurementBaseV2)
        Private lstFWDependendParameter As List(Of clsDriveTestMeasurementBaseV2)

        Private bParameterizeControlBox As Boolean = False
        Private strLPFParameterFilePath As String = ""

        ''' <summary>
        ''' Set only through the path constructor or FilePath, and it carries no clsFieldDescriptor.
        ''' </summary>
        Private strPath As String = ""


        ''' <summary>
        ''' Stamps the modification info with the current PC, user and date. The path constructor
        ''' reaches this through Me.New, so every instance starts stamped.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            setModifiedInfo()

        End Sub

        ''' <summary>
        ''' Stores the path after the parameterless constructor has stamped the modification info;
        ''' the path is not read or checked here.
        ''' </summary>
        Public Sub New(ByVal strFilePath As String)
            Me.New()
            Me.strPath = strFilePath
        End Sub

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DriveTestTestSequence, True)>
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal Value As Integer)
                intID = Value
            End Set
        End Property

        <clsFieldDescriptor("Locked", GetType(Boolean), True, False, enTableNames.DriveTestTestSequence)>
        Public Property GUILock() As Boolean
            Get
                Return bLocked
            End Get
            Set(value As Boolean)
                bLocked = value
            End Set
        End Property

        Public Property FilePath As String
            Get
                Return strPath
            End Get
            Set(ByVal Value As String)
                strPath = Value
            End Set
        End Property

        Public Enum enDriveTestMode
            TRANSPARENT = 0
            PRODUCTION = 1
        End Enum

        ''' <summary>
        ''' DriveTestModeEnum and DriveTestMode share oDriveTestMode; only the Integer form carries
        ''' a descriptor.
        ''' </summary>
        Public Property DriveTestModeEnum() As enDriveTestMode
            Get
                Return oDriveTestMode
            End Get
            Set(ByVal Value As enDriveTestMode)
                oDriveTestMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Converting an Integer to the enum does no range check. A value such as 5 is stored as it
        ''' is and matches neither TRANSPARENT nor PRODUCTION.
        ''' </summary>
        <clsFieldDescriptor("DriveTestMode", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence)>
        Public Property DriveTestMode() As Integer
            Get
                Return CInt(oDriveTestMode)
            End Get
            Set(ByVal Value As Integer)
                oDriveTestMode = CType(Value, enDriveTestMode)
            End Set
        End Property

        Enum enFileFormatVersion
            Version_1 = 1
            Version_2 = 2
        End Enum

        Public Property FileFormatVersionEnum() As enFileFormatVersion
            Get
                Return oVersion
            End Get
            Set(ByVal Value As enFileFormatVersion)
                oVersion = Value
            End Set
        End Property

        ''' <summary>
        ''' Same Integer-to-enum mapping as DriveTestMode. 1 and 2 map to Version_1 and Version_2,
        ''' and any other number is kept unchecked.
        ''' </summary>
        <clsFieldDescriptor("Version", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence)>
        Public Property FileFormatVersion() As Integer
            Get
                Return CInt(oVersion)
            End Get
            Set(ByVal Value As Integer)
                oVersion = CType(Value, enFileFormatVersion)
            End Set
        End Property

        ''' <summary>
        ''' UserModified, PCModified and DateTimeModified are directly settable, so an assigned
        ''' value replaces the stamp made at construction.
        ''' </summary>
        <clsFieldDescriptor("UserModified", GetType(String), "", False, enTableNames.DriveTestTestSequence)>
        Public Property UserModified() As String
            Get
                Return strUserModified
            End Get
            Set(ByVal Value As String)
                strUserModified = Value
            End Set
        End Property

        <clsFieldDescriptor("PCModified", GetType(String), "", False, enTableNames.DriveTestTestSequence)>
        Public Property PCModified() As String
            Get
                Return strPCModified
            End Get
            Set(ByVal Value As String)
                strPCModified = Value
            End Set
        End Property

        ''' <summary>
        ''' Kept as text, so its format is whatever ToShortDateString produced under the culture of
        ''' the PC that stamped it.
        ''' </summary>
        <clsFieldDescriptor("DateTimeModified", GetType(String), "", False, enTableNames.DriveTestTestSequence)>
        Public Property DateTimeModified() As String
            Get
                Return strDateTimeModified
            End Get
            Set(ByVal Value As String)
                strDateTimeModified = Value
            End Set
        End Property

        <clsFieldDescriptor("DAQTimeIntervall", GetType(Integer), 30, False, enTableNames.DriveTestTestSequence)>
        Public Property DAQTimeIntervall As Integer
            Get
                Return intDAQTimeIntervall
            End Get
            Set(ByVal Value As Integer)
                intDAQTimeIntervall = Value
            End Set
        End Property

        <clsFieldDescriptor("AutoClose", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence)>
        Public Property AutoClose() As Boolean
            Get
                Return bAutoClose
            End Get
            Set(ByVal Value As Boolean)
                bAutoClose = Value
            End Set
        End Property

        <clsFieldDescriptor("AutoCloseOnSuccessOnly", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence)>
        Public Property AutoCloseOnSuccessOnly() As Boolean
            Get
                Return bAutoCloseOnSuccessOnly
            End Get
            Set(ByVal Value As Boolean)
                bAutoCloseOnSuccessOnly = Value
            End Set
        End Property

        <clsFieldDescriptor("DialogAutoClose", GetType(Integer), 10, False, enTableNames.DriveTestTestSequence)>
        Public Property DialogAutoClose() As Integer
            Get
                Return intAutoClose
            End Get
            Set(ByVal Value As Integer)
                intAutoClose = Value
            End Set
        End Property

        <clsFieldDescriptor("ElapsedTime", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence)>
        Public Property ElapsedTime() As Integer
            Get
                Return intElapsedTime
            End Get
            Set(ByVal Value As Integer)
                intElapsedTime = Value
            End Set
        End Property

        <clsFieldDescriptor("LogFilePrefix", GetType(String), "", False, enTableNames.DriveTestTestSequence)>
        Public Property LogFilePrefix() As String
            Get
                Return strLogFilePrefix
            End Get
            Set(ByVal Value As String)
                strLogFilePrefix = Value
            End Set
        End Property

        <clsFieldDescriptor("LogFilePath", GetType(String), "", False, enTableNames.DriveTestTestSequence)>
        Public Property LogFilePath() As String
            Get
                Return strLogFilePath
            End Get
            Set(ByVal Value As String)
                strLogFilePath = Value
            End Set
        End Property

        <clsFieldDescriptor("ParameterizeControlBox", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence)>
        Public Property ParameterizeControlBox() As Boolean
            Get
                Return Me.bParameterizeControlBox
            End Get
            Set(ByVal value As Boolean)
                Me.bParameterizeControlBox = value
            End Set
        End Property

        <clsFieldDescriptor("LPFParameterFile", GetType(String), "", False, enTableNames.DriveTestTestSequence)>
        Public Property LPFParameterFilePath() As String
            Get
                Return Me.strLPFParameterFilePath
            End Get
            Set(ByVal value As String)
                Me.strLPFParameterFilePath = value
            End Set
        End Property

        <clsFieldDescriptor("MotGrp", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence)>
        Public Property MotGrp() As Integer
            Get
                Return intMotGrp
            End Get
            Set(ByVal Value As Integer)
                intMotGrp = Value
            End Set
        End Property

        <clsFieldDescriptor("AutoMove", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence)>
        Public Property AutoMove() As Boolean
            Get
                Return bAutoMove
            End Get
            Set(ByVal Value As Boolean)
                bAutoMove = Value
            End Set
        End Property

        <clsFieldDescriptor("AutoMoveCycles", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence)>
        Public Property AutoMoveCycles() As Integer
            Get
                Return intAutoMoveCycles
            End Get
            Set(ByVal Value As Integer)
                intAutoMoveCycles = Value
            End Set
        End Property

        <clsFieldDescriptor("StartAtLowestPos", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence)>
        Public Property StartAtLowestPos() As Boolean
            Get
                Return bStartAtLowestPos
            End Get
            Set(ByVal Value As Boolean)
                bStartAtLowestPos = Value
            End Set
        End Property

        <clsFieldDescriptor("LastCyclesCalcStats", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence)>
        Public Property LastCyclesCalcStatisticals() As Integer
            Get
                Return intLastCyclesCalcStatisticals
            End Get
            Set(ByVal Value As Integer)
                intLastCyclesCalcStatisticals = Value
            End Set
        End Property

        <clsFieldDescriptor("FinalMove", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence)>
        Public Property FinalMove() As Boolean
            Get
                Return bFinalMove
            End Get
            Set(ByVal Value As Boolean)
                bFinalMove = Value
            End Set
        End Property

        <clsFieldDescriptor("FinalMoveMemPos", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence)>
        Public Property FinalMoveToMemPos() As Integer
            Get
                Return intFinalMoveToMemPos
            End Get
            Set(ByVal Value As Integer)
                intFinalMoveToMemPos = Value
            End Set
        End Property

        <clsFieldDescriptor("FinalMovePos", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence)>
        Public Property FinalMoveToPos() As Integer
            Get
                Return intFinalMoveToPos
            End Get
            Set(ByVal Value As Integer)
                intFinalMoveToPos = Value
            End Set
        End Property

        ''' <summary>
        ''' Never returns Nothing. A missing list, including one cleared by assigning Nothing, is
        ''' replaced by a new empty list on the next read.
        ''' </summary>
        Public Property CommonParameter() As List(Of clsDriveTestMeasurementBaseV2)
            Get
                If lstCommonParameter Is Nothing Then
                    lstCommonParameter = New List(Of clsDriveTestMeasurementBaseV2)
                End If
                Return lstCommonParameter
            End Get
            Set(ByVal value As List(Of clsDriveTestMeasurementBaseV2))
                lstCommonParameter = value
            End Set
        End Property

        ''' <summary>
        ''' Same lazy creation as CommonParameter.
        ''' </summary>
        Public Property FWDependendParameter() As List(Of clsDriveTestMeasurementBaseV2)
            Get
                If lstFWDependendParameter Is Nothing Then
                    lstFWDependendParameter = New List(Of clsDriveTestMeasurementBaseV2)
                End If
                Return lstFWDependendParameter
            End Get
            Set(ByVal value As List(Of clsDriveTestMeasurementBaseV2))
                lstFWDependendParameter = value
            End Set
        End Property

        ''' <summary>
        ''' Overwrites the three modification fields. Within this class it is called only from the
        ''' constructor, so later edits keep the construction stamp unless a caller invokes it
        ''' again. ToShortDateString follows the current culture's short date pattern and drops the
        ''' time.
        ''' </summary>
        Public Sub setModifiedInfo()
            strPCModified = clsSysInfo.getPCName()
            strUserModified = clsSysInfo.getUserIdentity()
            strDateTimeModified = Now.ToShortDateString
        End Sub

        ''' <summary>
        ''' Writes an ldtestsequence element. Both parameter lists are rendered first into a
        ''' separate builder, each wrapped in its own CommonParameter or FWDependendParameter
        ''' element. Then the object's own properties are serialized, the list block is appended,
        ''' and the closing tag generated from the type follows. The lists therefore land after the
        ''' serialized properties and before that closing tag.
        ''' </summary>
        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim strBuffer As New StringBuilder

            strBuffer.Append(clsXmlHelper.getOpenXmlTag("ldtestsequence"))

            'Parameter
            Dim oParameterXmlStringBuilder As New StringBuilder
            oParameterXmlStringBuilder.Append(clsXmlHelper.getOpenXmlTag("CommonParameter"))
            ' The lists are read through their properties, so an unset list is written as an empty
            ' one instead of failing on Nothing.
            oParameterXmlStringBuilder.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDriveTestMeasurementBaseV2)(Me.CommonParameter))
            oParameterXmlStringBuilder.Append(clsXmlHelper.getClosingTag("CommonParameter"))
            oParameterXmlStringBuilder.Append(clsXmlHelper.getOpenXmlTag("FWDependendParameter"))
            oParameterXmlStringBuilder.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDriveTestMeasurementBaseV2)(Me.FWDependendParameter))
            oParameterXmlStringBuilder.Append(clsXmlHelper.getClosingTag("FWDependendParameter"))

            'Serialize Parameter Object
            strBuffer.Append(clsXmlHelper.getXmlStringFromObject(Of clsDriveTestTestSequence)(Me, Nothing, Nothing, Nothing, False, False))

            strBuffer.Append(oParameterXmlStringBuilder.ToString)

            strBuffer.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsDriveTestTestSequence)))


            strBuffer.Append(clsXmlHelper.getClosingTag("ldtestsequence"))

            Return strBuffer.ToString

        End Function

    End Class

End Namespace
