' Detects whether another copy of the program is already running by creating a named system mutex
' whose name is built from the entry assembly's GuidAttribute. setMutex releases any mutex held
' before, picks the Local\ or Global\ name prefix, creates the mutex while asking for ownership,
' and stores in OnlyInstance whether this call created it. releaseMutex gives up ownership and
' closes the handle. The release succeeds only on the thread that owns the mutex.
#Region "References"
Imports System.Security
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices
#End Region


Namespace Utilities
    ''' <summary>
    ''' Diese Klasse implentiert das Feature nur eine einzige Instanz aktiv zu haben.
    ''' </summary>
    Public NotInheritable Class clsSingleInstanceMutex

#Region "Declarations"

	''' <summary>
	''' Enumerations
	''' </summary>
        Public Enum enMutexType As Integer
            LOCAL = 0
            [GLOBAL] = 1
        End Enum

        Private Shared oMutex As Mutex
        ''' <summary>
        ''' Starts with the Local\ name so MutexName has a value before setMutex runs.
        ''' </summary>
        Private Shared strMutex As String = String.Format("Local\{0}", getAssemblyGuid)
        Private Shared bOnlyInstance As Boolean = False

#End Region

#Region "Konstruktor / Destruktor"

        ''' <summary>
        ''' Default-Konstruktor
        ''' </summary>
        Private Sub New()
        End Sub

#End Region


#Region "Public Methods"

        ''' <summary>
        ''' Einen Mutex anlegen
        ''' </summary>
        ''' <returns>Boolean (True / False)</returns>
        Public Shared Function setMutex() As Boolean

            Return setMutex(enMutexType.LOCAL)

        End Function

        ''' <summary>
        ''' Einen Mutex anlegen
        ''' </summary>
        ''' <param name="oMutexType">enMutextype</param>
        ''' <returns>Boolen (True / False)</returns>
        Public Shared Function setMutex(ByVal oMutexType As enMutexType) As Boolean

            If oMutex IsNot Nothing Then
                releaseMutex()
                oMutex = Nothing
            End If

            Select Case oMutexType
                Case enMutexType.LOCAL
                    strMutex = String.Format("Local\{0}", getAssemblyGuid)
                Case enMutexType.GLOBAL
                    ' Global\ names are shared across all sessions on the machine, while Local\
                    ' names are shared only within the current session.
                    strMutex = String.Format("Global\{0}", getAssemblyGuid)
                Case Else
                    strMutex = String.Format("Local\{0}", getAssemblyGuid)
            End Select

            ' OnlyInstance is passed to the createdNew ByRef parameter, which VB writes back
            ' through the property setter. It becomes True when this process created the mutex and
            ' False when the mutex already existed. Ownership is granted only in the first case.
            oMutex = New Mutex(True, strMutex, OnlyInstance)

            Return OnlyInstance

        End Function

        ''' <summary>
        ''' Den Mutex freigeben
        ''' </summary>
        Public Shared Sub releaseMutex()

            ' ReleaseMutex throws when the calling thread does not own the mutex, as for a second
            ' instance. That exception is swallowed so the handle is still closed below.
            Try

                If oMutex IsNot Nothing Then
                    oMutex.ReleaseMutex()
                End If

            Catch oException As Exception
            End Try

            If oMutex IsNot Nothing Then
                oMutex.Close()
            End If
            oMutex = Nothing

        End Sub

#End Region


#Region "Events"
#End Region

#Region "Properties"
        Public Shared ReadOnly Property getAssemblyGuid() As String
            Get
                Dim attributes As Object() = Assembly.GetEntryAssembly().GetCustomAttributes(GetType(GuidAttribute), False)
                If attributes.Length = 0 Then
                    Return String.Empty
                End If
                Return DirectCast(attributes(0), GuidAttribute).Value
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
#End Region

End Class
End Namespace
