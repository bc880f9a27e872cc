' Tells the designer how to handle FileExtension values. It renders them as text, turns them into
' constructor calls for generated code, and exposes their properties so the property grid can
' expand them. Any other target type is passed on to the base TypeConverter.
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization

Namespace FileDialog

    Public Class FileExtensionEditorTypeConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
            Dim result As Boolean
            If destinationType Is GetType(String) Then
                result = True
            ElseIf destinationType Is GetType(InstanceDescriptor) Then
                result = True
            Else
                result = MyBase.CanConvertTo(context, destinationType)
            End If
            Return result
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            Dim result As Object
            If destinationType Is GetType(String) Then
                Dim oExtension As FileExtension = CType(value, FileExtension)
                ' The text form is "description,extension", so the defaults show as "AllFiles,*".
                result = String.Format("{0},{1}", oExtension.Description.ToString(), oExtension.FileExtension.ToString())
            ElseIf destinationType = GetType(InstanceDescriptor) Then
                Dim oExtension As FileExtension = CType(value, FileExtension)
                ' Arguments follow the two-string constructor's order, extension then description.
                ' The final True marks the descriptor as complete, so the serializer emits only
                ' that constructor call.
                result = New InstanceDescriptor(GetType(FileExtension).GetConstructor(New Type() {GetType(String), GetType(String)}), New Object() {oExtension.FileExtension, oExtension.Description}, True)
            Else
                result = MyBase.ConvertTo(context, culture, value, destinationType)
            End If
            Return result
        End Function

        Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
            ' Ignores value and attributes and returns every property descriptor of FileExtension,
            ' including the read-only FileExtensions array.
            Return TypeDescriptor.GetProperties(GetType(FileExtension))
        End Function

    End Class

End Namespace
