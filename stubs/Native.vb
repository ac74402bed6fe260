' Stand-in for the game's script hook (ScriptHookDotNet): native calls. Not the real game: natives are
' looked up by name, case ignored; the ones the scripts' jobs need act on the tiny world, the rest
' return their type's default.

Namespace GTA.Native

    Public Class Parameter
        Friend ReadOnly Value As System.Object
        Public Sub New(ByVal v As System.Object)
            Value = v
        End Sub
        Public Shared Widening Operator CType(ByVal v As Integer) As Parameter
            Return New Parameter(v)
        End Operator
        Public Shared Widening Operator CType(ByVal v As Single) As Parameter
            Return New Parameter(v)
        End Operator
        Public Shared Widening Operator CType(ByVal v As Double) As Parameter
            Return New Parameter(CSng(v))
        End Operator
        Public Shared Widening Operator CType(ByVal v As Boolean) As Parameter
            Return New Parameter(v)
        End Operator
        Public Shared Widening Operator CType(ByVal v As String) As Parameter
            Return New Parameter(v)
        End Operator
        Public Shared Widening Operator CType(ByVal v As Model) As Parameter
            Return New Parameter(v.Hash)
        End Operator
        Public Shared Widening Operator CType(ByVal v As HandleObject) As Parameter
            Return New Parameter(v)
        End Operator
        Public Shared Widening Operator CType(ByVal v As Player) As Parameter
            Return New Parameter(v)
        End Operator
        Public Shared Widening Operator CType(ByVal v As Camera) As Parameter
            Return New Parameter(v)
        End Operator
        Public Shared Widening Operator CType(ByVal v As Pointer) As Parameter
            Return New Parameter(v)
        End Operator
    End Class

    ''' <summary>An out value that a native writes back.</summary>
    Public Class Pointer
        Private ReadOnly t As Type
        Friend v As System.Object
        Public Sub New(ByVal type As Type)
            t = type
            v = If(type.IsValueType, Activator.CreateInstance(type), Nothing)
        End Sub
        Public ReadOnly Property Type As Type
            Get
                Return t
            End Get
        End Property
        Public ReadOnly Property Value As System.Object
            Get
                Return v
            End Get
        End Property
        Public Sub SetValue(ByVal value As System.Object)
            v = Natives.Convert(value, t)
        End Sub
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Integer
            Return CType(Natives.Convert(p.v, GetType(Integer)), Integer)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Single
            Return CType(Natives.Convert(p.v, GetType(Single)), Single)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Double
            Return CType(Natives.Convert(p.v, GetType(Double)), Double)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Boolean
            Return CType(Natives.Convert(p.v, GetType(Boolean)), Boolean)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As String
            Return CType(Natives.Convert(p.v, GetType(String)), String)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Model
            Return CType(Natives.Convert(p.v, GetType(Model)), Model)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Ped
            Return CType(Natives.Convert(p.v, GetType(Ped)), Ped)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Vehicle
            Return CType(Natives.Convert(p.v, GetType(Vehicle)), Vehicle)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As GTA.Object
            Return CType(Natives.Convert(p.v, GetType(GTA.Object)), GTA.Object)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Blip
            Return CType(Natives.Convert(p.v, GetType(Blip)), Blip)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Camera
            Return CType(Natives.Convert(p.v, GetType(Camera)), Camera)
        End Operator
        Public Shared Narrowing Operator CType(ByVal p As Pointer) As Vector3
            Return CType(Natives.Convert(p.v, GetType(Vector3)), Vector3)
        End Operator
    End Class

    Public NotInheritable Class [Function]
        Public Shared Sub [Call](ByVal name As String, ByVal ParamArray args() As Parameter)
            Natives.Run(name, args)
        End Sub
        Public Shared Function [Call](Of T)(ByVal name As String, ByVal ParamArray args() As Parameter) As T
            Return CType(Natives.Convert(Natives.Run(name, args), GetType(T)), T)
        End Function
    End Class

End Namespace
