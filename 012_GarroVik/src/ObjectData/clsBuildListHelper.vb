Namespace ObjectData
''' <summary>
''' Class, which holds a build history and determines the hardware or firmware for a requested BuildNr.
''' 
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class clsBuildListHelper

    ''' <summary>
    ''' Keyed by BuildNr, so the history stays sorted ascending and each build number can be held
    ''' only once.
    ''' </summary>
    Private slBuilds As SortedList(Of Integer, IBuildNr)
    ''' <summary>
    ''' Add a new hardware or firmware build to the list to represent the build history.
    ''' </summary>
    ''' <param name="oObject"></param>
    ''' <remarks></remarks>
    Public Sub addBuildToSL(ByVal oObject As IBuildNr)
        If Not slBuilds Is Nothing Then
            ' SortedList.Add throws ArgumentException when a build with the same BuildNr is
            ' already held.
            Call slBuilds.Add(oObject.BuildNr, oObject)
        Else
            ' The list is created on the first add; until then getBuildsList returns a fresh empty
            ' list.
            slBuilds = New SortedList(Of Integer, IBuildNr)
            Call slBuilds.Add(oObject.BuildNr, oObject)
        End If
    End Sub

    Public Sub clearBuildsSL()
        slBuilds = New SortedList(Of Integer, IBuildNr)
    End Sub

    Public Sub removeBuildFromSL(ByVal oObject As IBuildNr)
        If Not slBuilds Is Nothing Then
            If slBuilds.ContainsValue(oObject) Then
                ' Matched by value equality, not by BuildNr.
                slBuilds.RemoveAt(slBuilds.IndexOfValue(oObject))
            End If
        End If
    End Sub

    Public Function getBuildsList() As SortedList(Of Integer, IBuildNr)
        If Not slBuilds Is Nothing Then

            Return slBuilds
        Else
            ' This empty list is not stored, so adding to it does not change the history.
            Return New SortedList(Of Integer, IBuildNr)
        End If
    End Function

    Public Sub setBuildsList(oSL As SortedList(Of Integer, IBuildNr))
        ' The caller's list is held, not copied, so later changes to it show here.
        slBuilds = oSL
    End Sub

    ''' <summary>
    ''' Determines the hardware or firmware build for the requested build number. 
    ''' </summary>
    ''' <param name="intBuildNr">build number</param>
    ''' <returns>hardware or firmware build object or nothing if no hardware or firmware build is found for the requested build number</returns>
    ''' <remarks>For every hardware or firmware class we alway have to create an entry in the build list with the 
    ''' build number of unknown  (e.g.clsHardware.NOT_DEFINED/ clsFirmware.NOT_DEFINED)
    ''' variable, otherwise you will not get any object</remarks>
    Public Function getBuild(intBuildNr As Integer) As IBuildNr
        Dim oBuild As IBuildNr

        ' An exact BuildNr match is returned directly.
        If slBuilds.ContainsKey(intBuildNr) Then
            Return slBuilds(intBuildNr)
        Else
            oBuild = Nothing
            Dim intTmpIndexBuild As Integer = intBuildNr

            For Each oTmpHW As IBuildNr In slBuilds.Values
                If oTmpHW.BuildNr <= intBuildNr Then
                    intTmpIndexBuild = oTmpHW.BuildNr
                    oBuild = oTmpHW
                End If
            Next

            If Not oBuild Is Nothing Then
                Return oBuild
            ElseIf slBuilds.Count >= 1 Then
                oBuild = slBuilds.Values(0)
                Return slBuilds.Values(0)
            Else
                If Not Not oBuild Is Nothing Then
                    Garrovik.Tools.Logging.clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("BuildNr not defined -> clsBuildListHelper -> BuildNr: " & intBuildNr)
                End If
                Return oBuild
            End If

        End If

    End Function

    Public Function getLastBuild() As IBuildNr
        ' Needs at least one build; returns the one with the highest BuildNr.
        Return slBuilds.Values(slBuilds.Count - 1)
    End Function

End Class
End Namespace
