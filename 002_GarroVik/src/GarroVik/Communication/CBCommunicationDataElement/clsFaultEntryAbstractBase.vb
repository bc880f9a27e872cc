' Base class for version-dependent decoding of fault entries: derived classes fill protected
' lookup tables, and the public methods pick a display pattern, a data length or a system-time
' value from them. The tables are keyed by Version.Major for base and system-time data, and by the
' total entry length for non-diagnostic entries. Detail patterns come from the derived
' getDiagElementPattern. Construction fills every table in a fixed order through init, so the
' lookups assume they already exist. Time helpers read a raw counter from the entry bytes and turn
' the difference to an operation time into day/hour text.
Imports GarroVik.Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase.enFaultEntryElementType

Namespace GarroVik.Communication.CBCommunicationDataElement

    ''' <summary>
    ''' Base class for management of fault entries. 
    ''' This class helps converting a byte array representing a complete service-message into a textual display using a CLR-String interpolation pattern.
    ''' Derived classes contain the version specific data elements
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public MustInherit Class clsFaultEntryAbstractBase
        ''' <summary>
        ''' Distinguishes between the different element types in a fault entry.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Enum enFaultEntryElementType
            ''' <summary>
            ''' Base part of a diagnostic entry; its length and pattern are looked up by
            ''' Version.Major.
            ''' </summary>
            DiagBaseElement
            ''' <summary>
            ''' Detail part: its length is the entry length minus the base length, and its pattern
            ''' comes from the derived getDiagElementPattern.
            ''' </summary>
            DiagDetailElement
            ''' <summary>
            ''' Non-diagnostic entries are looked up by the total entry length, not by the version.
            ''' </summary>
            NonDiagElement
        End Enum

        ''' <summary>
        ''' Assigns for each base data element (derived from Version.Major) a description via a CLR String.Format pattern
        ''' </summary>
        ''' <remarks> To be implemented by derived classes.</remarks>
        Protected dicFaultBaseElementPattern As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Per Version.Major, the system-time pattern text returned by getSystemTimePattern and
        ''' getBaseElementSystemTimeHT.
        ''' </summary>
        Protected dictFaultBaseElementPatternSystemTime As Dictionary(Of Integer, String)
        ''' <summary>
        ''' Per Version.Major, Item1 is the start index and Item2 the byte count of the system-time
        ''' field, as read by getSystemTime.
        ''' </summary>
        Protected dictFaultBaseElementSystemTime As Dictionary(Of Integer, Tuple(Of Integer, Integer))
        ''' <summary>
        ''' Assigns for each base data element (derived from Version.Major) the data length via an integer value
        ''' </summary>
        ''' <remarks> To be implemented by derived classes.</remarks>
        Protected dicFaultBaseElementLength As Dictionary(Of Integer, Integer)

        ''' <summary>
        ''' Filled by derived classes; this class only hands it out through getDetailElementHT.
        ''' </summary>
        Protected dicFaultDetailElement As Dictionary(Of Integer, Dictionary(Of System.Enum, Integer))

        Protected dicFaultNumberGroupNumber As Dictionary(Of System.Enum, System.Enum)
        ''' <summary>
        ''' Assigns for each detail data element group (derived from FaultNumberGroupNumber) a description via a LUA code
        ''' </summary>
        ''' <remarks> To be implemented by derived classes.</remarks>
        Protected dicFaultSnapshotPattern As Dictionary(Of Integer, Object)

        ''' <summary>
        ''' Assigns for each data length a text
        ''' </summary>
        ''' <remarks></remarks>
        Protected dicFaultNonDiagElementPattern As Dictionary(Of Integer, String)

        ''' <summary>
        ''' Assigns for each base data element (via Version.Major) a dictionary assigning an element name to a data pattern.
        ''' </summary>
        ''' <remarks> To be implemented by derived classes.</remarks>
        Private _FaultElementPatternBase As New Dictionary(Of Integer, Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String))))
        ''' <summary>
        ''' Each tuple pairs a static enum-to-text map with a function that builds such a map from
        ''' raw entry bytes; derived classes fill it.
        ''' </summary>
        Protected Property FaultElementPatternBase As Dictionary(Of Integer, Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String))))
            Get
                Return _FaultElementPatternBase
            End Get
            Set(value As Dictionary(Of Integer, Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String)))))
                _FaultElementPatternBase = value
            End Set
        End Property

        ''' <summary>
        ''' Assigns for each snapshot-number a dictionary assigning an element name to a data pattern.
        ''' </summary>
        ''' <remarks> To be implemented by derived classes.</remarks>
        Private _FaultElementPatternDetail As New Dictionary(Of Integer, Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String))))
        ''' <summary>
        ''' Same tuple shape as FaultElementPatternBase, but keyed by snapshot number.
        ''' </summary>
        Protected Property FaultElementPatternDetail As Dictionary(Of Integer, Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String))))
            Get
                Return _FaultElementPatternDetail
            End Get
            Set(value As Dictionary(Of Integer, Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String)))))
                _FaultElementPatternDetail = value
            End Set
        End Property
        Protected dictFaultElementUnit As New Dictionary(Of System.Enum, String)
        ''' <summary>
        ''' Public readers get the live dictionary rather than a copy; only derived classes may swap
        ''' it out.
        ''' </summary>
        Public Property FaultElementUnit As Dictionary(Of System.Enum, String)
            Get
                Return dictFaultElementUnit
            End Get
            Protected Set(value As Dictionary(Of System.Enum, String))
                dictFaultElementUnit = value
            End Set
        End Property

        ''' <summary>
        ''' Derived classes define which enum elements form the header, for example of a CSV export
        ''' built with getCSVDataElementPattern.
        ''' </summary>
        Public MustOverride ReadOnly Property FaultElementHeader As List(Of System.Enum)


        ''' <summary>
        ''' The constructor for each derived class initializes the dictionaries 
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' The MustOverride create methods run from here, so derived overrides execute before
            ' the derived constructor body and before its field initializers.
            init()
        End Sub

        ''' <summary>
        ''' Fixed order of table construction; an override that reads a table filled later in this
        ''' sequence will see Nothing.
        ''' </summary>
        Private Sub init()
            createFaultEntryGroupAssignment()
            createBaseElementSize()
            createDetailElementSnapshotAssignment()
            createBaseElementPattern()
            createSnapshotPattern()
            createNonDiagElementPattern()
        End Sub

        ''' <summary>
        ''' Not overridable and always rebuilds the dictionary from scratch, so a second call drops
        ''' any entries added by derived code.
        ''' </summary>
        Protected Sub createNonDiagElementPattern()
            dicFaultNonDiagElementPattern = New Dictionary(Of Integer, String)
            ' Pattern for 14-byte non-diagnostic entries. The bracketed expressions are evaluated
            ' by the caller that receives the text from getDataElementPattern.
            Dim sPattern As String = _
                "system-time= {1+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]" & Chr(13) & _
                "MOSFET temp= {5} °C" & Chr(13) & _
                "rectifier temp= {6} °C" & Chr(13) & _
                "current motor 1=  {7+1}[[*2^(-10)]] [A]" & Chr(13) & _
                "current motor 2=  {9+1}[[*2^(-10)]] [A]" & Chr(13) & _
                "current motor 3=  {11+1}[[*2^(-10)]] [A]" & Chr(13) & _
                "power-voltage= {13+0}[[*2^(-2)]] V (DC)"
            ' Keyed by entry length, because getDataElementPattern looks non-diagnostic patterns
            ' up by intFaultEntryLength.
            dicFaultNonDiagElementPattern.Add(14, sPattern)

            ' Pattern for 17-byte entries, which add direction and position fields for three
            ' motors.
            sPattern = _
              "system-time= {1+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]" & Chr(13) & _
              "MOSFET temp= {5} °C" & Chr(13) & _
              "rectifier temp= {6} °C" & Chr(13) & _
              "current motor 1=  {7+0}[[*2^(-2)]] [A]" & Chr(13) & _
              "current motor 2=  {8+0}[[*2^(-2)]] [A]" & Chr(13) & _
              "current motor 3=  {9+0}[[*2^(-2)]] [A]" & Chr(13) & _
              "motor 1: direction= {11+0}[[If(Int(??/128)=1;""UP"";""DOWN"")]], position= {10+1}[[If(??>(16384-1);abs(32768-??);??)]]" & Chr(13) & _
              "motor 2: direction= {13+0}[[If(Int(??/128)=1;""UP"";""DOWN"")]], position= {12+1}[[If(??>(16384-1);abs(32768-??);??)]]" & Chr(13) & _
              "motor 3: direction= {15+0}[[If(Int(??/128)=1;""UP"";""DOWN"")]], position= {14+1}[[If(??>(16384-1);abs(32768-??);??)]]" & Chr(13) & _
              "power-voltage= {16+0}[[*2^(-2)]] V (DC)"
            dicFaultNonDiagElementPattern.Add(17, sPattern)


            sPattern = _
                "Unknown fault entry format or no data available:"
            ' Key 0 is reached only for an entry length of 0; other unknown lengths get the same
            ' text from the literal in getDataElementPattern.
            dicFaultNonDiagElementPattern.Add(0, sPattern)

        End Sub

        ''' <summary>
        ''' Each of these getters returns a fresh empty dictionary when the table is Nothing; that
        ''' dictionary is not stored, so additions to it are lost.
        ''' </summary>
        Friend Function getDataBaseElementHT() As Dictionary(Of Integer, String)
            If (dicFaultBaseElementPattern IsNot Nothing) Then
                Return dicFaultBaseElementPattern
            Else
                Return New Dictionary(Of Integer, String)
            End If
        End Function

        Friend Function getBaseElementSystemTimeHT() As Dictionary(Of Integer, String)
            If (dictFaultBaseElementPatternSystemTime IsNot Nothing) Then
                Return dictFaultBaseElementPatternSystemTime
            Else
                Return New Dictionary(Of Integer, String)
            End If
        End Function

        Friend Function getDetailElementHT() As Dictionary(Of Integer, Dictionary(Of System.Enum, Integer))
            If (dicFaultDetailElement IsNot Nothing) Then
                Return dicFaultDetailElement
            Else
                Return New Dictionary(Of Integer, Dictionary(Of System.Enum, Integer))
            End If
        End Function

        Friend Function getNonDiagElementHT() As Dictionary(Of Integer, String)
            If (dicFaultNonDiagElementPattern IsNot Nothing) Then
                Return dicFaultNonDiagElementPattern
            Else
                Return New Dictionary(Of Integer, String)
            End If
        End Function

        ''' <summary>
        ''' Returns the length of a data (base, detail or non-diag)  element via a Firmware Version and the length of a fault entry.
        ''' </summary>
        ''' <param name="oFEET"></param>
        ''' <param name="oVersion"></param>
        ''' <param name="intFaultEntryLength"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getDataElementLength(ByVal oFEET As clsFaultEntryAbstractBase.enFaultEntryElementType, ByVal oVersion As Version, ByVal intFaultEntryLength As Integer) As Integer
            ' Example: with a base length of 10 for the version, a 17-byte entry gives 10 for the
            ' base part and 7 for the detail part.
            Dim iDataPatternLength As Integer = 0
            Select Case oFEET
                Case clsFaultEntryAbstractBase.enFaultEntryElementType.DiagBaseElement
                    ' Throws if a derived class left dicFaultBaseElementLength as Nothing; unknown
                    ' versions yield 0.
                    If (dicFaultBaseElementLength.ContainsKey(oVersion.Major)) Then
                        iDataPatternLength = dicFaultBaseElementLength.Item(oVersion.Major)
                    Else
                        iDataPatternLength = 0
                    End If

                Case clsFaultEntryAbstractBase.enFaultEntryElementType.DiagDetailElement
                    If (dicFaultBaseElementLength.ContainsKey(oVersion.Major)) Then
                        iDataPatternLength = intFaultEntryLength - dicFaultBaseElementLength.Item(oVersion.Major)
                        ' A base length of 10 with a 6-byte entry would give -4, which is clamped
                        ' to 0 so no negative length reaches callers.
                        If (iDataPatternLength < 0) Then
                            iDataPatternLength = 0
                        End If
                    Else
                        iDataPatternLength = 0
                    End If

                ' Non-diagnostic and any other element types use the whole entry as one element.
                Case clsFaultEntryAbstractBase.enFaultEntryElementType.NonDiagElement
                    iDataPatternLength = intFaultEntryLength
                Case Else
                    iDataPatternLength = intFaultEntryLength
            End Select
            Return iDataPatternLength
        End Function


        ''' <summary>
        ''' Returns the pattern for a data element (base, detail or non-diag etc) via a Firmware Version, a fault entry number and the length of a fault entry.
        ''' </summary>
        ''' <param name="oFEET"></param>
        ''' <param name="oVersion"></param>
        ''' <param name="intFaultNumber"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getDataElementPattern(ByVal oFEET As clsFaultEntryAbstractBase.enFaultEntryElementType, ByVal oVersion As Version, ByVal intFaultNumber As Integer, ByVal intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean, ByRef sFaultEntryDisplayed As String, ByRef iSnapshotNumber As Integer, Optional ByRef dFullReplaceDelegate As Func(Of Byte(), String) = Nothing) As String
            Dim sPattern As String = ""
            ' Only the derived getDiagElementPattern can set this to False; the other branches
            ' leave it True even when they return the unknown-format text.
            bFaultEntryDefined = True
            iSnapshotNumber = -1
            Select Case oFEET
                Case clsFaultEntryAbstractBase.enFaultEntryElementType.DiagBaseElement
                    If (dicFaultBaseElementPattern.ContainsKey(oVersion.Major)) Then
                        sPattern = dicFaultBaseElementPattern.Item(oVersion.Major)
                        ' For base elements the snapshot number is the major version itself; -1
                        ' marks that no pattern was found.
                        iSnapshotNumber = oVersion.Major
                    Else
                        sPattern = "Unknown fault entry format or no data available:"
                        iSnapshotNumber = -1
                    End If

                Case clsFaultEntryAbstractBase.enFaultEntryElementType.DiagDetailElement
                    ' Cleared before delegating so a delegate passed in by the caller never leaks
                    ' through unless the derived class sets one.
                    dFullReplaceDelegate = Nothing
                    sPattern = getDiagElementPattern(oVersion, intFaultNumber, intFaultEntryLength, bFaultEntryDefined, iSnapshotNumber, dFullReplaceDelegate)

                Case clsFaultEntryAbstractBase.enFaultEntryElementType.NonDiagElement
                    ' Lookup by entry length: 14 and 17 give the patterns built in
                    ' createNonDiagElementPattern, 0 gives the fallback text.
                    If (dicFaultNonDiagElementPattern.ContainsKey(intFaultEntryLength)) Then
                        sPattern = dicFaultNonDiagElementPattern.Item(intFaultEntryLength)
                    Else
                        sPattern = "Unknown fault entry format or no data available:"
                    End If

                Case Else
                    sPattern = "Unknown fault entry format or no data available:"
            End Select
            Return sPattern
        End Function

        ''' <summary>
        ''' Returns 0 when the version is unknown, btar is Nothing or too short, the field is wider
        ''' than 4 bytes, or any exception occurs.
        ''' </summary>
        Public Function getSystemTime(ByVal oVersion As Version, ByVal btar As Byte()) As UInt32
            Try
                If (dictFaultBaseElementSystemTime.ContainsKey(oVersion.Major)) Then
                    Dim idxStartSystemTimePattern As Integer = dictFaultBaseElementSystemTime(oVersion.Major).Item1
                    Dim iLengthSystemTimePattern As Integer = dictFaultBaseElementSystemTime(oVersion.Major).Item2
                    ' With btar Nothing the comparison is Nothing, which If treats as False.
                    If (btar?.Length >= (idxStartSystemTimePattern + iLengthSystemTimePattern)) Then 'falls vorhanden und Anzahl der Bytes stimmt
                        ' Fields wider than 4 bytes cannot fit a UInt32 and fall through to 0.
                        If (iLengthSystemTimePattern <= 4) Then

                            ' A zeroed 4-byte buffer lets a 1 to 3 byte field be read with its
                            ' upper bytes as 0; BitConverter uses the machine's byte order.
                            Dim SystemTimeBA As Byte() = New Byte(3) {}
                            Array.Copy(btar, idxStartSystemTimePattern, SystemTimeBA, 0, iLengthSystemTimePattern)
                            Return BitConverter.ToUInt32(SystemTimeBA, 0)
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            Return 0
        End Function
        Public Function getSystemTimeOffsetString(ByVal oVersion As Version, ByVal btar As Byte(), uiOperationTimeInSec As UInt32, bAbsolute As Boolean, Optional bDisplayFormattedTime As Boolean = False) As String
            ' A system time of 0 from getSystemTime, including every failed read, makes the
            ' overload below return "0".
            Dim uiSystemTimeInSec As UInt32 = getSystemTime(oVersion, btar)
            Return getSystemTimeOffsetString(oVersion, uiSystemTimeInSec, uiOperationTimeInSec, bAbsolute, bDisplayFormattedTime)
        End Function

        Public Function getSystemTimeOffsetString(ByVal oVersion As Version, uiSystemTimeInSec As UInt32, uiOperationTimeInSec As UInt32, bAbsolute As Boolean, Optional bDisplayFormattedTime As Boolean = False) As String
            ' Either value being 0 is treated as not available, giving "0" instead of a computed
            ' offset.
            If ((uiOperationTimeInSec <> 0) AndAlso (uiSystemTimeInSec <> 0)) Then
                ' Widening to Long before subtracting keeps the result signed; UInt32 subtraction
                ' would overflow when the system time is larger.
                Return getTimeString((CLng(uiOperationTimeInSec) - CLng(uiSystemTimeInSec)), bAbsolute, bDisplayFormattedTime)
            Else
                Return "0"
            End If
        End Function
        ''' <summary>
        ''' Formats the magnitude of iTimeInSec; the sign is shown only when bAbsolute is False.
        ''' </summary>
        Public Function getTimeString(iTimeInSec As Long, bAbsolute As Boolean, Optional bDisplayFormattedTime As Boolean = False) As String
            Dim RetVal As String = ""

            Dim iTimeInSecAbsolut As Long = Math.Abs(iTimeInSec)
            If (bDisplayFormattedTime) Then
                ' Example: 90000 s gives 90000/86400 = 1 day, 90000 Mod 86400 = 3600 giving hour
                ' 01, minutes 00 and seconds 00, so the text is "1 days 01:00:00".
                RetVal = Int(iTimeInSecAbsolut / 86400).ToString & " days " _
                        & CInt(Int((iTimeInSecAbsolut Mod 86400) / 3600)).ToString("D2") & ":" _
                        & CInt(Int(((iTimeInSecAbsolut Mod 86400) Mod 3600) / 60)).ToString("D2") & ":" _
                        & CInt((((iTimeInSecAbsolut Mod 86400) Mod 3600) Mod 60)).ToString("D2")
                ' In the long format a negative value gets a trailing " (-)", for example "1 days
                ' 01:00:00 (-)".
                If (bAbsolute = False) AndAlso (iTimeInSec < 0) Then
                    RetVal &= " (-)"
                End If
            Else
                ' The compact format for the same 90000 s is "1d01:00:00"; the day count is not
                ' padded.
                RetVal = Int(iTimeInSecAbsolut / 86400).ToString & "d" & CInt(Int((iTimeInSecAbsolut Mod 86400) / 3600)).ToString("D2") & ":" _
                        & CInt(Int(((iTimeInSecAbsolut Mod 86400) Mod 3600) / 60)).ToString("D2") & ":" _
                        & CInt((((iTimeInSecAbsolut Mod 86400) Mod 3600) Mod 60)).ToString("D2")
                ' In the compact form the minus is a prefix, so -90000 becomes "-1d01:00:00".
                If (bAbsolute = False) AndAlso (iTimeInSec < 0) Then
                    RetVal = "-" & RetVal
                End If
            End If

            Return RetVal
        End Function

        Public Function getSystemTimePattern(ByVal oVersion As Version) As String
            Dim sSystemTimePattern As String
            ' Throws if dictFaultBaseElementPatternSystemTime was never created by a derived
            ' class.
            If (dictFaultBaseElementPatternSystemTime.ContainsKey(oVersion.Major)) Then
                sSystemTimePattern = dictFaultBaseElementPatternSystemTime(oVersion.Major)
            Else
                sSystemTimePattern = "Unknown fault entry format or no data available:"
            End If
            Return sSystemTimePattern
        End Function


        ''' <summary>
        ''' Called once from the base constructor via init, in the order listed there.
        ''' </summary>
        Protected MustOverride Sub createFaultEntryGroupAssignment()
        Protected MustOverride Sub createBaseElementSize()
        Protected MustOverride Sub createDetailElementSnapshotAssignment()
        Protected MustOverride Sub createBaseElementPattern()
        Protected MustOverride Sub createSnapshotPattern()
        Public MustOverride Function getDisplayText(ByVal oVersion As Version, ByVal intFaultNumber As Integer) As String

        ''' <summary>
        ''' Must return the detail pattern and may set bFaultEntryDefined, iSnapshotNumber and the
        ''' full-replace delegate for getDataElementPattern to pass back.
        ''' </summary>
        Protected MustOverride Function getDiagElementPattern(ByVal oVersion As Version, ByVal intFaultNumber As Integer, ByVal intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean, ByRef iSnapshotNumber As Integer, Optional ByRef dFullReplaceDelegate As Func(Of Byte(), String) = Nothing) As String

        ''' <summary>
        ''' bCSVPatternSupported and bFaultEntryDefined are outputs that tell the caller whether the
        ''' returned tuple can be used.
        ''' </summary>
        Public MustOverride Function getCSVDataElementPattern(ByVal oFEET As clsFaultEntryAbstractBase.enFaultEntryElementType, ByVal oVersion As Version, ByVal intFaultNumber As Integer, ByRef bCSVPatternSupported As Boolean, ByRef bFaultEntryDefined As Boolean) As Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String)))

    End Class

End Namespace
