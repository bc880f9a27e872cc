Imports System.Reflection
''' <summary>
''' Helper class for cloning generic objects
''' </summary>
Public Class clsCloner


#Region "[Clone]"

    ''' <summary>
    ''' Clones a generic source object
    ''' </summary>
    ''' <param name="oSource">The source object to clone</param>
    ''' <param name="oTargetType">The target type for the cloned object</param>
    ''' <returns>The cloned object</returns>
    Public Shared Function Clone(ByVal oSource As Object, ByVal oTargetType As System.Type) As Object

        Return clsCloner.Clone(oSource, oTargetType, False)

    End Function

    ''' <summary>
    ''' Clones a generic source object
    ''' </summary>
    ''' <param name="oSource">The source object to clone</param>
    ''' <returns>The cloned object</returns>
    Public Shared Function Clone(ByVal oSource As Object) As Object

        Return clsCloner.Clone(oSource, oSource.GetType, False)

    End Function

    ''' <summary>
    ''' Clones a generic source object
    ''' <remarks>If the bUseIClonableForFields is set to 'True' the Clone-method will be called on properties that implement the ICloneable interface</remarks>
    ''' </summary>
    ''' <param name="oSource">The source object to clone</param>
    ''' <param name="bUseIClonableForFields">If the bUseIClonableForFields is set to 'True' the Clone-method will be called on properties that implement the ICloneable interface</param>
    ''' <returns>The cloned object</returns>
    Public Shared Function Clone(ByVal oSource As Object, ByVal bUseIClonableForFields As Boolean) As Object

        Return clsCloner.Clone(oSource, oSource.GetType, bUseIClonableForFields)

    End Function

    ''' <summary>
    ''' Clones a generic source object
    ''' <remarks>If the bUseIClonableForFields is set to 'True' the Clone-method will be called on properties that implement the ICloneable interface</remarks>
    ''' </summary>
    ''' <param name="oSource">The source object to clone</param>
    ''' <param name="oTargetType">The target type for the cloned object</param>
    ''' <param name="bUseIClonableForFields">If the bUseIClonableForFields is set to 'True' the Clone-method will be called on properties that implement the ICloneable interface</param>
    ''' <returns>The cloned object</returns>
    Public Shared Function Clone(ByVal oSource As Object, ByVal oTargetType As System.Type, ByVal bUseIClonableForFields As Boolean) As Object

        ''Das zurückzugebende Objekt
        Dim oCloneObject As Object = Nothing

        ''Den Typen des Source-Objektes erfassen
        Dim oSourceType As Type = oSource.GetType()

        ''Die vorhandenen Fields des Objekts erfassen
        Dim oFields As FieldInfo()

        ''Pruefen, ob der Target-Typ vom Source-Typen abgeleitet ist
        If Not (oTargetType Is oSourceType OrElse oTargetType.IsSubclassOf(oSourceType)) Then
            Throw (New Exception("target type is not derived from source"))
        End If

        ''Das zurückzugebende Clone-Objekt instanzieren...
        oCloneObject = oTargetType.Assembly.CreateInstance(oTargetType.FullName)

        ''Feststellen, welche Fields die Source-Klasse hat
        Dim oCurrentType As Type = oSourceType
        Do While oCurrentType IsNot Nothing
        oFields = oCurrentType.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)

        For Each oField As FieldInfo In oFields

            Dim oValue As Object = oField.GetValue(oSource)

            If TypeOf oValue Is ICloneable AndAlso bUseIClonableForFields Then

                oField.SetValue(oCloneObject, CType(oValue, ICloneable).Clone())

            Else

                oField.SetValue(oCloneObject, oValue)

            End If

        Next

        oCurrentType = oCurrentType.BaseType
        Loop

        Return oCloneObject

    End Function

#End Region

End Class
