Imports System.Web.Script.Serialization

Namespace JSON_Parser

    ''' <summary>A parameter of a LOGIClink JSON description in structure version 1.0.0.</summary>
    Public Class Parameter100
        Inherits Parameter
    End Class

    ''' <summary>A parameter of a LOGIClink JSON description in structure version 1.0.1.</summary>
    Public Class Parameter101
        Inherits Parameter
    End Class

    ''' <summary>A named group of parameters of one JSON structure version.</summary>
    Public Class GroupOf(Of TParameter)
        Public Property GroupName As String
        Public Property Parameters As List(Of TParameter)
    End Class

    ''' <summary>
    ''' The root of a LOGIClink JSON description whose parameters deserialize as TParameter, the
    ''' class of its structure version (RootObject holds the plain Parameter).
    ''' </summary>
    Public Class RootObjectOf(Of TParameter)
        Public Property Product As String
        Public Property JSONStructureVersion As String
        Public Property ParameterVersion As String
        Public Property Groups As List(Of GroupOf(Of TParameter))

        <ScriptIgnore()>
        Public ReadOnly Property DictionaryGroups() As Dictionary(Of String, List(Of TParameter))
            Get
                Return Groups.ToDictionary(Function(g) g.GroupName, Function(g) g.Parameters)
            End Get
        End Property
    End Class

    Public Class RootObject100
        Inherits RootObjectOf(Of Parameter100)
    End Class

    Public Class RootObject101
        Inherits RootObjectOf(Of Parameter101)
    End Class

End Namespace
