' Carries the result of a communication operation as a value: an external code that callers see,
' an internal code kept from the original failure, a creation time, an optional specifier, tag,
' inner exception, an affected byte or element count and, for most codes, a captured call stack.
' Constructors either start a new record, which timestamps it and usually calls CreateStackTrace,
' or wrap an existing one, which keeps its time, internal code and stack list and replaces only
' the external code. The shared StackTraceCreationOnError switch decides for all later instances
' whether stacks are captured, and CastTo backs the typed specifier's value conversion.
Namespace GarroVik.Communication
Public Structure SCommunicationError
    Private InternalDateTime As DateTime
    ''' <summary>
    ''' InternalError and ExternalError differ only after the wrapping constructor that takes an
    ''' inner SCommunicationError, and FullErrorCode depends on that difference.
    ''' </summary>
    Private InternalError As ECommunicationError
    Private ExternalError As ECommunicationError
    Public InternalErrorSpecifier As IErrorSpecifier
    Private StackTraceList As Generic.List(Of SStackTrace)
    Private _AffectedDataBytesOrElements As Integer
    Private _Tag As Object
    Private _InnerException As Exception

    ''' <summary>
    ''' Process-wide switch read by CreateStackTrace; setting it False leaves StackTrace as Nothing
    ''' in every instance created afterwards.
    ''' </summary>
    Public Shared StackTraceCreationOnError As Boolean = True

    ''' <summary>
    ''' bInit is not read; it gives a parameterized way to get OK in both codes with a default
    ''' specifier and no stack list, while the parameterless default leaves the specifier Nothing.
    ''' </summary>
    Public Sub New(bInit As Boolean)
        InternalError = ECommunicationError.OK
        ExternalError = ECommunicationError.OK
        InternalDateTime = Date.Now
        InternalErrorSpecifier = New SErrorSpecifier(Of ECommunicationError)(Nothing)
    End Sub

    Public Sub New(comerr As ECommunicationError, affectedDataBytesOrElements As Integer)
        Me.New(comerr)
        AffectedDataBytesOrElements = affectedDataBytesOrElements
    End Sub

    Public Sub New(comerr As ECommunicationError, affectedDataBytesOrElements As Integer, tag As Object)
        Me.New(comerr, affectedDataBytesOrElements)
        Me.Tag = tag
    End Sub

    Public Sub New(comerr As ECommunicationError, tag As Object)
        Me.New(comerr)
        Me.Tag = tag
    End Sub

    Public Sub New(comerr As ECommunicationError, exception As Exception)
        Me.New(comerr)
        InnerException = exception
    End Sub

    Public Sub New(comerr As ECommunicationError)
        InternalDateTime = Date.Now
        InternalError = comerr
        ExternalError = comerr

        InternalErrorSpecifier = New SErrorSpecifier(Of ECommunicationError)(Nothing)

        ' OK and the two not-implemented codes skip the stack capture, so their StackTrace stays
        ' Nothing; every other code records one.
        Select Case comerr
            Case ECommunicationError.COMLIB_FEATURE_NOTIMPLEMENTED_ERROR, ECommunicationError.COMLIB_FEATURE_NOTIMPLEMENTED_WARNING, ECommunicationError.OK
            Case Else
                CreateStackTrace()
        End Select

    End Sub

    ''' <summary>
    ''' Unlike the plain code constructor, this one captures a stack even for OK, and stores the
    ''' given specifier instead of a default one.
    ''' </summary>
    Public Sub New(comerr As ECommunicationError, specificErrorCode As SErrorSpecifier)
        InternalDateTime = Date.Now
        InternalError = comerr
        ExternalError = comerr
        InternalErrorSpecifier = specificErrorCode
        CreateStackTrace()
    End Sub

    ''' <summary>
    ''' Wraps an earlier result under a new external code, taking over its time, internal code,
    ''' specifier, inner exception, tag and the same stack list object, so the trace still points at
    ''' the original failure; no stack is captured and the affected count starts at zero.
    ''' </summary>
    Public Sub New(comerr As ECommunicationError, innerError As SCommunicationError)
        ExternalError = comerr
        InternalDateTime = innerError.DateTime
        InternalError = innerError.InternalError
        InternalErrorSpecifier = innerError.InternalErrorSpecifier
        InnerException = innerError.InnerException
        StackTraceList = innerError.StackTrace
        Tag = innerError.Tag
    End Sub

    Public Sub New(errcode As SCommunicationError, affectedDataBytesOrElements As Integer)
        ' Only the external code of errcode is used, so it becomes both codes here; errcode's
        ' internal code, time, tag and stack are not carried over, and a fresh stack is captured
        ' unless the code is OK or not implemented.
        Me.New(errcode.ErrorCode, affectedDataBytesOrElements)
        InternalErrorSpecifier = errcode.InternalErrorSpecifier
    End Sub

    Public Sub New(errcode As SCommunicationError, affectedDataBytesOrElements As Integer, tag As Object)
        Me.New(errcode, affectedDataBytesOrElements)
        Me.Tag = tag
    End Sub

    ''' <summary>
    ''' Stores the current call stack after its two innermost frames, which are this method and the
    ''' constructor that called it; outer chained constructors stay in the list.
    ''' </summary>
    Private Sub CreateStackTrace()
        If StackTraceCreationOnError Then
            Dim sstlist As New List(Of SStackTrace)
            Try
                Dim stFrames As StackFrame() = (New StackTrace()).GetFrames()
                Dim i As Integer = 0
                Array.ForEach(stFrames, Sub(ByVal f As StackFrame)
                                            If i >= 2 Then
                                                sstlist.Add(New SStackTrace(f))
                                            End If
                                            i += 1
                                        End Sub)
            Catch ex As Exception
            Finally
                StackTraceList = sstlist
            End Try
        End If
    End Sub

    Public ReadOnly Property IsError() As Boolean
        Get
            Return ExternalError <> ECommunicationError.OK
        End Get
    End Property

    Public ReadOnly Property DateTime() As DateTime
        Get
            Return InternalDateTime
        End Get
    End Property

    Public ReadOnly Property DateTimeString() As String
        Get
            Return DateTime.ToString("yyyy-MM-dd HH:mm:ss.fff")
        End Get
    End Property

    Public ReadOnly Property InternalErrorCode() As ECommunicationError
        Get
            Return InternalError
        End Get
    End Property

    Public ReadOnly Property ExternalErrorGroup() As ECommunicationErrorGroup
        Get
            ' Keeps bits 8 to 13 of the external code as its group, e.g. 0x0123 gives 0x0100; the
            ' low byte and top two bits are dropped.
            Return CType(CShort(CShort(ExternalError) And &H3F00), ECommunicationErrorGroup)
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As ECommunicationError
        Get
            Return ExternalError
        End Get
    End Property

    Public ReadOnly Property FullErrorCode() As Integer
        Get
            ' Differing codes pack the internal code into the upper 16 bits and the external code
            ' into the lower 16, masked so a negative Short does not sign-extend over them:
            ' internal 0x0105 and external 0x0203 give 0x01050203.
            If InternalError <> ExternalError Then
                Return (CInt(CShort(InternalError)) << 16) Or (CInt(CShort(ExternalError)) And &HFFFF)
            Else
                Return CShort(ExternalError)
            End If
        End Get
    End Property

    Public ReadOnly Property StackTrace() As List(Of SStackTrace)
        Get
            Return StackTraceList
        End Get
    End Property

    Public Property AffectedDataBytesOrElements() As Integer
        Get
            Return _AffectedDataBytesOrElements
        End Get
        Set(value As Integer)
            _AffectedDataBytesOrElements = value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(value As Object)
            _Tag = value
        End Set
    End Property

    Public Property InnerException() As Exception
        Get
            Return _InnerException
        End Get
        Set(value As Exception)
            _InnerException = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same text as ToString, only the enum name of the external code, without time,
    ''' internal code or stack.
    ''' </summary>
    Public Function ToFullString() As String
        Return ToString()
    End Function

    Public Overrides Function ToString() As String
        Return ErrorCode.ToString()
    End Function

    ''' <summary>
    ''' Adds detail beyond ECommunicationError: the runtime type of the detail code, a description
    ''' and a text form of it.
    ''' </summary>
    Public Interface IErrorSpecifier
        Property Type() As System.Type
        Property Description() As String
        ReadOnly Property ErrorString() As String
    End Interface

    Public MustInherit Class SErrorSpecifier
        Implements IErrorSpecifier

        Protected Sub New()
        End Sub
        Public Property Type() As System.Type Implements IErrorSpecifier.Type
        Public Property Description() As String Implements IErrorSpecifier.Description
        Public Overridable ReadOnly Property ErrorString() As String Implements IErrorSpecifier.ErrorString
            Get
                Return _ErrorString
            End Get
        End Property
        Private _ErrorString As String
    End Class

    Public Class SErrorSpecifier(Of T)
        Inherits SErrorSpecifier

        Private iErrorCode As T

        ''' <summary>
        ''' Type is set to T even when the code is Nothing, so the specifier still records its code
        ''' type.
        ''' </summary>
        Public Sub New(errorcode As T)
            iErrorCode = errorcode
            Type = GetType(T)
        End Sub

        Public Sub New(errorcode As T, description As String)
            Me.New(errorcode)
            Me.Description = description
        End Sub

        Public ReadOnly Property ErrorCode() As T
            Get
                Return iErrorCode
            End Get
        End Property

        Public Overrides ReadOnly Property ErrorString() As String
            Get
                Return ErrorCodeAsType.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Passes the stored code through CastTo from T to T; any exception from building or
        ''' running the conversion returns the default of T instead.
        ''' </summary>
        Public ReadOnly Property ErrorCodeAsType() As T
            Get
                Try
                    Return CastTo(Of T).From(Of T)(iErrorCode)
                Catch e As Exception
                    Return Nothing
                End Try
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Converts an S value to T with a checked conversion compiled from an expression tree, so
    ''' numeric narrowing throws OverflowException rather than wrapping.
    ''' </summary>
    Public Class CastTo(Of T)
        Public Shared Function From(Of S)(source As S) As T
            Return Cache(Of S).Caster(source)
        End Function

        ''' <summary>
        ''' Each source type S gets its own nested class whose shared field holds the compiled
        ''' delegate, so each S and T pair is compiled once on first use; if the conversion cannot
        ''' be built, type initialization fails and later calls fail again.
        ''' </summary>
        Private Class Cache(Of S)
            Public Shared ReadOnly Caster As Func(Of S, T) = GetLinq()
            Private Shared Function GetLinq() As Func(Of S, T)
                Dim p = System.Linq.Expressions.Expression.Parameter(GetType(S))
                Dim c = System.Linq.Expressions.Expression.ConvertChecked(p, GetType(T))
                Return System.Linq.Expressions.Expression.Lambda(Of Func(Of S, T))(c, p).Compile()
            End Function
        End Class
    End Class
End Structure
End Namespace
