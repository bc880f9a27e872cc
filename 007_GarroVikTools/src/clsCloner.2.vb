Imports System.Web.Configuration

Public Class clsCloner
    ''' <summary>
    ''' Erstellt eine Kopie des übergebenen Objektes
    ''' erwartet Klasse To
    ''' </summary>
    ''' <param name="oSource"></param>
    ''' <param name="oTargetType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Clone(ByVal oSource As Object, ByVal oTargetType As System.Type) As Object

        Return Clone(oSource, oTargetType, False)

    End Function
    ''' <summary>
    ''' Erstellt eine Kopie des übergebenen Objektes
    ''' </summary>
    ''' <param name="oSource"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Clone(ByVal oSource As Object) As Object

        Return Clone(oSource, oSource.GetType, False)

    End Function
    ''' <summary>
    ''' Erstellt eine Kopie des übergebenen Objektes
    ''' </summary>
    ''' <param name="oSource"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Clone(ByVal oSource As Object, ByVal bUseIClonableForFields As Boolean) As Object

        Return Clone(oSource, oSource.GetType, bUseIClonableForFields)

    End Function
    ''' <summary>
    ''' Clone eines Objektes
    ''' erwartet Klasse To
    ''' </summary>
    ''' <param name="oSource"></param>
    ''' <param name="oTargetType"></param>
    ''' <param name="bUseIClonableForFields"> </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Clone(ByVal oSource As Object, ByVal oTargetType As System.Type, ByVal bUseIClonableForFields As Boolean) As Object

        Dim oTarget As Object = Nothing
        Dim oSourceType As Type = oSource.GetType
        'Wenn das Quellobjekt nicht geerbt ist
        If oTargetType IsNot oSourceType AndAlso Not oTargetType.IsSubclassOf(oSourceType) Then

            Throw New Exception("target type is not derived from source")
        End If


        'Neue Objektinstanz holen
        oTarget = oTargetType.Assembly.CreateInstance(oTargetType.FullName)

        'Private Felder der Basisklassen werden je Klasse geholt
        Dim oCurrentType As Type = oSourceType
        Do While oCurrentType IsNot Nothing
        Dim colFields() As Reflection.FieldInfo = oCurrentType.GetFields( _
          Reflection.BindingFlags.Instance _
          Or Reflection.BindingFlags.Public _
          Or Reflection.BindingFlags.NonPublic _
          Or Reflection.BindingFlags.DeclaredOnly _
        )

        For Each oField As Reflection.FieldInfo In colFields

            'Quellwert holen
            Dim oValue As Object = oField.GetValue(oSource)

            If TypeOf oValue Is ICloneable AndAlso bUseIClonableForFields Then

                'ICloneable-Inferface benutzen, falls vorhanden
                oField.SetValue(oTarget, DirectCast(oValue, ICloneable).Clone)
            Else
                'Direkt übertragen, falls kein ICloneable
                oField.SetValue(oTarget, oValue)
            End If
        Next 'oField
        oCurrentType = oCurrentType.BaseType
        Loop

        Return oTarget

    End Function

End Class
