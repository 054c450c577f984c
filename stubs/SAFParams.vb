' Stand-in for the host program's parameter sets: SAFParamsTypeLib.ISAFParams with SAFParams, and
' the helpers Mellaria.SAF.ServFunctions.SAFServFunctions that create and fill them.
Namespace SAFParamsTypeLib

    Public Interface ISAFParams
        Default Property Item(Name As String) As Object
        ReadOnly Property Names As ICollection(Of String)
    End Interface

    Public Class SAFParams
        Implements ISAFParams
        Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(Name As String) As Object Implements ISAFParams.Item
            Get
                Dim Value As Object = Nothing
                mValues.TryGetValue(Name, Value)
                Return Value
            End Get
            Set(Value As Object)
                mValues(Name) = Value
            End Set
        End Property

        Public ReadOnly Property Names As ICollection(Of String) Implements ISAFParams.Names
            Get
                Return mValues.Keys
            End Get
        End Property
    End Class

End Namespace

Namespace Mellaria.SAF.ServFunctions

    Public Module SAFServFunctions

        Public Function CreateParams() As SAFParamsTypeLib.ISAFParams
            Return New SAFParamsTypeLib.SAFParams()
        End Function

        ' With SubName, the value SubName of the child set Name; the setter creates a missing child set.
        Public Property ParamsValue(Params As SAFParamsTypeLib.ISAFParams, Name As String, Optional SubName As String = "") As Object
            Get
                If SubName = "" Then Return Params(Name)
                Dim Child As SAFParamsTypeLib.ISAFParams = TryCast(Params(Name), SAFParamsTypeLib.ISAFParams)
                Return If(Child Is Nothing, Nothing, Child(SubName))
            End Get
            Set(Value As Object)
                If SubName = "" Then
                    Params(Name) = Value
                    Return
                End If
                If Not TypeOf Params(Name) Is SAFParamsTypeLib.ISAFParams Then Params(Name) = CreateParams()
                CType(Params(Name), SAFParamsTypeLib.ISAFParams)(SubName) = Value
            End Set
        End Property

    End Module

End Namespace
