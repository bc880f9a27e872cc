' Describes one persisted USB stick: an ID, a description, a short name and a mask index, mapped
' to the UserStick table. Setting MaskIndex stores 2 to the power of the index as the color value.
' UserStickMaskColor returns that value, while UserStickColor and IsUserStick map it to a drawing
' color and a user-stick flag. ChangeLog tracks edits: an ID of -1 marks a new entry,
' setPrimaryKey resets the state to NotChanged, and a later ChangedValue cannot replace NewEntry.
Option Explicit On
Imports System.Xml.Serialization
Imports Garrovik.Tools.Utilities
Imports Garrovik.SQLDBXMLStore
Imports System.Drawing

Namespace ObjectData
    ''' <summary>
    ''' Contains one USBstick with all his properties
    ''' </summary>
    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.UserStick)> _
    Public Class clsUserstick : Implements ISerializationInterface, IChangeLogInterface

#Region "Properties"
        ''''<summary>The ID of the usb stick</summary>
        <clsFieldDescriptor("ID", GetType(Int32), -1, True, enTableNames.UserStick, True)> _
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
                ' Only -1 changes the log; the field itself starts at 0, so a fresh instance is
                ' not a new entry until ID is set to -1.
                If value = -1 Then
                    ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
                End If
            End Set
        End Property

        ''''<summary>The description of the usb stick</summary>
        <clsFieldDescriptor("U_Description", GetType(String), "", False, enTableNames.UserStick, False)> _
        Public Property Description() As String
            Get
                Return strDescription
            End Get
            Set(ByVal value As String)
                strDescription = value
            End Set
        End Property

        ''''<summary>The short name of the usb stick</summary>
        <clsFieldDescriptor("U_ShortName", GetType(String), "", False, enTableNames.UserStick, False)> _
        Public Property ShortName() As String
            Get
                Return strShortName
            End Get
            Set(ByVal value As String)
                strShortName = value
            End Set
        End Property

        ''''<summary>The ID of the color for the usb stick in masking</summary>
        <clsFieldDescriptor("U_MaskIndex", GetType(Int32), 0, False, enTableNames.UserStick, False)> _
        Public Property MaskIndex() As Integer
            Get
                Return intMaskIndex
            End Get
            Set(ByVal value As Integer)
                intMaskIndex = value

                ' The index becomes a power of two; for example, index 0 gives 1 and index 3 gives
                ' 8. Any result that matches no listed enUserStickColor member falls to Case Else
                ' in UserStickColor and IsUserStick.
                enColorID = Math.Pow(2, value)

            End Set
        End Property


        ''' <summary>
        ''' Color for masking
        ''' </summary>
        Public ReadOnly Property UserStickMaskColor() As enUserStickColor
            Get
                Return enColorID
            End Get
        End Property

        ''' <summary>
        ''' Color for masking
        ''' </summary>
        Public ReadOnly Property UserStickColor() As Color
            Get
                ' The color value set by MaskIndex picks the drawing color.
                Select Case enColorID
                    Case enUserStickColor.BLACK
                        Return Color.Black
                    Case enUserStickColor.GREEN
                        Return Color.Green
                    Case enUserStickColor.RED
                        Return Color.Red
                    Case enUserStickColor.YELLOW
                        Return Color.Yellow
                    ' Any value other than the four listed colors is drawn black.
                    Case Else
                        Return Color.Black
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Returns TRUE if it is a User stick, else false
        ''' </summary>
        Public ReadOnly Property IsUserStick() As Boolean
            Get
                ' Red, green and yellow count as user sticks; black and any unlisted value do not.
                Select Case enColorID
                    Case enUserStickColor.BLACK
                        Return False
                    Case enUserStickColor.RED, enUserStickColor.GREEN, enUserStickColor.YELLOW
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property
#End Region

#Region "Functions"
        ''' <summary>
        ''' Returns this setup as XML
        ''' </summary>
        ''' <returns></returns>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Return clsXmlHelper.getXmlStringFromObject(Me)
        End Function

        ''' <summary>
        ''' Sets a new primary key for a unserialized clsUserstick. The changedLog valueis set to notChanged
        ''' </summary>
        ''' <param name="intNewID"></param>
        ''' <remarks></remarks>
        Public Sub setPrimaryKey(intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
            ' The field is written directly, skipping the ID setter, so even -1 does not set
            ' NewEntry here; the log always ends as NotChanged.
            intID = intNewID
            ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
        End Sub

        Public Property ChangeLog As IChangeLogInterface.enChangeLog
            Get
                Return oChangeLog
            End Get
            Set(value As IChangeLogInterface.enChangeLog)
                ' A ChangedValue is ignored while the entry is NewEntry, so edits to an unsaved
                ' stick keep it new; every other value, including NotChanged, is stored.
                If Not (value = IChangeLogInterface.enChangeLog.ChangedValue And ChangeLog = IChangeLogInterface.enChangeLog.NewEntry) Then
                    oChangeLog = value
                End If
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Shows only the description; a description of Nothing is formatted as an empty
            ' string.
            Return String.Format("{0}", strDescription)
        End Function
#End Region

        Private intID As Integer
        Private strDescription As String
        Private strShortName As String
        Private intColorID As Integer
        Private enColorID As enUserStickColor
        Private intMaskIndex As Integer
        Private enColorMask As enUserStickColor
        ''' <summary>
        ''' The change log starts as NotChanged.
        ''' </summary>
        Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged

    End Class
End Namespace
