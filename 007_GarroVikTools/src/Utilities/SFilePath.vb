' Holds either a plain file path or a path inside a zip container, and decides from the extensions
' which one is in effect. Directory and ToString both prefer the container when it qualifies.
#Region " IMPORTS "
Imports Garrovik.Tools.Utilities
Imports System.IO
#End Region

Namespace Utilities

<Serializable()> _
Public Structure SFilePath
#Region " MEMBER VARIABLES "
	Public FilePath		As String
	Public ContainerFilePath	As String
	Public InnerFileName			As String
	Private Const C_ZIPFILEEXTENSION As String = "zip"
#End Region

#Region " CONSTRUCTORS "
	Public Sub New(ByVal strFilePath As String)
		with Me
			.FilePath 		= strFilePath
			.ContainerFilePath	= ""
			.InnerFileName 		= ""
		End With
	End Sub

	Public Sub New(ByVal strFilePath As String, ByVal strContainerFilePath As String, ByVal strInnerFileName As String)
		with Me
			.FilePath 			= strFilePath
			.ContainerFilePath	= strContainerFilePath
			.InnerFileName 		= strInnerFileName
		End With
	End Sub
#End Region

#Region " FUNCTIONS "
	Public ReadOnly Property HasFilePath As Boolean
		Get	
			With Me
				If (.FilePath Is Nothing) OrElse _
					(Not (.FilePath <> "" And Not Path.GetExtension(.FilePath).ToLower.EndsWith(C_ZIPFILEEXTENSION))) Then
					Return False
				Else
					Return True
				End If
			End With
		End Get
	End Property

	Public ReadOnly Property HasContainerFilePath As Boolean
		Get	
			With Me
				If (.ContainerFilePath Is Nothing) OrElse _
					(Not (.ContainerFilePath <> "" And Path.GetExtension(.ContainerFilePath).ToLower.EndsWith(C_ZIPFILEEXTENSION))) Then
					Return False
				Else
					Return True
				End If
			End With
		End Get
	End Property

	Public ReadOnly Property Directory As String
		Get
			Dim strResult As String = ""

			try
				If Me.HasContainerFilePath Then
					strResult = System.IO.Path.GetDirectoryName(Me.ContainerFilePath)
				ElseIf Me.HasFilePath Then
					strResult = System.IO.Path.GetDirectoryName(Me.FilePath)
				End If
			Catch ex As Exception
				strResult = ""
			End Try
			
			Return strResult
		End Get
	End Property

	Public Overrides Function ToString() As String
		If Me.HasContainerFilePath Then 
			' For example, "C:\d\pack.zip" with inner "x.xml" gives "C:\d\pack.zip (x.xml)"; a zip
			' FilePath with no container gives "".
			Return ContainerFilePath & IIf(InnerFileName <> "", " (" & InnerFileName & ")", "").ToString()
		ElseIf Me.HasFilePath Then
			Return FilePath
		End If
		Return ""
	End Function
#End Region
End Structure

End Namespace
