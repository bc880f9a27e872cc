' Describes a request to pick values by parameter ID and the outcome of that request.
' clsIDSelectorParameter names one parameter, an optional array position and a mode: EXTRACT with
' no value, EXACT_VALUE or VALUE_RANGE. The mode is fixed by whichever constructor is called,
' since every setter is private. clsIDSelectorResultItem records one outcome and links back to the
' selector it answers. clsIDSelectorResult groups those items with an overall error code and a
' parameter file path, and none of these classes performs a selection.
Imports GarroVik.GUICommunication

Namespace ObjectData
	Public Class clsIDSelectorResult

		''' <summary>
		''' Property initializers run before this body, so the defaults (empty path, Nothing list,
		''' OK) are always replaced by the arguments. A Nothing list passed in stays Nothing.
		''' </summary>
		Sub New(ByVal oResult As enCommunicationErrors, _
				ByVal sParameterFilePath As String, _
				ByVal lstParameterResults As List(Of clsIDSelectorResultItem))
			Me.Result = oResult
			Me.ParameterFilePath = sParameterFilePath
			Me.ParameterResults = lstParameterResults
		End Sub

		Public Property ParameterFilePath As String = ""
		Public Property ParameterResults As List(Of clsIDSelectorResultItem) = Nothing
		Public Property Result As enCommunicationErrors = enCommunicationErrors.OK
	End Class

	Public Class clsIDSelectorResultItem
		Public Enum enIDSelectorResult
			UNKNOWN = 0
			SUCCESS = 1
			EXCEEDED = 2
			INVALID_PARAMETER_ID = 3
		End Enum


		''' <summary>
		''' In this scalar form all three array indices become 1, so right after construction they
		''' read 1 rather than the initializer's 0.
		''' </summary>
		Sub New(ByVal iParameterID As Integer, _
				ByVal sParameterName As String, _
				ByVal sParameterValue As String, _
				ByVal oIDSelector As clsIDSelectorParameter, _
				ByVal oResult As clsIDSelectorResultItem.enIDSelectorResult)
			ParameterID = iParameterID
			ArrayIndex = 1
			ArrayIndex_X = 1
			ArrayIndex_Y = 1

			IDSelectorParameter = oIDSelector
			ParameterName = sParameterName
			ParameterValue = sParameterValue
			Result = oResult
		End Sub


		Sub New(ByVal iParameterID As Integer, _
				ByVal iArrayIndex As Integer, _
				ByVal iArrayIndex_X As Integer, _
				ByVal iArrayIndex_Y As Integer,
				ByVal sParameterName As String, _
				ByVal sParameterValue As String, _
				ByVal oIDSelector As clsIDSelectorParameter, _
				ByVal oResult As clsIDSelectorResultItem.enIDSelectorResult)
			ParameterID = iParameterID
			ArrayIndex = iArrayIndex
			ArrayIndex_X = iArrayIndex_X
			ArrayIndex_Y = iArrayIndex_Y

			IDSelectorParameter = oIDSelector
			ParameterName = sParameterName
			ParameterValue = sParameterValue
			Result = oResult
		End Sub

		''' <summary>
		''' Every property here has a public setter, so any caller can change the values later.
		''' </summary>
		Public Property ParameterID As Integer = 0
		Public Property IDSelectorParameter As clsIDSelectorParameter = Nothing
		Public Property ParameterName As String = ""
		Public Property ParameterValue As String = ""
		Public Property ArrayIndex As Integer = 0
		Public Property ArrayIndex_X As Integer = 0
		Public Property ArrayIndex_Y As Integer = 0
		Public Property Result As enIDSelectorResult = enIDSelectorResult.UNKNOWN
	End Class

	Public Class clsIDSelectorParameter
		Public Enum enMode
			EXTRACT = 0
			EXACT_VALUE = 1
			VALUE_RANGE = 2
		End Enum


		''' <summary>
		''' decValueFirst and decValueSecond are shared by ExactValue, MinValue and MaxValue. Which
		''' of the two a constructor writes decides what all three getters return.
		''' </summary>
		Dim iParameterID As Integer = 0
		Dim iArray As Integer = 0
		Dim iArray_X As Integer = 0
		Dim iArray_Y As Integer = 0
		Dim oMode As enMode = enMode.EXTRACT
		Dim decValueFirst As Decimal = 0
		Dim decValueSecond As Decimal = 0

		''' <summary>
		''' Without array arguments, EXTRACT leaves Array, ArrayX and ArrayY at 0. Both values also
		''' stay 0, so MinValue and MaxValue return 0.
		''' </summary>
		Public Sub New(ByVal iParameterID As Integer)
			ParameterID = iParameterID
			Mode = clsIDSelectorParameter.enMode.EXTRACT
		End Sub

		Public Sub New(ByVal iParameterID As Integer,
					   ByVal iExactValue As Decimal)
			ParameterID = iParameterID
			ExactValue = iExactValue
			Mode = clsIDSelectorParameter.enMode.EXACT_VALUE
		End Sub

		''' <summary>
		''' The bounds need not be ordered. For example, New(7, 10D, 3D) stores 10 in decValueFirst
		''' and 3 in decValueSecond, and the getters still give MinValue 3 and MaxValue 10.
		''' </summary>
		Public Sub New(ByVal iParameterID As Integer,
					   ByVal iMinValue As Decimal,
					   ByVal iMaxValue As Decimal)
			ParameterID = iParameterID
			MinValue = iMinValue
			MaxValue = iMaxValue
			Mode = clsIDSelectorParameter.enMode.VALUE_RANGE
		End Sub

		Public Sub New(ByVal iParameterID As Integer,
					   ByVal iArray As Integer,
					   ByVal iArray_X As Integer,
					   ByVal iArray_Y As Integer)
			' The parameters iArray_X and iArray_Y shadow the fields, so Me. is required to reach
			' the fields. Array resolves to the property because its name differs from the
			' parameter iArray.
			ParameterID = iParameterID
			Array = iArray
			Me.iArray_X = iArray_X
			Me.iArray_Y = iArray_Y
			Mode = enMode.EXTRACT
		End Sub

		Public Sub New(ByVal iParameterID As Integer, _
						ByVal iArray As Integer, _
						ByVal iArray_X As Integer, _
						ByVal iArray_Y As Integer, _
						ByVal iExactValue As Decimal)
			ParameterID = iParameterID
			Array = iArray
			Me.iArray_X = iArray_X
			Me.iArray_Y = iArray_Y
			ExactValue = iExactValue
			Mode = clsIDSelectorParameter.enMode.EXACT_VALUE
		End Sub

		Public Sub New(ByVal iParameterID As Integer, _
						ByVal iArray As Integer, _
						ByVal iArray_X As Integer, _
						ByVal iArray_Y As Integer, _
						ByVal iMinValue As Decimal, _
						ByVal iMaxValue As Decimal)
			ParameterID = iParameterID
			Array = iArray
			Me.iArray_X = iArray_X
			Me.iArray_Y = iArray_Y
			MinValue = iMinValue
			MaxValue = iMaxValue
			Mode = clsIDSelectorParameter.enMode.VALUE_RANGE
		End Sub

		Public Property ParameterID As Integer
			Get
				Return Me.iParameterID
			End Get
			Private Set(value As Integer)
				Me.iParameterID = value
			End Set
		End Property

		Public Property Array As Integer
			Get
				Return Me.iArray
			End Get
			Private Set(value As Integer)
				Me.iArray = value
			End Set
		End Property

		Public Property ArrayX As Integer
			Get
				Return Me.iArray_X
			End Get
			Private Set(value As Integer)
				Me.iArray_X = value
			End Set
		End Property

		Public Property ArrayY As Integer
			Get
				Return Me.iArray_Y
			End Get
			Private Set(value As Integer)
				Me.iArray_Y = value
			End Set
		End Property

		Public Property Mode As enMode
			Get
				Return Me.oMode
			End Get
			Private Set(value As enMode)
				Me.oMode = value
			End Set
		End Property

		''' <summary>
		''' The setter writes both fields, so MinValue and MaxValue then equal the exact value. In
		''' range mode this getter returns decValueFirst, which is whatever was passed as the
		''' minimum, even if that was the larger bound.
		''' </summary>
		Public Property ExactValue As Decimal
			Get
				Return Me.decValueFirst
			End Get
			Private Set(value As Decimal)
				Me.decValueFirst = value
				Me.decValueSecond = value
			End Set
		End Property

		Public Property MinValue As Decimal
			Get
				If Me.decValueFirst < Me.decValueSecond Then
					Return Me.decValueFirst
				Else
					Return Me.decValueSecond
				End If
			End Get
			Private Set(value As Decimal)
				Me.decValueFirst = value
			End Set
		End Property

		Public Property MaxValue As Decimal
			Get
				If Me.decValueFirst > Me.decValueSecond Then
					Return Me.decValueFirst
				Else
					Return Me.decValueSecond
				End If
			End Get
			Private Set(value As Decimal)
				Me.decValueSecond = value
			End Set
		End Property
	End Class
End Namespace
