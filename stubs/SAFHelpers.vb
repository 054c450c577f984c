' Stand-ins for two small host libraries: ScriptProxy.SAFCBProxy, a callback whose Notify raises
' the event NotifyNet, and Mellaria.SAF.VB6Helper.VB6Helper.Vb6Format, handing on to Visual Basic's Format.
Namespace ScriptProxy

    Public Class SAFCBProxy
        Implements SAFTypeLibNET.ISAFCallback

        Public Event NotifyNet(callerID As Integer, eNotify As SAFTypeLibNET.enuSAFNotifies, sMessage As String, vParam As Object, ByRef Result As Boolean)

        Public Sub Notify(callerID As Integer, eNotify As SAFTypeLibNET.enuSAFNotifies, sMessage As String, vParam As Object, ByRef Result As Boolean) Implements SAFTypeLibNET.ISAFCallback.Notify
            RaiseEvent NotifyNet(callerID, eNotify, sMessage, vParam, Result)
        End Sub
    End Class

End Namespace

Namespace Mellaria.SAF.VB6Helper

    Public Module VB6Helper
        Public Function Vb6Format(Expression As Object, Format As String) As String
            Return Strings.Format(Expression, Format)
        End Function
    End Module

End Namespace
