' Holds the settings of one drive test sequence together with two lists of measurement
' definitions, and serialises them to XML. The settings cover timing, auto-close, logging,
' automatic movement and final positioning. Most properties carry a clsFieldDescriptor tied to a
' column of the DriveTestTestSequence table, while FilePath, the two enum-typed properties and the
' two lists carry none. The drive test mode and the file format version each pair an enum property
' with an Integer property over one shared field, so setting either one changes the other.
' Construction stamps the PC, user and date, and toXML writes the instance's fields followed by
' the common and firmware-dependent measurement lists.
Option Explicit On
Imports System.Xml.Serialization
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Tools.Utilities

Namespace DriveTest
    ''' <summary>
    ''' Every field descriptor in this class names the same table as this class descriptor.
    ''' </summary>
    <Serializable()> _
    <clsClassDescriptor(enTableNames.DriveTestTestSequence)> _
    Public Class clsDriveTestTestSequence
        Implements ISerializationInterface

        ''' <summary>
        ''' Numbered from 1; FileFormatVersion exposes these values as plain integers.
        ''' </summary>
        Enum enFileFormatVersion
            Version_1 = 1
            Version_2 = 2
        End Enum
        ''' <summary>
        ''' TRANSPARENT is 0, so an instance whose mode was never set reports TRANSPARENT.
        ''' </summary>
        Enum enDriveTestMode
            TRANSPARENT = 0
            PRODUCTION = 1
        End Enum

        ''' <summary>
        ''' Starts at -1 until an ID is assigned.
        ''' </summary>
        Private intID As Integer = -1
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DriveTestTestSequence, True)> _
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
            End Set
        End Property
        Private bLocked As Boolean = False
        ''' <summary>
        ''' The Locked column is exposed under the property name GUILock.
        ''' </summary>
        <clsFieldDescriptor("Locked", GetType(Boolean), True, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property GUILock() As Boolean
            Get
                Return bLocked
            End Get
            Set(value As Boolean)
                bLocked = value
            End Set
        End Property

        ''' <summary>
        ''' Set by the path constructor. It carries no field descriptor, so it is not among the
        ''' described columns.
        ''' </summary>
        Private strPath As String = ""
        Public Property FilePath() As String
            Get
                Return strPath
            End Get
            Set(value As String)
                strPath = value
            End Set
        End Property
        ''' <summary>
        ''' Shared by DriveTestModeEnum and DriveTestMode; only the Integer form carries the column
        ''' descriptor.
        ''' </summary>
        Private oDriveTestMode As enDriveTestMode
        Public Property DriveTestModeEnum() As enDriveTestMode
            Get
                Return oDriveTestMode
            End Get
            Set(value As enDriveTestMode)
                oDriveTestMode = value
            End Set
        End Property
        <clsFieldDescriptor("DriveTestMode", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property DriveTestMode() As Integer
            Get
                Return oDriveTestMode
            End Get
            Set(value As Integer)
                ' The Integer is converted without a range check, so 5 is stored as
                ' enDriveTestMode 5, which matches neither named value.
                oDriveTestMode = value
            End Set
        End Property
        ''' <summary>
        ''' New instances carry Version_2. FileFormatVersionEnum and FileFormatVersion both read and
        ''' write this one field.
        ''' </summary>
        Private oVersion As enFileFormatVersion = enFileFormatVersion.Version_2
        Public Property FileFormatVersionEnum As enFileFormatVersion
            Get
                Return oVersion
            End Get
            Set(value As enFileFormatVersion)
                oVersion = value
            End Set
        End Property
        ''' <summary>
        ''' Only this Integer form carries the Version column descriptor. Setting 1 here makes
        ''' FileFormatVersionEnum read Version_1.
        ''' </summary>
        <clsFieldDescriptor("Version", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property FileFormatVersion As Integer
            Get
                Return oVersion
            End Get
            Set(value As Integer)
                oVersion = value
            End Set
        End Property
        Private strUserModified As String = ""
        <clsFieldDescriptor("UserModified", GetType(String), "", False, enTableNames.DriveTestTestSequence, False)> _
        Public Property UserModified() As String
            Get
                Return strUserModified
            End Get
            Set(ByVal value As String)
                strUserModified = value
            End Set
        End Property
        Private strPCModified As String = ""
        <clsFieldDescriptor("PCModified", GetType(String), "", False, enTableNames.DriveTestTestSequence, False)> _
        Public Property PCModified() As String
            Get
                Return strPCModified
            End Get
            Set(ByVal value As String)
                strPCModified = value
            End Set
        End Property
        Private strDateTimeModified As String = ""
        <clsFieldDescriptor("DateTimeModified", GetType(String), "", False, enTableNames.DriveTestTestSequence, False)> _
        Public Property DateTimeModified() As String
            Get
                Return strDateTimeModified
            End Get
            Set(ByVal value As String)
                strDateTimeModified = value
            End Set
        End Property
        Private intDAQTimeIntervall As Integer = 30
        <clsFieldDescriptor("DAQTimeIntervall", GetType(Integer), 30, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property DAQTimeIntervall() As Integer
            Get
                Return intDAQTimeIntervall
            End Get
            Set(value As Integer)
                intDAQTimeIntervall = value
            End Set
        End Property
        Private bAutoClose As Boolean = False
        <clsFieldDescriptor("AutoClose", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property AutoClose() As Boolean
            Get
                Return bAutoClose
            End Get
            Set(value As Boolean)
                bAutoClose = value
            End Set
        End Property
        Private bAutoCloseOnSuccessOnly As Boolean = False
        <clsFieldDescriptor("AutoCloseOnSuccessOnly", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property AutoCloseOnSuccessOnly() As Boolean
            Get
                Return bAutoCloseOnSuccessOnly
            End Get
            Set(value As Boolean)
                bAutoCloseOnSuccessOnly = value
            End Set
        End Property
        ''' <summary>
        ''' Backs DialogAutoClose, not the AutoClose flag, despite the field name. It starts at 10.
        ''' </summary>
        Private intAutoClose As Integer = 10
        <clsFieldDescriptor("DialogAutoClose", GetType(Integer), 10, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property DialogAutoClose() As Integer
            Get
                Return intAutoClose
            End Get
            Set(value As Integer)
                intAutoClose = value
            End Set
        End Property
        Private intElapsedTime As Integer = 0
        <clsFieldDescriptor("ElapsedTime", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property ElapsedTime As Integer
            Get
                Return intElapsedTime
            End Get
            Set(value As Integer)
                intElapsedTime = value
            End Set
        End Property
        Private strLogFilePrefix As String = ""
        <clsFieldDescriptor("LogFilePrefix", GetType(String), "", False, enTableNames.DriveTestTestSequence, False)> _
        Public Property LogFilePrefix() As String
            Get
                Return strLogFilePrefix
            End Get
            Set(value As String)
                strLogFilePrefix = value
            End Set
        End Property
        Private strLogFilePath As String = ""
        <clsFieldDescriptor("LogFilePath", GetType(String), "", False, enTableNames.DriveTestTestSequence, False)> _
        Public Property LogFilePath() As String
            Get
                Return strLogFilePath
            End Get
            Set(value As String)
                strLogFilePath = value
            End Set
        End Property
        Private bParameterizeControlBox As Boolean = False
        <clsFieldDescriptor("ParameterizeControlBox", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property ParameterizeControlBox() As Boolean
            Get
                Return bParameterizeControlBox
            End Get
            Set(value As Boolean)
                bParameterizeControlBox = value
            End Set
        End Property
        Private strLPFParameterFilePath As String = ""
        <clsFieldDescriptor("LPFParameterFile", GetType(String), "", False, enTableNames.DriveTestTestSequence, False)> _
        Public Property LPFParameterFilePath() As String
            Get
                Return strLPFParameterFilePath
            End Get
            Set(value As String)
                strLPFParameterFilePath = value
            End Set
        End Property
        Private intMotGrp As Integer = 0
        <clsFieldDescriptor("MotGrp", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property MotGrp As Integer
            Get
                Return intMotGrp
            End Get
            Set(ByVal value As Integer)
                intMotGrp = value
            End Set
        End Property
        Private bAutoMove As Boolean = False
        <clsFieldDescriptor("AutoMove", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property AutoMove As Boolean
            Get
                Return bAutoMove
            End Get
            Set(ByVal value As Boolean)
                bAutoMove = value
            End Set
        End Property
        Private intAutoMoveCycles As Integer = 0
        <clsFieldDescriptor("AutoMoveCycles", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property AutoMoveCycles As Integer
            Get
                Return intAutoMoveCycles
            End Get
            Set(ByVal value As Integer)
                intAutoMoveCycles = value
            End Set
        End Property
        Private bStartAtLowestPos As Boolean = False
        <clsFieldDescriptor("StartAtLowestPos", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property StartAtLowestPos As Boolean
            Get
                Return bStartAtLowestPos
            End Get
            Set(ByVal value As Boolean)
                bStartAtLowestPos = value
            End Set
        End Property
        Private intLastCyclesCalcStatisticals As Integer = 1
        <clsFieldDescriptor("LastCyclesCalcStats", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property LastCyclesCalcStatisticals As Integer
            Get
                Return intLastCyclesCalcStatisticals
            End Get
            Set(ByVal value As Integer)
                intLastCyclesCalcStatisticals = value
            End Set
        End Property
        Private bFinalMove As Boolean = False
        <clsFieldDescriptor("FinalMove", GetType(Boolean), False, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property FinalMove As Boolean
            Get
                Return bFinalMove
            End Get
            Set(ByVal value As Boolean)
                bFinalMove = value
            End Set
        End Property
        ''' <summary>
        ''' The memory-position target starts at 1, while the plain position target below starts at
        ''' 0.
        ''' </summary>
        Private intFinalMoveToMemPos As Integer = 1
        <clsFieldDescriptor("FinalMoveMemPos", GetType(Integer), 1, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property FinalMoveToMemPos As Integer
            Get
                Return intFinalMoveToMemPos
            End Get
            Set(ByVal value As Integer)
                intFinalMoveToMemPos = value
            End Set
        End Property

        Private intFinalMoveToPos As Integer = 0
        <clsFieldDescriptor("FinalMovePos", GetType(Integer), 0, False, enTableNames.DriveTestTestSequence, False)> _
        Public Property FinalMoveToPos As Integer
            Get
                Return intFinalMoveToPos
            End Get
            Set(ByVal value As Integer)
                intFinalMoveToPos = value
            End Set
        End Property

        ''' <summary>
        ''' Created on first read, so CommonParameter never returns Nothing, even after being set to
        ''' Nothing. toXML relies on this when it passes the list to the helper.
        ''' </summary>
        Private lstCommonParameter As List(Of clsDriveTestMeasurementBaseV2)
        Public Property CommonParameter As List(Of clsDriveTestMeasurementBaseV2)
            Get
                If lstCommonParameter Is Nothing Then
                    lstCommonParameter = New List(Of clsDriveTestMeasurementBaseV2)
                End If
                Return lstCommonParameter
            End Get
            Set(value As List(Of clsDriveTestMeasurementBaseV2))
                lstCommonParameter = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same lazy creation as CommonParameter, so FWDependendParameter never returns
        ''' Nothing either.
        ''' </summary>
        Private lstFWDependendParameter As List(Of clsDriveTestMeasurementBaseV2)
        Public Property FWDependendParameter As List(Of clsDriveTestMeasurementBaseV2)
            Get
                If lstFWDependendParameter Is Nothing Then
                    lstFWDependendParameter = New List(Of clsDriveTestMeasurementBaseV2)
                End If
                Return lstFWDependendParameter
            End Get
            Set(value As List(Of clsDriveTestMeasurementBaseV2))
                lstFWDependendParameter = value
            End Set
        End Property
        ''' <summary>
        ''' Overwrites the three modification fields directly. The date comes from
        ''' Now.ToShortDateString, so it follows the current culture's short date format and carries
        ''' no time of day.
        ''' </summary>
        Public Sub setModifiedInfo()
            strPCModified = clsSysInfo.getPCName
            strUserModified = clsSysInfo.getUserIdentity
            strDateTimeModified = Now.ToShortDateString
        End Sub
        ''' <summary>
        ''' Every new instance is stamped with the current PC, user and date.
        ''' </summary>
        Public Sub New()
            setModifiedInfo()
        End Sub
        ''' <summary>
        ''' Chains to the parameterless constructor, so the modification stamp is set before the
        ''' path is stored.
        ''' </summary>
        Public Sub New(strFilePath As String)
            Me.New()
            Me.strPath = strFilePath
        End Sub

        ''' <summary>
        ''' Writes the ldtestsequence wrapper, then the instance's own XML, then the CommonParameter
        ''' and FWDependendParameter blocks, then the instance's closing tag and the wrapper's
        ''' closing tag. The lists therefore land between the instance's XML and its closing tag.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim stbReturn As New Text.StringBuilder
            stbReturn.Append(clsXmlHelper.getOpenXmlTag("ldtestsequence"))
            ' The two list blocks are built in a separate builder and appended only after the
            ' instance's own XML has been written.
            Dim stbContent As New Text.StringBuilder
            stbContent.Append(clsXmlHelper.getOpenXmlTag("CommonParameter"))
            ' Each list goes through the helper's list serialiser inside its own named wrapper
            ' element; common parameters always come before firmware-dependent ones.
            stbContent.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDriveTestMeasurementBaseV2)(CommonParameter))
            stbContent.Append(clsXmlHelper.getClosingTag("CommonParameter"))
            stbContent.Append(clsXmlHelper.getOpenXmlTag("FWDependendParameter"))
            stbContent.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDriveTestMeasurementBaseV2)(FWDependendParameter))
            stbContent.Append(clsXmlHelper.getClosingTag("FWDependendParameter"))
            ' Writes this instance through the generic helper; its closing tag is added separately
            ' after the lists.
            stbReturn.Append(clsXmlHelper.getXmlStringFromObject(Of clsDriveTestTestSequence)(Me, Nothing, Nothing, Nothing, False, False))
            stbReturn.Append(stbContent.ToString)
            ' The closing tag is derived from the class type, to pair with the element written for
            ' the instance above.
            stbReturn.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsDriveTestTestSequence)))
            stbReturn.Append(clsXmlHelper.getClosingTag("ldtestsequence"))
            Return stbReturn.ToString
        End Function

    End Class
End Namespace
