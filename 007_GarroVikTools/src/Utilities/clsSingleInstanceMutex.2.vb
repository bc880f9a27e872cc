' Detects whether another instance of the entry application is running by holding one named system
' mutex, named after the entry assembly's GuidAttribute. setMutex releases any mutex already held,
' builds a Local\ or Global\ name, creates the mutex and records in OnlyInstance whether this call
' created it. releaseMutex gives the mutex up and closes it.
Imports System.Reflection

Namespace Utilities
Public NotInheritable Class clsSingleInstanceMutex

    Public Enum enMutexType
        LOCAL = 0
        [GLOBAL] = 1
    End Enum

    Private Shared mutex As Threading.Mutex
    ''' <summary>
    ''' Until setMutex runs, MutexName reports this per-session name.
    ''' </summary>
    Private Shared strMutex As String = String.Format("Local\{0}", getAssemblyGuid)
    Private Shared bOnlyInstance As Boolean = False

    Private Sub New()

    End Sub

    Public Shared Function setMutex() As Boolean
        Return setMutex(enMutexType.LOCAL)
    End Function
    Public Shared Function setMutex(ByVal oMutexType As enMutexType) As Boolean

        'bereits ein Mutex vorhanden ? --> anderer Mutex wird verlangt
        If Not mutex Is Nothing Then
            'release alten Mutex
            releaseMutex()
            mutex = Nothing
        End If

        Select Case oMutexType

            Case enMutexType.LOCAL
                'ensure one instance on currrent user
                strMutex = String.Format("Local\{0}", getAssemblyGuid)

            Case enMutexType.GLOBAL
                'ensure one instance across all sessions
                strMutex = String.Format("Global\{0}", getAssemblyGuid)

            Case Else
                'ensure one instance on currrent user
                strMutex = String.Format("Local\{0}", getAssemblyGuid)
        End Select

        ' VB writes the createdNew result back through the OnlyInstance property; if the mutex
        ' already exists it is False and no ownership is taken, so a second instance gets False
        ' back.
        mutex = New Threading.Mutex(True, strMutex, OnlyInstance)

        Return OnlyInstance

    End Function

    Public Shared Sub releaseMutex()

        Try
            ' ReleaseMutex throws when the calling thread does not own the mutex; the exception is
            ' ignored so Close still runs.
            If Not mutex Is Nothing Then mutex.ReleaseMutex()
        Catch ex As Exception

        End Try


        If Not mutex Is Nothing Then mutex.Close()
        mutex = Nothing

    End Sub

    Public Shared ReadOnly Property getAssemblyGuid() As String
        Get
            Dim attributes() As Object = System.Reflection.Assembly.GetEntryAssembly().GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
            ' Without a GuidAttribute on the entry assembly, the name part is an empty string.
            If attributes.Length = 0 Then Return String.Empty
            Return (CType(attributes(0), System.Runtime.InteropServices.GuidAttribute)).Value
        End Get
    End Property
    Public Shared Property OnlyInstance() As Boolean
        Get
            Return bOnlyInstance
        End Get
        Set(ByVal value As Boolean)
            bOnlyInstance = value
        End Set
    End Property
    Public Shared ReadOnly Property MutexName() As String
        Get
            Return strMutex
        End Get
    End Property

End Class
End Namespace
