' Reads one parameter value as a Long, located by firmware, parameter set, parameter ID and three
' array indices.
Imports GarroVik.ObjectData

Namespace EpromImage
    Public Interface IControlboxImage
        Function getParameterValue(ByVal oFW As clsFirmware, ByVal iParameterSet As Integer, ByVal iFK_F_ParameterID As Integer, ByVal iArrayIndex As Integer, ByVal iArrayIndexX As Integer, ByVal iArrayIndexY As Integer) As Long
    End Interface
End Namespace
