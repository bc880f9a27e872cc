' Groups grid rows by the uppercased first character of their value, overriding only the default
' group's caption, value, clone and comparison.
Namespace EnhancedDataGridView
    Friend Class EnhancedDataGridAlphabeticGroup
        Inherits EnhancedDataGridDefaultGroup

        Public Sub New()
        End Sub

        Public Overrides Property Text() As String
            Get
                ' With Value "B" and 3 items the caption reads "Alphabetic: B (3 items)"; exactly
                ' one item gives "1 item".
                Return String.Format("Alphabetic: {1} ({2})", oColumn.HeaderText, Me.Value.ToString, IIf(intItemCount = 1, "1 item", (intItemCount).ToString + " items"))
            End Get
            Set(ByVal Value As String)
                strText = Value
            End Set
        End Property

        Public Overrides Property Value() As Object
            Get
                Return oVal
            End Get
            Set(ByVal Value As Object)
                ' Keeps only the uppercased first character, so "banana" is stored as "B"; an
                ' empty string makes Substring throw.
                oVal = (Value.ToString.Substring(0, 1).ToUpper)
            End Set
        End Property

        Public Overrides Function Clone() As Object
            Dim oNewGroup As New EnhancedDataGridAlphabeticGroup()
            oNewGroup.oColumn = oColumn
            oNewGroup.oVal = oVal
            oNewGroup.bCollapsed = bCollapsed
            oNewGroup.strText = strText
            oNewGroup.intHeight = intHeight

            Return oNewGroup
        End Function

        ''' <summary>
        ''' Compares against the uppercased first character of obj's text, so group "A" and "apple"
        ''' compare as equal.
        ''' </summary>
        Public Overrides Function CompareTo(ByVal obj As Object) As Integer
            Return String.Compare(oVal.ToString, obj.ToString.Substring(0, 1).ToUpper)
        End Function
    End Class
End Namespace
