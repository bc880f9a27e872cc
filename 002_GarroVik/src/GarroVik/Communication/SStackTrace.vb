' Records where one stack frame ran: the assembly that built the record, the frame method's
' assembly, class, reflected type, method name, source line and IL offset. The frame constructor
' reads these through reflection, the other two constructors take them as given, and ToString
' joins names and lines into one line of text.
Imports System.Reflection
Namespace GarroVik.Communication
Public Structure SStackTrace
    Public Assembly As Assembly
    Public AssemblyName As String
    Public AssemblyIdentifier As String
    Public AssemblyFrame As Assembly
    Public AssemblyFrameIdentifier As String
    Public AssemblyNameFrame As String
    Public ClassName As String '-> Stack trace creation
    Public Method As String    '-> Stack trace creation
    Public RType As String     '-> Stack trace creation
    Public FileLine As Integer '-> Stack trace creation
    Public IlLine As Integer   '-> Stack trace creation

    Public Sub New(frame As System.Diagnostics.StackFrame)
        ' GetCallingAssembly gives the assembly of the code that called this constructor, such as
        ' the one holding CreateStackTrace, not the frame's own assembly read below.
        Assembly = System.Reflection.Assembly.GetCallingAssembly()
        AssemblyIdentifier = System.Reflection.Assembly.GetCallingAssembly().FullName.ToString() + vbNewLine + System.Reflection.Assembly.GetCallingAssembly().EscapedCodeBase.ToString()
        AssemblyName = System.Reflection.Assembly.GetCallingAssembly().GetName().Name.ToString()

        ' A frame method without a declaring type throws here; called from CreateStackTrace, that
        ' ends its loop and keeps the frames gathered so far.
        AssemblyFrame = frame.GetMethod().DeclaringType.Assembly
        AssemblyFrameIdentifier = frame.GetMethod().DeclaringType.Assembly.FullName.ToString() + vbNewLine + frame.GetMethod().DeclaringType.Assembly.EscapedCodeBase.ToString()
        AssemblyNameFrame = frame.GetMethod().DeclaringType.Assembly.GetName().Name.ToString()

        ClassName = frame.GetMethod().DeclaringType.Name.ToString()
        Method = frame.GetMethod().Name.ToString()
        RType = frame.GetMethod().ReflectedType.Name.ToString()
        ' Without debug symbols the file line is 0, leaving IlLine as the only position.
        FileLine = frame.GetFileLineNumber()
        IlLine = frame.GetILOffset()
    End Sub
    Public Sub New(sAssemblyName As String, sAssemblyIdentifier As String, sAssemblyNameFrame As String, sAssemblyFrameIdentifier As String, sClassName As String, sMethod As String, sRType As String, iLineFile As Integer, iLineIL As Integer)
        AssemblyName = sAssemblyName
        AssemblyIdentifier = sAssemblyIdentifier
        AssemblyNameFrame = sAssemblyNameFrame
        AssemblyFrameIdentifier = sAssemblyFrameIdentifier
        ClassName = sClassName
        Method = sMethod
        RType = sRType
        FileLine = iLineFile
        IlLine = iLineIL
    End Sub
    ''' <summary>
    ''' Both string forms leave Assembly and AssemblyFrame Nothing, and this one also the two
    ''' identifiers; ToString reads none of these, so its text stays complete.
    ''' </summary>
    Public Sub New(sAssemblyName As String, sAssemblyNameFrame As String, sClassName As String, sMethod As String, sRType As String, iLineFile As Integer, iLineIL As Integer)
        AssemblyName = sAssemblyName
        AssemblyNameFrame = sAssemblyNameFrame
        ClassName = sClassName
        Method = sMethod
        RType = sRType
        FileLine = iLineFile
        IlLine = iLineIL
    End Sub
    Public Overrides Function ToString() As String
        Return "Assembly: " + AssemblyName + " (" + AssemblyNameFrame + ")" + " Type: " + RType + " Meth: " + Method + " (" + ClassName + ")" + " L: " + FileLine.ToString + " : " + IlLine.ToString
    End Function
End Structure
End Namespace
