' Declares small state-holder classes nested in the GUI handler. Each stores the arguments for one
' handler call, a field for its result and the handler itself, plus a parameterless method that
' makes the call and writes the result back. This lets a call that takes arguments and returns a
' value run through a method that has neither. The all-controlbox variants split their state over
' two objects: an outer one holding the per-controlbox dictionaries and pointing at an inner one
' that holds the shared inputs and the overall result. A disconnect delegate and an enum of
' connection-check thread handling modes are declared too.
Imports System.IO.Ports

Imports GarroVik.CommHigh
Imports GarroVik.CommHigh.clsConnectionCheckThread

Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB
Imports GarroVik.CommunicationData
Imports GarroVik.ObjectData
Imports GarroVik.Communication
Imports GarroVik.CBCommunicationDataElement
Namespace CommHigh

    Partial Public NotInheritable Class clsCommunicationGUIHandler : Inherits clsCommunicationBaseHandler
        Partial Friend NotInheritable Class cz
            ''' <summary>
            ''' Holds the result of wa and is meaningful only after wa has run.
            ''' </summary>
            Public vu As enCommunicationErrors
            Public vv As List(Of KeyValuePair(Of Integer, Byte()))
            Public vw As Boolean
            Public vx As Boolean
            Public vy As CB.DataTypes.EParameterTypes
            Public vz As clsCommunicationGUIHandler

            ''' <summary>
            ''' vv, vw, vx, vy and vz must be set first. FirstConnectedControlboxInfo is read when
            ''' wa runs, not when the fields were filled.
            ''' </summary>
            Friend Sub wa()
                vu = vz.verifySingleParameter(vz.FirstConnectedControlboxInfo, vv, vw, vx, vy)
            End Sub

        End Class
        ''' <summary>
        ''' Shared inputs and overall result for the all-controlbox verify. wg is the controlbox
        ''' list passed through to the call.
        ''' </summary>
        Friend NotInheritable Class da
            Public wb As enCommunicationErrors
            Public wc As List(Of KeyValuePair(Of Integer, Byte()))
            Public wd As Boolean
            Public we As Boolean
            Public wf As CB.DataTypes.EParameterTypes
            Public wg As List(Of clsConnectedControlboxInfo)
            Public wh As clsCommunicationGUIHandler
        End Class
        Friend NotInheritable Class db
            ''' <summary>
            ''' Handed to the call next to the inputs taken from wj, kept apart from the overall
            ''' result that ends up in wj.wb.
            ''' </summary>
            Public wi As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Public wj As da

            ''' <summary>
            ''' Writes the result into the referenced da rather than into db, so db objects that
            ''' share one da overwrite the same wb. wj must be set before this runs.
            ''' </summary>
            Friend Sub wk()
                wj.wb = wj.wh.verifySingleParameterAllConnectedControlboxList(wj.wc, wj.wd, wj.we, wj.wf, wi, wj.wg)
            End Sub
        End Class
        Friend NotInheritable Class dc
            Public wl As enCommunicationErrors
            Public wm As CB.DataTypes.EParameterTypes
            Public wn As clsCommunicationGUIHandler

            ''' <summary>
            ''' Commits only the wm parameter type, on the first connected controlbox as looked up
            ''' when wo runs.
            ''' </summary>
            Friend Sub wo()
                wl = wn.commitSingleParameter(wn.FirstConnectedControlboxInfo, wm)
            End Sub
        End Class
        Friend NotInheritable Class dd
            Public wp As enCommunicationErrors
            Public wq As CB.DataTypes.EParameterTypes
            Public wr As Boolean
            Public ws As List(Of clsConnectedControlboxInfo)
            Public wt As clsCommunicationGUIHandler
        End Class
        Friend NotInheritable Class de
            Public wu As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Public wv As dd

            ''' <summary>
            ''' The argument order differs from the verify variant: parameter type, flag, error
            ''' dictionary, then the controlbox list.
            ''' </summary>
            Friend Sub ww()
                wv.wp = wv.wt.commitSingleParameterAllConnectedControlboxList(wv.wq, wv.wr, wu, wv.ws)
            End Sub
        End Class

        Friend NotInheritable Class df
            Public wx As enCommunicationErrors
            Public wy As IPSCreator
            Public wz As clsCommunicationGUIHandler
        End Class
        Friend NotInheritable Class dg
            Public xa As clsDiagnosisDataFile
            Public xb As df

            ''' <summary>
            ''' xa is the diagnosis data file argument. The result code goes into the df held in xb,
            ''' not into this object.
            ''' </summary>
            Friend Sub xc()
                xb.wx = xb.wz.uploadAndGenerateDiagnosisData(xb.wy, xb.wz.FirstConnectedControlboxInfo, xa)
            End Sub
        End Class
        Friend NotInheritable Class dh
            Public xd As enCommunicationErrors
            Public xe As IPSCreator
            Public xf As List(Of clsConnectedControlboxInfo)
            Public xg As clsCommunicationGUIHandler
        End Class
        Friend NotInheritable Class di
            Public xh As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile)
            Public xi As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Public xj As dh

            ''' <summary>
            ''' Two dictionaries keyed by controlbox go to the call, one of diagnosis files and one
            ''' of errors. The overall code lands in xj.xd.
            ''' </summary>
            Friend Sub xk()
                xj.xd = xj.xg.uploadAndGenerateDiagnosisDataAllConnectedControlboxList(xj.xe, xh, xi, xj.xf)
            End Sub
        End Class
        Friend NotInheritable Class dj
            Public xl As Dictionary(Of clsConnectedControlboxInfo, List(Of IDataElement))
            Public xm As Boolean
            Public xn As Boolean
            Public xo As List(Of clsConnectedControlboxInfo)
            Public xp As clsCommunicationGUIHandler

            Friend Sub xq()
                ' The third argument is always Nothing here, and the returned dictionary replaces
                ' whatever xl held before.
                xl = xp.getCBIDData(xm, xn, Nothing, xo)
            End Sub
        End Class

        Friend NotInheritable Class dk
            Public xr As List(Of IDataElement)
            Public xs As Boolean
            Public xt As Boolean
            Public xu As List(Of clsConnectedControlboxInfo)
            Public xv As clsCommunicationGUIHandler

            Friend Sub xw()
                xr = xv.getFaultEntriesData(xs, xt, xu)
            End Sub

        End Class

        ''' <summary>
        ''' Same fields and the same call as dk, under different names.
        ''' </summary>
        Friend NotInheritable Class dl
            Public xx As List(Of IDataElement)
            Public xy As Boolean
            Public xz As Boolean
            Public ya As List(Of clsConnectedControlboxInfo)
            Public yb As clsCommunicationGUIHandler

            Friend Sub yc()
                xx = yb.getFaultEntriesData(xy, xz, ya)
            End Sub

        End Class

        ''' <summary>
        ''' A disconnect call that takes whether to close the COM port and returns an error code.
        ''' </summary>
        Public Delegate Function AsyncDiconnectCaller(bCloseCOMPort As Boolean) As enCommunicationErrors

        ''' <summary>
        ''' NONE is 0, so a field of this type that was never set reads as NONE.
        ''' </summary>
        Public Enum enCCThreadHandling As Integer
            NONE = 0
            PAUSEANDRESUME = 1
            [RESUME] = 2
            PAUSE = 3
        End Enum

    End Class
End Namespace
