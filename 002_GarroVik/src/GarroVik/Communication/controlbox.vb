' Two attributes, both applicable only to fields, are nested in the partial ControlBox class. One
' attribute records a minimum length and a length byte size. The other records a set of device
' classes and answers whether a given device class is ignored.
Imports System.ComponentModel
Imports Lipowsky.Logic.Communication

Namespace GarroVik.Communication

<EditorBrowsable(EditorBrowsableState.Always)>
Partial Public Class ControlBox
  Implements IControlBox

  <EditorBrowsable(EditorBrowsableState.Always)>
  <AttributeUsage(AttributeTargets.Field)>
  Public Class DynamicLengthFieldAttribute
    Inherits Attribute

    ''' <summary>
    ''' Stores both values as given, with no range or sign check.
    ''' </summary>
    Public Sub New(iMinLength As Integer, iLengthByteSize As Integer)
      Me.MinLength = iMinLength
      Me.LengthByteSize = iLengthByteSize
    End Sub

    Private _MinLength As Integer

    Public Property MinLength() As Integer
      Get
        Return _MinLength
      End Get
      Set(value As Integer)
        _MinLength = value
      End Set
    End Property

    Private _LengthByteSize As Integer

    Public Property LengthByteSize() As Integer
      Get
        Return _LengthByteSize
      End Get
      Set(value As Integer)
        _LengthByteSize = value
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Not distribution file related, not released. ReleaseType 1,2,3 ignored, release type 0 used. SupportingDevices no matter on what platform are ignored
  ''' </summary>
  <EditorBrowsable(EditorBrowsableState.Always)>
  <AttributeUsage(AttributeTargets.Field)>
  Public Class IDDefaultIgnoreAttribute
    Inherits Attribute
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves this at None, and IsIgnored treats None as ignoring
    ''' every device class.
    ''' </summary>
    Private devcieClassIgnoreFlag As EnumDeviceClass = EnumDeviceClass.None
    Public ReadOnly Property IgnoredDevicesClasses As EnumDeviceClass
      Get
        Return devcieClassIgnoreFlag
      End Get
    End Property
    Public Sub New(ignoredDevicesClasses As EnumDeviceClass)
      devcieClassIgnoreFlag = ignoredDevicesClasses
    End Sub

    Public Function IsIgnored(deviceClass As EnumDeviceClass) As Boolean
      ' Any class is ignored when the mask is None; otherwise every bit of deviceClass must be in
      ' the mask. For example, with mask A Or B, A is ignored but a class C outside the mask is
      ' not.
      Return (Me.IgnoredDevicesClasses = EnumDeviceClass.None) OrElse ((Me.IgnoredDevicesClasses And deviceClass) = deviceClass)

    End Function
  End Class

End Class

End Namespace
