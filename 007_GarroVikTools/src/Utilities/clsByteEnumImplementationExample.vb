Namespace Utilities
	''' <summary>
	''' This class demonstrates how to build an 'enum' class on clsComparableEnumBaseType(Of Byte)
	''' that can be used as the type of a variable. Moreover, this custom 'enum' allows adding
	''' new options (members) at runtime.
	''' </summary>
	Public Class clsByteEnumImplementationExample
		Inherits clsComparableEnumBaseType(Of Byte)
		Implements IEnumTypeImplementation

		Public Sub New()
			MyBase.New()
			' Every instance runs this, but only the first instance constructed creates the shared
			' helper, passing itself.
			Me.InitEnumBaseTypeHelper()
		End Sub

		Public Sub New(ByVal strName As String, ByVal btValue As Byte)
			Me.New()
			' Registers this instance with the shared helper under the given name and value.
			Me.AddEnumBaseTypeHelper(strName, btValue)
		End Sub

		' Shared helper that manages the members of this enum type.
		Private Shared o As clsEnumBaseTypeHelper(Of Byte, clsComparableEnumBaseType(Of Byte))

		''' <summary>
		''' Creates the shared helper only once, so that repeated calls
		''' do not replace the helper that already holds the members.
		''' </summary>
		Private Sub InitEnumBaseTypeHelper() Implements IEnumTypeImplementation.InitEnumBaseTypeHelper
			If Not o Is Nothing Then
				Return
			End If

			o = New clsEnumBaseTypeHelper(Of Byte, clsComparableEnumBaseType(Of Byte))(Me)
		End Sub

		Private Sub AddEnumBaseTypeHelper(ByVal strName As String, ByVal btValue As Byte)
			o.Add(Me, strName, btValue)
		End Sub

		''' <summary>
		''' Each member registers itself through the named constructor, with values 1 to 5 in
		''' declaration order.
		''' </summary>
		Public Shared ReadOnly Awful As New clsByteEnumImplementationExample("Awful", 1)
		Public Shared ReadOnly Bad As New clsByteEnumImplementationExample("Bad", 2)
		Public Shared ReadOnly Medium As New clsByteEnumImplementationExample("Medium", 3)
		Public Shared ReadOnly Good As New clsByteEnumImplementationExample("Good", 4)
		Public Shared ReadOnly Awesome As New clsByteEnumImplementationExample("Awesome", 5)

	End Class
End Namespace
