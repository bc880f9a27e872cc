' Holds one file-dialog filter entry: a semicolon-separated extension pattern and its description,
' which default to "*" and "AllFiles" when left empty. The property setters store new values and
' raise PropertyChanged. The type converter attribute lets the designer show, expand and serialize
' each instance.
Imports System
Imports System.ComponentModel

Namespace FileDialog

    <Serializable()>
    <TypeConverter(GetType(FileExtensionEditorTypeConverter))>
    Public Class FileExtension
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()

        End Sub

        Public Sub New(ByVal fileExtension As String, ByVal description As String)
            ' Empty arguments fall back to the same defaults as the fields. For example, New
            ' FileExtension("", "") yields "*" and "AllFiles".
            description = IIf(description.Equals(String.Empty), "AllFiles", description)
            fileExtension = IIf(fileExtension.Equals(String.Empty), "*", fileExtension)

            Me.sFileExtension = fileExtension
            Me.sDescription = description
        End Sub

        <Description("File description for Dialog filter")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Property Description As String
            Get
                Return Me.sDescription
            End Get
            Set(ByVal value As String)
                ' Nothing is ignored, and an unchanged value raises no event. An empty string is
                ' stored as "AllFiles".
                If (value IsNot Nothing) AndAlso (value <> Me.sDescription) Then
                    Me.sDescription = IIf(value.Equals(String.Empty), "AllFiles", value)
                    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Description"))
                End If
            End Set
        End Property

        <Description("File extensions for Dialog filter separated with semicolon")>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Property FileExtension As String
            Get
                Return Me.sFileExtension
            End Get
            Set(ByVal value As String)
                ' Nothing is ignored, and an unchanged value raises no event. An empty string is
                ' stored as "*".
                If (value IsNot Nothing) AndAlso (value <> Me.sFileExtension) Then
                    Me.sFileExtension = IIf(value.Equals(String.Empty), "*", value)
                    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("FileExtension"))
                End If
            End Set
        End Property

        Public ReadOnly Property FileExtensions() As String()
            Get
                ' Splits on semicolons, so "*.jpg;*.png" gives two entries and the default "*"
                ' gives one.
                Return sFileExtension.Split(";"c)
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' The extension comes first, so the defaults print as "*,AllFiles". The converter's
            ' string form puts the description first.
            Return sFileExtension & "," & sDescription
        End Function

        ''' <summary>
        ''' These initializers give the parameterless constructor the same defaults that the other
        ''' constructor applies to empty input.
        ''' </summary>
        Private sFileExtension As String = "*"
        Private sDescription As String = "AllFiles"

    End Class

End Namespace
