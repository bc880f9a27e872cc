' Loads a type by reflection, either from an assembly file path or from an assembly embedded as a
' manifest resource of the executing assembly. It creates an instance with the parameterless
' constructor and calls a public method by name. Each call returns a status code, and the actual
' result goes in a ByRef argument: 0 means success, -10 means the class was not found in the
' assembly, and -20 means the method was not found. All other failures are rethrown.
' GetInvokeClass can hand back the resolved Type, so the InvokeMethod overloads that take a Type
' can reuse it without looking it up again.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Utilities
Public Class clsMethodInvoker
	Public Shared Function GetInvokeClass(ByVal bLoadInternalAssembly As Boolean, ByVal sFilePathOrAssemblyName As String, ByVal sFullClassName As String, ByRef oReturnValue As Object) As Integer
		' Overload that discards the resolved Type.
		Return GetInvokeClass(bLoadInternalAssembly, sFilePathOrAssemblyName, sFullClassName, oReturnValue, Nothing)
	End Function

	''' <returns>Return 0 for Success: Others for error</returns>
	''' <remarks>
	''' oType returns a system type that can be used in further calls for InvokeMethod()
	''' </remarks>
	Public Shared Function GetInvokeClass(ByVal bLoadInternalAssembly As Boolean, ByVal sFilePathOrAssemblyName As String, ByVal sFullClassName As String, ByRef oReturnValue As Object, ByRef oType As Type) As Integer
		Try
			' Reset before loading, so on the -10 path the caller gets a bare Object rather than
			' whatever the argument held before.
			oReturnValue = New Object()

			Dim oClassObject As Assembly

			If bLoadInternalAssembly Then
				oClassObject = LoadInternalAssembly(sFilePathOrAssemblyName)
			Else
				' This branch treats the argument as a file path. The internal branch treats it as
				' an assembly name and looks it up among the embedded resources.
				oClassObject = Assembly.LoadFrom(sFilePathOrAssemblyName)
			End If

			'An instance of the class 'oClassNameSpace.oClassName'
			oType = oClassObject.GetType(sFullClassName)
			' -10 means the assembly loaded but has no type with this full name, namespace
			' included. If LoadInternalAssembly returned Nothing, the GetType call above throws
			' instead, and that exception is rethrown.
			If oType Is Nothing Then
				Return -10
			End If

			Dim oReturnInstance As Object
			' The type needs a public parameterless constructor. Otherwise CreateInstance throws
			' and the exception is rethrown.
			oReturnInstance = Activator.CreateInstance(oType)

			oReturnValue = oReturnInstance
			Return 0
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
		' Uses the runtime type of the instance, so oClassInstance must not be Nothing here.
		Return InvokeMethod(oClassInstance, oClassInstance.GetType(), sMethodName, oParameters, oReturnValue)
	End Function

	Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal oType As Type, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
		Try
			' Looking up by name alone finds only public methods, and it throws if the name is
			' overloaded. Use the arTypes overloads to pick one signature.
			Dim oMethod As MethodInfo = oType.GetMethod(sMethodName)
			If oMethod Is Nothing Then
				Return -20
			End If

			' For a shared method the instance is ignored. oParameters must match the method's
			' parameters in count and type, or Invoke throws.
			oReturnValue = oMethod.Invoke(oClassInstance, oParameters)
			Return 0
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal arTypes() As Type, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
		Return InvokeMethod(oClassInstance, oClassInstance.GetType(), arTypes, sMethodName, oParameters, oReturnValue)
	End Function

	Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal oType As Type, ByVal arTypes() As Type, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
		Try
			Dim oMethod As MethodInfo
			' A missing or empty arTypes selects the overload with no parameters. For example,
			' Nothing with "Reset" finds Reset() but not Reset(Integer).
			If arTypes Is Nothing OrElse arTypes.Length = 0 Then
				oMethod = oType.GetMethod(sMethodName, Type.EmptyTypes)
			Else
				oMethod = oType.GetMethod(sMethodName, arTypes)
			End If
			If oMethod Is Nothing Then
				Return -20
			End If

			oReturnValue = oMethod.Invoke(oClassInstance, oParameters)
			Return 0
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Creates a fresh instance on every call, so no state carries over between calls. To keep one
	''' instance, use GetInvokeClass and then InvokeMethod.
	''' </summary>
	Public Shared Function InvokeMethod(ByVal bLoadInternalAssembly As Boolean, ByVal sFilePathOrAssemblyName As String, ByVal sFullClassName As String, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
		Try
			Dim oClassObject As Assembly
			If bLoadInternalAssembly Then
				oClassObject = LoadInternalAssembly(sFilePathOrAssemblyName)
			Else
				oClassObject = Assembly.LoadFrom(sFilePathOrAssemblyName)
			End If

			'An instance of the class 'oClassNameSpace.oClassName'
			Dim oType As Type = oClassObject.GetType(sFullClassName)
			If oType Is Nothing Then
				Return -10
			End If

			Dim oClassInstance As Object = Activator.CreateInstance(oType)

			Dim oMethod As MethodInfo = oType.GetMethod(sMethodName)
			If oMethod Is Nothing Then
				Return -20
			End If

			oReturnValue = oMethod.Invoke(oClassInstance, oParameters)
			Return 0
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' The resource name is the executing assembly's simple name, a dot, and the simple name parsed
	''' from sAssemblyName. For example, "Host" and "Plugin" give "Host.Plugin.dll".
	''' </summary>
	Public Shared Function LoadInternalAssembly(ByVal sAssemblyName As String) As Assembly
        Try
            'Don't add the file extensions, it will add for exe also, we don't want that
            Dim sLoadFileName As String = Assembly.GetExecutingAssembly().GetName().Name + "." + (New AssemblyName(sAssemblyName)).Name

            ' A name that already ends in .dll or .exe (in any case) keeps its extension. Any
            ' other name gets .dll appended.
            If (Not sLoadFileName.ToLower().EndsWith(".dll")) AndAlso (Not sLoadFileName.ToLower().EndsWith(".exe")) Then
                sLoadFileName += ".dll"
            End If

            Dim sResource() As String = Assembly.GetExecutingAssembly().GetManifestResourceNames()

            'Get a resource stream
            Using s As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(sLoadFileName)
                ' The buffer is sized from the stream length. If no resource has this name, the
                ' stream is Nothing, s.Length throws, and the catch returns Nothing.
                Dim byt() As Byte = New Byte(Convert.ToInt32(s.Length - 1)) {}

                s.Read(byt, 0, byt.Length)
                ' Loads the assembly from the bytes, not from a file, so its types are reached
                ' through the Assembly returned here.
                Return Assembly.Load(byt)
            End Using
        Catch ex As Exception
            ' Any failure yields Nothing rather than an exception. The callers above then throw
            ' when they call GetType on it.
            Return Nothing
        End Try
    End Function
End Class

End Namespace
