' Defines four attribute classes, each allowed only on properties, that carry per-field metadata:
' a display name and order, extended display settings, sort and filter flags, and clone flags.
' Each class only holds data. Its constructor copies the positional arguments into private fields,
' and read/write properties return them unchanged. There is no validation and no default other
' than the optional updateName flag. Nothing here reads the attributes; a caller gets them from a
' property through reflection and interprets the stored values. AttributeUsage leaves
' AllowMultiple at its default of False, so a property can carry at most one instance of each
' class.
Imports System.Drawing.Design
Imports GarroVik.GUICommunication

Namespace ObjectData

	' A userfriendly name has been defined for this field. 
	<AttributeUsage(AttributeTargets.Property)>
	Public Class clsFieldDescriptorUserfriendly
		Inherits System.Attribute

		''' <summary>
		''' These backing fields change only through the constructor or the public setters. Because
		''' the setters are public, an attribute usage can also supply any of these values as a
		''' named argument.
		''' </summary>
		Private strFieldName As String, intOrder As Integer
		Private oFieldType As Type
		Private strValue As String

		''' <summary>
		''' Arguments are stored as given, with no checks. They come from an attribute declaration,
		''' so they must be constants: fieldType is written as a GetType expression and value as a
		''' string literal or Nothing.
		''' </summary>
		Public Sub New(ByVal fieldName As String, ByVal order As Integer, ByVal fieldType As Type, ByVal value As String)
			strFieldName = fieldName
			intOrder = order
			oFieldType = fieldType
			strValue = value
		End Sub

		Public Property FieldName As String
			Get
				Return strFieldName
			End Get
			Set(value As String)
				strFieldName = value
			End Set
		End Property

		Public Property FieldType As Type
			Get
				Return oFieldType
			End Get
			Set(value As Type)
				oFieldType = value
			End Set
		End Property

		Public Property Order As Integer
			Get
				Return intOrder
			End Get
			Set(value As Integer)
				intOrder = value
			End Set
		End Property

		Public Property Value As String
			Get
				Return strValue
			End Get
			Set(value As String)
				strValue = value
			End Set
		End Property
	End Class

	' This attribute contains more information for the display of the property as Userfriendly
	<AttributeUsage(AttributeTargets.Property)>
	Public Class clsFieldDescriptorUserfriendlyExtended
		Inherits System.Attribute

		''' <summary>
		''' These fields repeat those of clsFieldDescriptorUserfriendly instead of deriving from it.
		''' A lookup for clsFieldDescriptorUserfriendly therefore does not return this attribute,
		''' and a property that needs both must carry both.
		''' </summary>
		Private strFieldName As String, intOrder As Integer
		Private oFieldType As Type
		Private strValue As String,
				strGroupname As String,
				oRegion As GarroVik.GUICommunication.enDisplayRegion
		Private bCombobox As Boolean,
				strInvokePropertyname As String,
				strHidingRules As String,
				bReadOnly As Boolean,
				intMaxCharacters As Integer
		Private intInputboxWidth As Integer

		''' <summary>
		''' Parameter order differs from field order: dispreadonly is last but assigned first. Each
		''' assignment is independent, so the order inside the body has no effect, but callers must
		''' match the parameter list exactly. maxchars and inputboxwidth are kept even when they are
		''' zero or negative.
		''' </summary>
		Public Sub New(ByVal fieldName As String, ByVal order As Integer, ByVal fieldType As Type, ByVal value As String, ByVal dispgroupname As String, ByVal dispregion As GarroVik.GUICommunication.enDisplayRegion, ByVal dispcombobox As Boolean, ByVal invokeproperty As String, ByVal hidingrulesstring As String, ByVal maxchars As Integer, ByVal inputboxwidth As Integer, ByVal dispreadonly As Boolean)
			bReadOnly = dispreadonly
			strFieldName = fieldName
			intOrder = order
			oFieldType = fieldType
			strValue = value

			strGroupname = dispgroupname
			oRegion = dispregion
			bCombobox = dispcombobox
			strInvokePropertyname = invokeproperty
			strHidingRules = hidingrulesstring
			intMaxCharacters = maxchars

			intInputboxWidth = inputboxwidth
		End Sub

		Public Property FieldName As String
			Get
				Return strFieldName
			End Get
			Set(value As String)
				strFieldName = value
			End Set
		End Property

		Public Property FieldType As Type
			Get
				Return oFieldType
			End Get
			Set(value As Type)
				oFieldType = value
			End Set
		End Property

		Public Property Order As Integer
			Get
				Return intOrder
			End Get
			Set(value As Integer)
				intOrder = value
			End Set
		End Property

		Public Property Value As String
			Get
				Return strValue
			End Get
			Set(value As String)
				strValue = value
			End Set
		End Property

		Public Property Groupname As String
			Get
				Return strGroupname
			End Get
			Set(value As String)
				strGroupname = value
			End Set
		End Property

		Public Property DisplayRegion As GarroVik.GUICommunication.enDisplayRegion
			Get
				Return oRegion
			End Get
			Set(value As GarroVik.GUICommunication.enDisplayRegion)
				oRegion = value
			End Set
		End Property

		Public Property AsCombobox As Boolean
			Get
				Return bCombobox
			End Get
			Set(value As Boolean)
				bCombobox = value
			End Set
		End Property

		''' <summary>
		''' Returns strHidingRules, which is the hidingrulesstring constructor argument, under the
		''' name DisplayRules. The text is stored without being parsed.
		''' </summary>
		Public Property DisplayRules As String
			Get
				Return strHidingRules
			End Get
			Set(value As String)
				strHidingRules = value
			End Set
		End Property

		''' <summary>
		''' Holds only a property name as text; nothing here resolves it to a member.
		''' </summary>
		Public Property InvokePropertyname As String
			Get
				Return strInvokePropertyname
			End Get
			Set(value As String)
				strInvokePropertyname = value
			End Set
		End Property

		Public Property IsReadOnly As Boolean
			Get
				Return bReadOnly
			End Get
			Set(value As Boolean)
				bReadOnly = value
			End Set
		End Property

		Public Property MaxCharacters As Integer
			Get
				Return intMaxCharacters
			End Get
			Set(value As Integer)
				intMaxCharacters = value
			End Set
		End Property

		Public Property WidthOfInputbox As Integer
			Get
				Return intInputboxWidth
			End Get
			Set(value As Integer)
				intInputboxWidth = value
			End Set
		End Property
	End Class

	' Defines whether a variable can be sorted or not
	<AttributeUsage(AttributeTargets.Property)>
	Public Class clsFieldDescriptorSortFilterAttribute
		Inherits System.Attribute

		Private bSortable As Boolean, bFilterable As Boolean
		Private intFilterGroupScope As GarroVik.GUICommunication.enFilterGroupScope
		''' <summary>
		''' notIncludeValue is typed Object, so the declaration may pass any constant, enum value or
		''' GetType result. It is stored without conversion and is never compared with oFieldType.
		''' </summary>
		Private oFieldType As Type, oNotIncludeValue As Object

		''' <summary>
		''' Unlike the other constructors in this file, this one takes the field type last.
		''' </summary>
		Public Sub New(ByVal sortable As Boolean, ByVal filterable As Boolean, ByVal filtergroupscope As GarroVik.GUICommunication.enFilterGroupScope, ByVal notIncludeValue As Object, ByVal fieldType As Type)
			bSortable = sortable
			bFilterable = filterable
			oFieldType = fieldType
			oNotIncludeValue = notIncludeValue

			intFilterGroupScope = filtergroupscope
		End Sub

		Public Property IsSortable As Boolean
			Get
				Return bSortable
			End Get
			Set(value As Boolean)
				bSortable = value
			End Set
		End Property

		Public Property IsFilterable As Boolean
			Get
				Return bFilterable
			End Get
			Set(value As Boolean)
				bFilterable = value
			End Set
		End Property

		Public Property FilterGroupScope As GarroVik.GUICommunication.enFilterGroupScope
			Get
				Return intFilterGroupScope
			End Get
			Set(value As GarroVik.GUICommunication.enFilterGroupScope)
				intFilterGroupScope = value
			End Set
		End Property

		' To Include or not to Include using the Filter Element which is shown in the History List or Objects List
		Public Property NotIncludeValue As Object
			Get
				Return oNotIncludeValue
			End Get
			Set(value As Object)
				oNotIncludeValue = value
			End Set
		End Property

		Public Property FieldType As Type
			Get
				Return oFieldType
			End Get
			Set(value As Type)
				oFieldType = value
			End Set
		End Property
	End Class

	''' <summary>
	''' Holds the two flags IsCloneable and IsUpdateName. With a single argument, as in
	''' clsFieldDescriptorCloneElement(True), IsUpdateName is False because updateName is optional.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property)>
	Public Class clsFieldDescriptorCloneElement
		Inherits System.Attribute

		Private bCloneable As Boolean, bUpdateName As Boolean

		Public Sub New(ByVal cloneable As Boolean, Optional ByVal updateName As Boolean = False)
			bCloneable = cloneable
			bUpdateName = updateName
		End Sub

		Public Property IsCloneable As Boolean
			Get
				Return bCloneable
			End Get
			Set(value As Boolean)
				bCloneable = value
			End Set
		End Property

		Public Property IsUpdateName As Boolean
			Get
				Return bUpdateName
			End Get
			Set(value As Boolean)
				bUpdateName = value
			End Set
		End Property
	End Class
End Namespace
