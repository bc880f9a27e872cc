' Creates objects and calls their methods by reflection on types that are named at run time. An
' assembly comes from one of three sources: a resource embedded in the executing assembly, a file
' path, or an assembly name. The chosen type is then built with its parameterless constructor.
' Results go back through ByRef parameters, and the Integer return carries a status code from
' m_Errors. Other exceptions are rethrown to the caller. A typical sequence is a GetInvokeClass
' overload to get an instance and its Type, then InvokeMethod on them.
Imports System.Reflection

Namespace Utilities
    Public Class clsMethodInvoker

        ''' <summary>
        ''' Status codes are returned as Integer: 0 means success and each failure has a negative
        ''' value, so callers can test for a result below zero.
        ''' </summary>
        Private Enum m_Errors
            OK = 0 ' 正常
            TypeNotFound = -10
            MethodNotFound = -20
            ErrorCreateObject = -30
        End Enum

#Region "GetInvokeClass"

        ''' <summary>
        ''' Loads from an embedded resource when bLoadInternalAssembly is True, otherwise from the
        ''' given file path, and returns the new instance in oReturnValue.
        ''' </summary>
        Public Shared Function GetInvokeClassByFileNameOrPath(ByVal bLoadInternalAssembly As Boolean, ByVal sFileNameOrPath As String, ByVal sFullClassName As String,
                                                              ByRef oReturnValue As Object) As Integer
            Return GetInvokeClass(bLoadInternalAssembly, True, sFileNameOrPath, sFullClassName, oReturnValue, Nothing)
        End Function

        ''' <summary>
        ''' Loads by assembly display name through Assembly.Load, so the runtime's normal probing
        ''' must be able to resolve the assembly.
        ''' </summary>
        Public Shared Function GetInvokeClassByAssemblyName(ByVal sAssemblyFullName As String, ByVal sFullClassName As String,
                                                            ByRef oReturnValue As Object) As Integer
            Return GetInvokeClass(False, False, sAssemblyFullName, sFullClassName, oReturnValue, Nothing)
        End Function

        Public Shared Function GetInvokeClassByFileNameOrPath(ByVal bLoadInternalAssembly As Boolean, ByVal sFileNameOrPath As String, ByVal sFullClassName As String,
                                                              ByRef oReturnValue As Object, ByRef oType As Type) As Integer
            Return GetInvokeClass(bLoadInternalAssembly, True, sFileNameOrPath, sFullClassName, oReturnValue, oType)
        End Function

        Public Shared Function GetInvokeClassByAssemblyName(ByVal sAssemblyFullName As String, ByVal sFullClassName As String,
                                                            ByRef oReturnValue As Object, ByRef oType As Type) As Integer
            Return GetInvokeClass(False, False, sAssemblyFullName, sFullClassName, oReturnValue, oType)
        End Function

        ''' <summary>
        ''' bLoadInternalAssembly takes priority over bIsFilePath; when both are False, the string
        ''' is treated as an assembly name.
        ''' </summary>
        Private Shared Function GetInvokeClass(ByVal bLoadInternalAssembly As Boolean, ByVal bIsFilePath As Boolean, ByVal sFilePathOrAssemblyFullName As String,
                                               ByVal sFullClassName As String, ByRef oReturnValue As Object, ByRef oType As Type) As Integer
            Try
                Dim assembly As Reflection.Assembly
                ' Until a type is found, the caller sees a plain new Object rather than Nothing,
                ' so check for TypeNotFound through the return code, not by testing oReturnValue.
                oReturnValue = New Object
                If bLoadInternalAssembly Then
                    ' 由集合元件載入指定的具名元件 (當 Client 端找不到 DLL 時, 可自集合元件提取)
                    assembly = LoadInternalAssembly(sFilePathOrAssemblyFullName)
                ElseIf bIsFilePath Then
                    ' 由指定檔案路徑載入元件
                    assembly = Reflection.Assembly.LoadFrom(sFilePathOrAssemblyFullName)
                Else
                    ' 由元件名稱載入 (需在執行檔目錄下)
                    assembly = Reflection.Assembly.Load(sFilePathOrAssemblyFullName)
                End If
                Dim sAsmFullName As String = assembly.FullName
                oType = assembly.GetType(sFullClassName)

                If oType Is Nothing Then
                    Return m_Errors.TypeNotFound
                End If

                ' The type needs a public parameterless constructor; otherwise Activator throws
                ' and the exception reaches the caller.
                Dim classObj As Object = Activator.CreateInstance(oType)
                oReturnValue = classObj
                Return m_Errors.OK

            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

#Region "InvokeMethod"

        ''' <summary>
        ''' The method is looked up on the instance's runtime type, so oClassInstance must not be
        ''' Nothing here.
        ''' </summary>
        Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
            Return InvokeMethod(oClassInstance, oClassInstance.GetType(), sMethodName, oParameters, oReturnValue)
        End Function

        ''' <summary>
        ''' Because the Type is passed separately, a Shared method can be called with Nothing as the
        ''' instance.
        ''' </summary>
        Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal oType As Type, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
            Try
                ' A lookup by name alone finds public methods only and throws
                ' AmbiguousMatchException when the name is overloaded; use the arTypes overload to
                ' choose one.
                Dim oMethodInfo As MethodInfo = oType.GetMethod(sMethodName)
                If oMethodInfo Is Nothing Then
                    Return m_Errors.MethodNotFound
                End If
                oReturnValue = oMethodInfo.Invoke(oClassInstance, oParameters)
                Return m_Errors.OK
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal arTypes() As System.Type, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
            Return InvokeMethod(oClassInstance, oClassInstance.GetType(), arTypes, sMethodName, oParameters, oReturnValue)
        End Function

        Public Shared Function InvokeMethod(ByVal oClassInstance As Object, ByVal oType As Type, ByVal arTypes() As System.Type, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
            Try
                Dim oMethodInfo As MethodInfo
                ' For example, if Run is overloaded as Run() and Run(String), passing arTypes as
                ' Nothing selects Run(), while {GetType(String)} selects Run(String).
                If arTypes Is Nothing OrElse arTypes.Length = 0 Then
                    ' type 參數陣列為 null 或沒有任何 type 則搜尋無參數傳入的函數
                    oMethodInfo = oType.GetMethod(sMethodName, Type.EmptyTypes)
                Else
                    oMethodInfo = oType.GetMethod(sMethodName, arTypes)
                End If

                If oMethodInfo Is Nothing Then
                    Return m_Errors.MethodNotFound
                End If
                oReturnValue = oMethodInfo.Invoke(oClassInstance, oParameters)
                Return m_Errors.OK
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Loads, creates, finds and calls in one step, and the created instance is not returned,
        ''' so its state does not persist between calls. When the internal flag is False, the string
        ''' is always treated as a file path.
        ''' </summary>
        Public Shared Function InvokeMethod(ByVal bLoadInternalAssembly As Boolean, ByVal sFilePathOrAssemblyName As String, ByVal sFullClassName As String, ByVal sMethodName As String, ByVal oParameters() As Object, ByRef oReturnValue As Object) As Integer
            Try
                Dim Asm As Assembly
                If bLoadInternalAssembly Then
                    Asm = LoadInternalAssembly(sFilePathOrAssemblyName)
                Else
                    Asm = Assembly.LoadFrom(sFilePathOrAssemblyName)
                End If

                Dim oType As Type
                oType = Asm.GetType(sFullClassName)
                If oType Is Nothing Then
                    Return m_Errors.TypeNotFound
                End If

                Dim connObj As Object
                connObj = Activator.CreateInstance(oType)

                Dim oMethodInfo As MethodInfo
                oMethodInfo = oType.GetMethod(sMethodName)

                If oMethodInfo Is Nothing Then
                    Return m_Errors.MethodNotFound
                End If
                oReturnValue = oMethodInfo.Invoke(connObj, oParameters)

                Return m_Errors.OK
            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

        ''' <summary>
        ''' 載入元件集合內的已具名元件。
        ''' </summary>
        ''' <param name="sAssemblyName">要載入的具名元件名稱</param>
        ''' <returns>Assembly</returns>
        Public Shared Function LoadInternalAssembly(ByVal sAssemblyName As String) As Reflection.Assembly
            Try
                Dim sNewAsmName As String = System.Reflection.Assembly.GetExecutingAssembly().GetName.Name & "." & New System.Reflection.AssemblyName(sAssemblyName).Name
                ' The extension test ignores case, so a name that already ends in .DLL or .exe is
                ' left unchanged.
                If Not sNewAsmName.ToLower().EndsWith(".dll") AndAlso Not sNewAsmName.ToLower().EndsWith(".exe") Then
                    sNewAsmName += ".dll"
                End If
                Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()

                Using stream As IO.Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(sNewAsmName)
                    ' The upper bound of Length - 1 makes the buffer exactly as long as the
                    ' stream, so the whole resource is read into memory and loaded from bytes.
                    Dim aryBytes As Byte() = New Byte(Convert.ToInt32(stream.Length - 1)) {}
                    stream.Read(aryBytes, 0, aryBytes.Length)
                    Return Reflection.Assembly.Load(aryBytes)
                End Using
            Catch ex As Exception
                ' Any failure, including a resource that does not exist, yields Nothing instead of
                ' an exception, so callers must check the result.
                Return Nothing
            End Try
        End Function

    End Class
End Namespace
