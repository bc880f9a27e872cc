' Describes one persisted view record (an ID, a description and a password string) mapped to the
' View table, and offers XML export, a shallow Clone and a deep CloneDeep built on binary
' serialization.
Option Explicit On
Imports System.Xml.Serialization
Imports System.IO
Imports Garrovik.Tools.Utilities
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
    ''' <summary>
    ''' The Serializable attribute is required by CloneDeep, whose BinaryFormatter copies every
    ''' field of the object.
    ''' </summary>
    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.View)> _
    Public Class clsView : Implements ISerializationInterface, System.ICloneable


#Region "Properties"

        <clsFieldDescriptor("ID", GetType(Int32), -1, True, enTableNames.View, True)> _
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
            End Set
        End Property

        <clsFieldDescriptor("V_Description", GetType(String), "", False, enTableNames.View, False)> _
        Public Property Description() As String
            Get
                Return strDescription
            End Get
            Set(ByVal value As String)
                strDescription = value
            End Set
        End Property

        ''' <summary>
        ''' The PWD property is stored in the Passwd column as the plain string it is given.
        ''' </summary>
        <clsFieldDescriptor("Passwd", GetType(String), "", False, enTableNames.View, False)> _
        Public Property PWD() As String
            Get
                Return strPWD
            End Get
            Set(ByVal value As String)
                strPWD = value
            End Set
        End Property

#End Region

#Region "Functions"
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Return clsXmlHelper.getXmlStringFromObject(Me)
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' All fields are Integer or String, and strings are immutable, so changing a property
            ' on the copy does not affect the original.
            Return MemberwiseClone() 'Shallow Copy
        End Function

        Public Function CloneDeep() As Object
            ' 50000 is only the starting capacity; the stream grows if the serialized object is
            ' larger.
            Dim mem = New MemoryStream(50000)
            Dim bin As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            'Serializes the object to memmory
            bin.Serialize(mem, Me)
            'Resets the position in the stream
            mem.Seek(0, SeekOrigin.Begin)
            'Deserializes the object from the stream
            Dim newObject As Object = bin.Deserialize(mem)
            ' The copy is already built from the stream, so closing it here does not affect the
            ' returned object.
            mem.Close()

            Return newObject
        End Function
#End Region

#Region "Private"
        Private intID As Integer
        Private strDescription As String
        Private strPWD As String
#End Region

    End Class
End Namespace
