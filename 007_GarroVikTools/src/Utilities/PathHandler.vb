' Stores a file or folder path beside a base directory and tracks whether the stored text is
' absolute or relative to that base. The Path setter classifies each new value. The PathType
' setter rewrites the text through AbsolutePath or RelativePath only when the type changes, so the
' base must be set before the path, as the constructors do. The two subclasses set the handler
' type, which picks file or folder behaviour in Name, DirectoryName and Exists. Shared helpers
' convert paths by plain string work and shorten strings for display.
Imports System.Drawing
Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows.Forms

Namespace Utilities
Public Class FolderPathHandler
    Inherits PathHandler

    Public Sub New()
        MyBase.New(EHandlerType.FOLDER)
    End Sub
    Public Sub New(ByVal sPath As String)
        MyClass.New()
        MyBase.Path = sPath
    End Sub
    ''' <summary>
    ''' Setting the base before Path keeps a relative path as written. The other order would
    ''' re-express it from the startup folder: x\f.txt under C:\App would become ..\App\x\f.txt
    ''' against an existing base C:\B.
    ''' </summary>
    Public Sub New(ByVal sReleativeBaseDirectory As String, ByVal sPath As String)
        MyClass.New()
        MyBase.ReleativeBaseDirectory = sReleativeBaseDirectory
        MyBase.Path = sPath
    End Sub
    ''' <summary>
    ''' The copied type is applied while the path is still empty, so it changes no text, and the
    ''' final Path assignment derives the type again from the copied value. The base is read through
    ''' the source's getter, so a base that does not exist arrives as the startup folder.
    ''' </summary>
    Public Sub New(ByVal oPathHandler As PathHandler)
        MyClass.New()
        MyBase.PathType = oPathHandler.PathType
        MyBase.ReleativeBaseDirectory = oPathHandler.ReleativeBaseDirectory
        MyBase.Path = oPathHandler.Path
    End Sub
End Class
Public Class FilePathHandler
    Inherits PathHandler

    Public Sub New()
        MyBase.New(EHandlerType.FILE)
    End Sub
    Public Sub New(ByVal sPath As String)
        MyClass.New()
        MyBase.Path = sPath
    End Sub
    Public Sub New(ByVal sReleativeBaseDirectory As String, ByVal sPath As String)
        MyClass.New()
        MyBase.ReleativeBaseDirectory = sReleativeBaseDirectory
        MyBase.Path = sPath
    End Sub
    Public Sub New(ByVal oPathHandler As PathHandler)
        MyClass.New()
        MyBase.PathType = oPathHandler.PathType
        MyBase.ReleativeBaseDirectory = oPathHandler.ReleativeBaseDirectory
        MyBase.Path = oPathHandler.Path
    End Sub
End Class
Public MustInherit Class PathHandler

    Public Enum EPathType
        ABSOLUTE = 0
        RELATIVE = 1
    End Enum
    Protected Enum EHandlerType
        FILE = 0
        FOLDER = 1
    End Enum

    Protected sPath As String = ""
    Protected sRelativeBaseDirectory As String = Application.StartupPath
    Protected oPathType As EPathType = EPathType.ABSOLUTE 'standard=absolute
    Protected oHandlerType As EHandlerType = EHandlerType.FILE

    Protected Sub New(ByVal handlerType As EHandlerType)
        oHandlerType = handlerType
    End Sub


    ' # Releative base (Shared Folder)
    Public Property ReleativeBaseDirectory As String
        Get
            ' A base that does not exist, or is empty or Nothing, reads as the startup folder, so
            ' the conversions below get that folder instead.
            If IO.Directory.Exists(sRelativeBaseDirectory) Then
                Return sRelativeBaseDirectory
            Else
                Return Application.StartupPath
            End If
        End Get
        Set(ByVal Value As String)
            ' For a relative path, the text is made absolute against the old base, the base is
            ' swapped, and the text is made relative again, so it still names the same place. With
            ' base C:\A, x\f.txt becomes C:\A\x\f.txt, then ..\A\x\f.txt under base C:\B.
            If PathType = EPathType.RELATIVE Then
                PathType = EPathType.ABSOLUTE
                sRelativeBaseDirectory = Value
                PathType = EPathType.RELATIVE
            Else
                sRelativeBaseDirectory = Value
            End If
        End Set
    End Property


    Public Property Path As String
        Get
            Return sPath
        End Get
        Set(ByVal Value As String)
            sPath = Value
            ' Empty is tested on its own because IsAbsolutePath rejects it. Setting an absolute
            ' value while RELATIVE switches back to ABSOLUTE, and that conversion passes the
            ' rooted text through unchanged.
            If IsAbsolutePath(sPath) OrElse sPath.Equals("") Then
                PathType = EPathType.ABSOLUTE
            Else
                PathType = EPathType.RELATIVE
            End If
        End Set
    End Property
    Public ReadOnly Property UsedPath As String
        Get
            Select Case PathType
                Case EPathType.ABSOLUTE
                    Return AbsolutePath
                Case EPathType.RELATIVE
                    Return RelativePath
                Case Else
                    Return Path
            End Select
        End Get
    End Property

    Public Property PathType As EPathType
        Get
            Return oPathType
        End Get
        Set(ByVal Value As EPathType)
            ' Only a real change converts, and the new text is computed from the old form before
            ' oPathType is updated. Assigning the current type does nothing, which lets the Path
            ' setter assign it every time.
            If oPathType <> Value Then
                Select Case Value
                    Case EPathType.ABSOLUTE
                        sPath = AbsolutePath
                    Case EPathType.RELATIVE
                        sPath = RelativePath
                End Select
                oPathType = Value
            End If
        End Set
    End Property
    Public ReadOnly Property AbsolutePath As String
        Get
            ' Empty yields empty because resolveRelativePath throws on it, and any failure falls
            ' back to the stored text. With base C:\ and ..\x, the .. step leaves Nothing, the
            ' next Combine throws, and ..\x is returned.
            If Path <> "" Then
                Dim sResult As String = Path
                Try
                    sResult = resolveRelativePath(Path, ReleativeBaseDirectory)
                Catch ex As Exception
                    sResult = Path
                End Try

                Return sResult
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property RelativePath As String
        Get
            If Path <> "" Then
                Return produceRelativePath(ReleativeBaseDirectory, Path)
            Else
                Return ""
            End If
        End Get
    End Property


    Public ReadOnly Property BaseFolderExists As Boolean
        Get
            Return Directory.Exists(ReleativeBaseDirectory)
        End Get
    End Property

    Public ReadOnly Property DirectoryName As String
        Get
            ' Works on the stored text, not on AbsolutePath. For a folder, GetDirectoryName gives
            ' the folder's parent (C:\A\B gives C:\A). Exceptions, such as the one from an empty
            ' file path, yield an empty string.
            Try

                If oHandlerType = EHandlerType.FILE Then
                    Return (New System.IO.FileInfo(Me.Path)).DirectoryName
                ElseIf oHandlerType = EHandlerType.FOLDER Then
                    Return IO.Path.GetDirectoryName(Me.Path)
                Else
                    Return "N/A"
                End If
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            ' Nothing is caught here: for a folder, an empty or invalid path makes DirectoryInfo
            ' throw to the caller.
            If oHandlerType = EHandlerType.FILE Then
                Return IO.Path.GetFileName(Me.Path)
            ElseIf oHandlerType = EHandlerType.FOLDER Then
                Return New System.IO.DirectoryInfo(Me.Path).Name
            Else
                Return "N/A"
            End If
        End Get
    End Property
    Public ReadOnly Property Exists As Boolean
        Get
            ' Uses AbsolutePath, so a relative path is checked under the base directory.
            If oHandlerType = EHandlerType.FILE Then
                Return IO.File.Exists(Me.AbsolutePath)
            ElseIf oHandlerType = EHandlerType.FOLDER Then
                Return IO.Directory.Exists(Me.AbsolutePath)
            Else
                Return False
            End If
        End Get
    End Property
    Public Function CheckValidity(
            Optional ByVal dCheckValidity As Predicate(Of String) = Nothing) As Boolean

        Dim ret As Boolean = False

        If Not dCheckValidity Is Nothing Then
            ret = dCheckValidity(Me.AbsolutePath)
        Else
            If oHandlerType = EHandlerType.FILE Then
                ret = Me.Exists
            ElseIf oHandlerType = EHandlerType.FOLDER Then
                ret = Me.Exists
            Else
                ret = False
            End If
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Builds the way from baseLocation to targetLocation by trimming the base one folder at a time
    ''' until it prefixes the target, adding a .. step per trim. Comparisons ignore case, and only
    ''' backslash counts as a separator. Example: base C:\A\B and target C:\A\C\f.txt. The target
    ''' gets a trailing separator and one trim leaves C:\A, so the result is .\..\C\f.txt\. The
    ''' final Substring strips the leading .\ and the trailing separator to give ..\C\f.txt.
    ''' </summary>
    Public Shared Function produceRelativePath(ByVal baseLocation As String, ByVal targetLocation As String) As String
        ' Make sure that we were given usable input
        If String.IsNullOrEmpty(baseLocation) Then Throw New ArgumentNullException("baseLocation")
        If String.IsNullOrEmpty(targetLocation) Then Throw New ArgumentNullException("targetLocation")

        ' The base location must be an absolute path
        If Not IO.Path.IsPathRooted(baseLocation) Then Return targetLocation

        ' If the target location is relative, then while it is relative to another location, it's already relative to this one
        If Not IO.Path.IsPathRooted(targetLocation) Then Return targetLocation

        ' Resolving a relative path assumes that you travel to it from the base
        ' As such, if the paths don't share a drive letter, then it's impossible to resolve them
        If String.Compare(IO.Path.GetPathRoot(baseLocation), IO.Path.GetPathRoot(targetLocation), True) <> 0 Then Return targetLocation

        ' Identical paths resolve to the current directory
        If String.Compare(baseLocation.TrimEnd("\"c), targetLocation.TrimEnd("\"c), True) = 0 Then Return "."

        ' Start with no relative path
        Dim relativeResult As String = "."

        ' If these paths end without separators... we'll simply assume that the final segments are identical
        If targetLocation.EndsWith("\") = False Then targetLocation = targetLocation & "\"
        ' Remove a trailing separator from the base path
        If baseLocation.EndsWith("\") Then baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)

        ' Until we find a common ancestor..
        Do Until targetLocation.StartsWith(baseLocation & "\", StringComparison.OrdinalIgnoreCase)
            ' Add one more step back
            relativeResult = relativeResult & "\.."

            ' Remove the final directory
            baseLocation = IO.Path.GetDirectoryName(baseLocation)
            ' GetDirectoryName returns a root with its separator, C:\, so it is cut to C: to keep
            ' the base plus backslash prefix test working at the root.
            If baseLocation.EndsWith("\") Then baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)
        Loop

        ' At this point, these conditions hope to be true:
        '   targetLocation starts with baseLocation, plus a directory separator
        '   targetLocation starts with the same letters as baseLocation
        relativeResult = relativeResult & targetLocation.Substring(baseLocation.Length)

        ' Trim off any ".\" at the beginning of the path.
        Return relativeResult.Substring(2, relativeResult.Length - 3)
    End Function


    ' # Gets the absolute path from a relative path based on a base path
    Public Shared Function resolveRelativePath(ByVal relativePath As String, ByVal basePath As String) As String

        If String.IsNullOrEmpty(basePath) Then Throw New ArgumentNullException("basePath")
        If String.IsNullOrEmpty(relativePath) Then Throw New ArgumentNullException("relativePath")

        ' # Handle absolute (UNC) relative paths
        If IO.Path.IsPathRooted(relativePath) Then Return relativePath

        ' Build every segment in
        ' Start out with the base path as the first result
        Dim resultPath As String = basePath

        ' # Handle truncation paths
        ' Remove trailing "\" from relative path
        If relativePath.EndsWith("\") Then relativePath = relativePath.Substring(0, relativePath.Length - 1)

        ' # Handle containing folder path
        If relativePath = "." Then Return basePath
        ' Remove .\ start
        If relativePath.StartsWith(".\") Then relativePath = relativePath.Substring(2)

        ' Remove .\ within
        relativePath = relativePath.Replace("\.\", "\")

        ' Add trail "\" for easier comparison
        If Not relativePath.EndsWith("\") Then relativePath = relativePath & "\"

        ' Takes one segment per pass, and the trailing separator added above means IndexOf always
        ' finds one. Example, base C:\A with .\a\..\b: the text becomes a\..\b\. Then a gives
        ' C:\A\a, .. gives C:\A, and b gives C:\A\b.
        Do While String.IsNullOrEmpty(relativePath) = False
            Dim separatorPosition As Integer = relativePath.IndexOf("\") + 1
            Dim segment As String = relativePath.Substring(0, separatorPosition - 1)
            relativePath = relativePath.Remove(0, separatorPosition)

            ' At a root, GetDirectoryName gives Nothing, and a later segment then makes Combine
            ' throw.
            If segment = ".." Then
                ' Handle '..' by going up one level
                resultPath = IO.Path.GetDirectoryName(resultPath)
            Else
                ' Otherwise we just add the name of this folder
                resultPath = IO.Path.Combine(resultPath, segment)
            End If

        Loop

        ' Done!
        Return resultPath
    End Function

    ''' <summary>
    ''' Accepts a drive root with its separator, as in C:\x, or a UNC root naming both server and
    ''' share. C:x (root C:), a lone leading backslash, and \\server alone return False. A root of
    ''' exactly / passes, since its first character is not a backslash.
    ''' </summary>
    Public Shared Function IsAbsolutePath(ByVal path As String) As Boolean


        If String.IsNullOrWhiteSpace(path) Then Return False
        If path.IndexOfAny(IO.Path.GetInvalidPathChars) <> -1 Then Return False
        If Not IO.Path.IsPathRooted(path) Then Return False

        Dim r = IO.Path.GetPathRoot(path)

        ' A single \ is not an absolute root. It's treated like a relative path
        If r.Length <= 2 AndAlso r <> "/" Then Return False


        If r(0) <> "\"c OrElse r(1) <> "\"c Then Return True

        Return (r.Trim("\"c).IndexOf("\"c) <> -1)
    End Function

    ''' <summary>
    ''' Looser than IsAbsolutePath: only a root that is the separator alone is rejected, so C:x and
    ''' \\server count as full.
    ''' </summary>
    Public Shared Function IsFullPath(ByVal path As String) As Boolean
        If String.IsNullOrWhiteSpace(path) _
            OrElse path.IndexOfAny(System.IO.Path.GetInvalidPathChars) <> -1 _
            OrElse Not System.IO.Path.IsPathRooted(path) _
        Then
            Return False
        End If
        Dim pathRoot As String = System.IO.Path.GetPathRoot(path)
        Return pathRoot.Equals(System.IO.Path.DirectorySeparatorChar.ToString, StringComparison.Ordinal) = False
    End Function


    Private Shared Function shortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As Font,
                                           Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String

        ' ModifyString makes MeasureText write the shortened text into the string it is given, so
        ' the copy carries the result and the caller's string is not altered.
        Dim strResult As String = String.Copy(strString)
        Dim oSize As Size = TextRenderer.MeasureText(strResult, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
        Return strResult
    End Function

    ''' <summary>
    ''' Cuts the middle out so that about intLength characters remain: intWeightFactor of them come
    ''' from the start and the rest from the end, and the ellipsis cost is split in the same shares.
    ''' Math.Round rounds halves to even. For 20 characters, intLength 10 and the defaults, start 4
    ''' and end 6 each give up 1 for the two dots, leaving the first 3 characters, the dots, and the
    ''' last 5.
    ''' </summary>
    Public Shared Function shortenToElipsisString(ByVal strValue As String, ByVal intLength As Integer,
                                                  Optional ByVal intWeightFactor As Double = 0.35, Optional ByVal strElipsisCharacters As String = "..") As String

        Dim dStartLength_Dbl As Double = intWeightFactor
        Dim dEndLength_Dbl As Double = 1 - intWeightFactor

        Dim intStartLength_Int As Integer = Math.Round(intLength * dStartLength_Dbl, 0)
        Dim intEndLineLength_Int As Integer = Math.Round(intLength * dEndLength_Dbl, 0)
        Dim intEndIndex_Int As Integer = strValue.Length - intEndLineLength_Int

        Dim strEndString_Str As String

        Dim strResult As String

        If strElipsisCharacters.Length >= strValue.Length + 2 Then
            strElipsisCharacters = ".."
        End If

        'shorten the path only, if the original path is longer than the desired length
        If strValue.Length > intLength And intEndIndex_Int > 0 Then

            'iEllipseStrLength and iEllipseStartStrCut and iEllipseEndStrCut have to have the same proportions
            Dim intEllipseStrLength_Int As Integer = strElipsisCharacters.Length
            Dim intEllipseStartStrCut_Int As Integer = Math.Round(intEllipseStrLength_Int * dStartLength_Dbl, 0)
            Dim intEllipseEndStrCut_Int As Integer = Math.Round(intEllipseStrLength_Int * dEndLength_Dbl, 0)

            strEndString_Str = strValue.Substring(strValue.Length - intEndLineLength_Int + intEllipseEndStrCut_Int)

            strResult = strValue.Substring(0, intStartLength_Int - intEllipseStartStrCut_Int) & strElipsisCharacters & strEndString_Str

        Else
            strResult = strValue
        End If

        Return strResult

    End Function

    Public Shared Function shortenToElipsisString2(ByVal strTargetString As String,
                                                   ByVal intTargetWidth As Integer, ByVal oTargetFont As Font) As String
        ' Short or already fitting text is returned as is. Otherwise ChrW(1) marks a spot before
        ' the last two characters, and each pass drops one character left of the marker and one
        ' right of it until the width fits. The input must not contain ChrW(1), since only the
        ' first two split parts are kept.
        If (TextRenderer.MeasureText(strTargetString, oTargetFont).Width <= intTargetWidth) Then
            Return strTargetString
        ElseIf strTargetString.Length <= 10 Then
            Return strTargetString
        End If

        strTargetString = strTargetString.Substring(0, strTargetString.Length - 2) & ChrW(1) & strTargetString.Substring(strTargetString.Length - 2)

        Do While (TextRenderer.MeasureText(strTargetString, oTargetFont).Width > intTargetWidth)
            ' Remove one character on each side of the marker, while that side still has one.
            Dim parts() As String = Split(strTargetString, ChrW(1))
            parts(0) = parts(0).Substring(0, parts(0).Length - 1)
            If parts(1).Length > 0 Then parts(1) = parts(1).Substring(1)
            strTargetString = parts(0) & ChrW(1) & parts(1)
        Loop

        If strTargetString.Contains(ChrW(1)) Then
            ' The marker becomes the ellipsis character U+2026.
            strTargetString = strTargetString.Replace(ChrW(1), ChrW(8230))
        End If

        Return strTargetString

    End Function

End Class
End Namespace
