' Carries what is known about a connected device: its operating mode, its active version and
' optional production data text. Callers choose a constructor by whether production data is
' available, and every property stays writable afterwards.
Imports GarroVik.Communication.Base.DataTypes.EDeviceOperatingMode

Namespace CommHigh
	Public Class clsConnectedDeviceInfo
		''' <summary>
		''' This constructor leaves ProductionData as Nothing, so readers must allow for a missing
		''' value.
		''' </summary>
		Public Sub New(ByVal oControlboxMode As GarroVik.Communication.Base.DataTypes.EDeviceOperatingMode, ByVal oVersion As System.Version)
			Me.ControlboxMode = oControlboxMode
			Me.ActiveVersion = oVersion
		End Sub
		Public Sub New(ByVal oControlboxMode As GarroVik.Communication.Base.DataTypes.EDeviceOperatingMode, ByVal oVersion As System.Version, ByVal sProductionData As String)
			Me.ControlboxMode = oControlboxMode
			Me.ActiveVersion = oVersion
			Me.ProductionData = sProductionData
		End Sub
		Private _ControlboxMode As GarroVik.Communication.Base.DataTypes.EDeviceOperatingMode
		Public Property ControlboxMode() As GarroVik.Communication.Base.DataTypes.EDeviceOperatingMode
			Get
				Return _ControlboxMode 
			End Get
			Set(ByVal value As GarroVik.Communication.Base.DataTypes.EDeviceOperatingMode)
				_ControlboxMode = value 
			End Set
		End Property
		Private _ActiveVersion As System.Version
		''' <summary>
		''' Stored as given, with no check, so it may be Nothing.
		''' </summary>
		Public Property ActiveVersion() As System.Version
			Get
				Return _ActiveVersion 
			End Get
			Set(ByVal value As System.Version)
				_ActiveVersion = value 
			End Set
		End Property	
		Private _ProductionData As String
		''' <summary>
		''' No format is enforced; the text is kept exactly as passed.
		''' </summary>
		Public Property ProductionData() As String
			Get
				Return _ProductionData 
			End Get
			Set(ByVal value As String)
				_ProductionData = value
			End Set
		End Property
	End Class	
End Namespace
