Imports System.ComponentModel

Namespace Garrovik.Communication.CBCommunicationDataElement
    ''' <summary>
    ''' Base for per-model fault entry decoding. Derived classes build the base, detail, snapshot
    ''' and group tables, and this class builds the non-diag table.
    ''' </summary>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public MustInherit Class clsFaultEntryAbstract
        ''' <summary>
        ''' Selects which table and length rule the getters use; a value outside these three falls
        ''' to the Case Else branches.
        ''' </summary>
        Public Enum enFaultEntryElementType
            DiagBaseElement = 0
            DiagDetailElement = 1
            NonDiagElement = 2
        End Enum

#Region "Members"

        ''' <summary>
        ''' Keyed by version major. It must hold key -1, because the pattern getter falls back to it
        ''' for unknown versions.
        ''' </summary>
        Protected dicFaultEntryDataBaseElementPattern As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Keyed by version major. Key -1 is required here too, as the fallback for the system-time
        ''' lookup.
        ''' </summary>
        Protected dictFaultEntryDataBaseElementPatternSystemTime As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Keyed by version major. A version missing here gets a base length of 0 and a detail
        ''' length of 0.
        ''' </summary>
        Protected dicFaultEntryDataBaseElementLength As Dictionary(Of Integer, Integer)
        Protected dicFaultEntryDataDetailElement As Dictionary(Of Integer, Dictionary(Of [Enum], Integer))
        Protected dicFaultEntryFaultNumberGroupNumber As Dictionary(Of [Enum], [Enum])
        Protected dicFaultEntrySnapshotPattern As Dictionary(Of Integer, String)

        ''' <summary>
        ''' Keyed by entry data length rather than by version, and filled by this class.
        ''' </summary>
        Protected dicFaultEntryDataNonDiagElementPattern As Dictionary(Of Integer, String)
#End Region
#Region "Abstract Functions"
        ''' <summary>
        ''' creates a Dictionary containing the assignment of Faultnumber to Snapshot-Content
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub createFaultEntryGroupAssignment()
        ''' <summary>
        ''' creates a Dictionary containing the base element size
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub createFaultEntryDataBaseElementSize()
        ''' <summary>
        ''' creates a Dictionary containing Snapshot and DiagDetail size.
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub createFaultEntryDataDetailElementSnapshotAssignment()
        ''' <summary>
        ''' creates a Dictionary containing the base element pattern
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub createFaultEntryDataBaseElementPattern()
        ''' <summary>
        ''' creates a Dictionary containing the snapshot pattern
        ''' </summary>
        ''' <remarks></remarks>
        Protected MustOverride Sub createFaultEntrySnapshotPattern()

        ''' <summary>
        ''' Returns the diagElement pattern of the given Version for the given FaultEntryFaultNumber with the given data length
        ''' </summary>
        ''' <param name="oVersion">The Controlbox Version</param>
        ''' <param name="intFaultEntryFaultNumber">The Faultentry FaultNumber</param>
        ''' <param name="intFaultEntryLength">The Faultentry length</param>
        ''' <param name="bFaultEntryDefined">Determines if this faultEntry is defined</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function getControlboxFaultEntryDiagElementPattern(ByVal oVersion As Version, ByVal intFaultEntryFaultNumber As Integer, ByVal intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean) As String
#End Region

        ''' <summary>
        ''' The constructor calls overridable methods, so the overrides run before the derived class
        ''' field initializers and constructor body and must not rely on its instance fields.
        ''' </summary>
        Public Sub New()
            init()
        End Sub

        ''' <summary>
        ''' The length and pattern getters read these dictionaries without null checks, so every
        ''' create call must assign its dictionary.
        ''' </summary>
        Private Sub init()
            createFaultEntryGroupAssignment()
            createFaultEntryDataBaseElementSize()
            createFaultEntryDataDetailElementSnapshotAssignment()
            createFaultEntryDataBaseElementPattern()
            createFaultEntrySnapshotPattern()
            createFaultEntryDataNonDiagElementPattern()

        End Sub


#Region "DataNonDiagElements"


        ''' <summary>
        ''' This routine will initialize the dicFaultEntryDataNonDiagElementPattern-Dictionary
        '''     This pattern dictionary is used for element type NonDiagElement (the last detailed element of the FaultEntryData)
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub createFaultEntryDataNonDiagElementPattern()
            dicFaultEntryDataNonDiagElementPattern = New Dictionary(Of Integer, String)
            ' The time formula turns 90061 seconds into "1 days 01:01:01". Currents scale by
            ' 2^(-10), so raw 1024 is 1 A, and voltage scales by 2^(-2), so raw 96 is 24 V.
            Dim strNonDiagPattern As String
            'Version 1,2,3
            strNonDiagPattern = "system-time= {1+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]" & vbCr _
                              & "MOSFET temp= {5} °C" & vbCr _
                              & "rectifier temp= {6} °C" & vbCr _
                              & "current motor 1=  {7+1}[[*2^(-10)]] [A]" & vbCr _
                              & "current motor 2=  {9+1}[[*2^(-10)]] [A]" & vbCr _
                              & "current motor 3=  {11+1}[[*2^(-10)]] [A]" & vbCr _
                              & "power-voltage= {13+0}[[*2^(-2)]] V (DC)"
            ' The key is the data length: the highest index read is 13, so these entries are 14
            ' bytes.
            dicFaultEntryDataNonDiagElementPattern.Add(14, strNonDiagPattern)

            'Version 4
            strNonDiagPattern = "system-time= {1+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]" & vbCr _
                              & "MOSFET temp= {5} °C" & vbCr _
                              & "rectifier temp= {6} °C" & vbCr _
                              & "current motor 1=  {7+0}[[*2^(-2)]] [A]" & vbCr _
                              & "current motor 2=  {8+0}[[*2^(-2)]] [A]" & vbCr _
                              & "current motor 3=  {9+0}[[*2^(-2)]] [A]" & vbCr _
                              & "motor 1: direction= {11+0}[[If(Int(??/128)=1;""UP"";""DOWN"")]], position= {10+1}[[If(??>(16384-1);abs(32768-??);??)]]" & vbCr _
                              & "motor 2: direction= {13+0}[[If(Int(??/128)=1;""UP"";""DOWN"")]], position= {12+1}[[If(??>(16384-1);abs(32768-??);??)]]" & vbCr _
                              & "motor 3: direction= {15+0}[[If(Int(??/128)=1;""UP"";""DOWN"")]], position= {14+1}[[If(??>(16384-1);abs(32768-??);??)]]" & vbCr _
                              & "power-voltage= {16+0}[[*2^(-2)]] V (DC)"
            ' Version 4 entries are 17 bytes. Currents scale by 2^(-2), so raw 4 is 1 A. Raw 128
            ' to 255 reads UP. Positions above 16383 fold back, so raw 32766 gives 2 while raw 100
            ' stays 100.
            dicFaultEntryDataNonDiagElementPattern.Add(17, strNonDiagPattern)

            'future ones
            strNonDiagPattern = "Unknown fault entry format:" & vbCr _
                                & "Data: "
            ' Length 0 shares the unknown-format text with every length that has no key of its
            ' own.
            dicFaultEntryDataNonDiagElementPattern.Add(0, strNonDiagPattern)
            ' Both non-diag lookups below fall back to key -1; without it an unknown length throws
            ' KeyNotFoundException.
            dicFaultEntryDataNonDiagElementPattern.Add(-1, strNonDiagPattern)

        End Sub

#End Region

#Region "Getter"

        ''' <summary>
        ''' Returns the Hashtable containing the element pattern of the base element for every version.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function getControlboxFaultEntryDataBaseElementHT() As Dictionary(Of Integer, String)
            ' An unset table returns a fresh empty dictionary that is not stored, so anything
            ' added to it is lost.
            If dicFaultEntryDataBaseElementPattern IsNot Nothing Then
                Return dicFaultEntryDataBaseElementPattern
            Else
                Return New Dictionary(Of Integer, String)
            End If
        End Function


        ''' <summary>
        ''' Returns the Hashtable containing the element pattern of the base element for every version but with different timer
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function getControlboxFaultEntryDataBaseElementSystemTimeHT() As Dictionary(Of Integer, String)
            If dictFaultEntryDataBaseElementPatternSystemTime IsNot Nothing Then
                Return dictFaultEntryDataBaseElementPatternSystemTime
            Else
                Return New Dictionary(Of Integer, String)
            End If
        End Function

        ''' <summary>
        ''' Returns the Hashtable containing the element pattern of the detail element for every version and faultentry fault number.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function getControlboxFaultEntryDataDetailElementHT() As Dictionary(Of Integer, Dictionary(Of [Enum], Integer))
            If dicFaultEntryDataDetailElement IsNot Nothing Then
                Return dicFaultEntryDataDetailElement
            Else
                Return New Dictionary(Of Integer, Dictionary(Of [Enum], Integer))
            End If
        End Function

        ''' <summary>
        ''' Returns the Hashtable containing the element pattern of the non diag element for every faultentry data length.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function getControlboxFaultEntryDataNonDiagElementHT() As Dictionary(Of Integer, String)
            If dicFaultEntryDataNonDiagElementPattern IsNot Nothing Then
                Return dicFaultEntryDataNonDiagElementPattern
            Else
                Return New Dictionary(Of Integer, String)
            End If
        End Function

        ''' <summary>
        ''' Returns the element Length of the given element type.
        ''' </summary>
        ''' <param name="oVersion">The Controlbox Version</param>
        ''' <param name="intFaultEntryFaultNumber">The Faultentry FaultNumber</param>
        ''' <param name="intFaultEntryLength">The Faultentry length</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getControlboxFaultEntryDataElementLength(ByVal oFEET As enFaultEntryElementType, ByVal oVersion As Version, ByVal intFaultEntryFaultNumber As Integer, ByVal intFaultEntryLength As Integer) As Integer
            Dim intElementLength As Integer = 0
            Select Case oFEET
                Case enFaultEntryElementType.DiagBaseElement
                    ' Requires dicFaultEntryDataBaseElementLength to be set; only the Major part
                    ' of the version is used.
                    If dicFaultEntryDataBaseElementLength.ContainsKey(oVersion.Major) Then
                        intElementLength = dicFaultEntryDataBaseElementLength(oVersion.Major)
                    Else
                        intElementLength = 0
                    End If
                Case enFaultEntryElementType.DiagDetailElement
                    If dicFaultEntryDataBaseElementLength.ContainsKey(oVersion.Major) Then
                        ' The detail is what remains after the base: entry length 20 with base 6
                        ' gives 14, and a shorter entry gives 0.
                        intElementLength = intFaultEntryLength - dicFaultEntryDataBaseElementLength(oVersion.Major)
                        If intElementLength < 0 Then
                            intElementLength = 0
                        End If
                    Else
                        intElementLength = 0
                    End If
                Case enFaultEntryElementType.NonDiagElement
                    ' A non-diag entry is read as a whole, so its element is the full length.
                    intElementLength = intFaultEntryLength
                ' Values outside the enum also take the full length.
                Case Else

                    intElementLength = intFaultEntryLength
            End Select
            Return intElementLength
        End Function

        ''' <summary>
        ''' Returns the element of the given element type.
        ''' </summary>
        ''' <param name="oVersion">The Controlbox Version</param>
        ''' <param name="intFaultEntryFaultNumber">The Faultentry FaultNumber</param>
        ''' <param name="intFaultEntryLength">The Faultentry length</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getControlboxFaultEntryDataElementPattern(ByVal oFEET As enFaultEntryElementType, ByVal oVersion As Version, ByVal intFaultEntryFaultNumber As Integer, ByVal intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean) As String
            Dim strElementPattern As String = ""
            ' Starts as True, and only the detail branch can clear it through the derived lookup.
            bFaultEntryDefined = True
            Select Case oFEET
                Case enFaultEntryElementType.DiagBaseElement
                    If dicFaultEntryDataBaseElementPattern.ContainsKey(oVersion.Major) Then
                        strElementPattern = dicFaultEntryDataBaseElementPattern(oVersion.Major)
                    Else
                        ' Unknown versions use the -1 entry, which the derived pattern table must
                        ' supply.
                        strElementPattern = dicFaultEntryDataBaseElementPattern(-1)
                    End If
                Case enFaultEntryElementType.DiagDetailElement
                    strElementPattern = getControlboxFaultEntryDiagElementPattern(oVersion, intFaultEntryFaultNumber, intFaultEntryLength, bFaultEntryDefined)
                Case enFaultEntryElementType.NonDiagElement
                    ' Looked up by data length, such as 14 or 17; 0 and unmatched lengths give the
                    ' unknown-format text.
                    If dicFaultEntryDataNonDiagElementPattern.ContainsKey(intFaultEntryLength) Then
                        strElementPattern = dicFaultEntryDataNonDiagElementPattern(intFaultEntryLength)
                    Else
                        strElementPattern = dicFaultEntryDataNonDiagElementPattern(-1)
                    End If
                Case Else
                    ' Values outside the enum get the unknown-format text.
                    strElementPattern = dicFaultEntryDataNonDiagElementPattern(-1)
            End Select
            Return strElementPattern
        End Function

        ''' <summary>
        ''' Returns the element pattern with the correct system-time base for the given version.
        ''' </summary>
        ''' <param name="oVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getControlboxFaultEntryDataElementSystemTimePattern(ByVal oVersion As Version) As String
            ' Falls back to key -1 like the base pattern lookup; a table without that key throws
            ' for unknown versions.
            If dictFaultEntryDataBaseElementPatternSystemTime.ContainsKey(oVersion.Major) Then
                Return dictFaultEntryDataBaseElementPatternSystemTime(oVersion.Major)
            Else
                Return dictFaultEntryDataBaseElementPatternSystemTime(-1)
            End If
        End Function

#End Region
    End Class
End Namespace
