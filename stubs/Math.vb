' Stand-in for the game's script hook (ScriptHookDotNet): vectors, models and helper maths. Not the real host.
Imports System.Windows.Forms

Namespace GTA

    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared ReadOnly Property Zero As Vector3
            Get
                Return New Vector3(0, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property WorldUp As Vector3
            Get
                Return New Vector3(0, 0, 1)
            End Get
        End Property
        Public Shared ReadOnly Property WorldDown As Vector3
            Get
                Return New Vector3(0, 0, -1)
            End Get
        End Property
        Public Shared ReadOnly Property WorldNorth As Vector3
            Get
                Return New Vector3(0, 1, 0)
            End Get
        End Property
        Public Shared ReadOnly Property WorldSouth As Vector3
            Get
                Return New Vector3(0, -1, 0)
            End Get
        End Property
        Public Shared ReadOnly Property WorldEast As Vector3
            Get
                Return New Vector3(1, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeFront As Vector3
            Get
                Return New Vector3(0, 1, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeBack As Vector3
            Get
                Return New Vector3(0, -1, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeRight As Vector3
            Get
                Return New Vector3(1, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeLeft As Vector3
            Get
                Return New Vector3(-1, 0, 0)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeTop As Vector3
            Get
                Return New Vector3(0, 0, 1)
            End Get
        End Property
        Public Shared ReadOnly Property RelativeBottom As Vector3
            Get
                Return New Vector3(0, 0, -1)
            End Get
        End Property

        Public Function Length() As Single
            Return CSng(System.Math.Sqrt(X * X + Y * Y + Z * Z))
        End Function

        Public Function DistanceTo(ByVal v As Vector3) As Single
            Return (Me - v).Length()
        End Function

        Public Function DistanceTo2D(ByVal v As Vector3) As Single
            Return CSng(System.Math.Sqrt((X - v.X) ^ 2 + (Y - v.Y) ^ 2))
        End Function

        Public Sub Normalize()
            Dim l As Single = Length()
            If l > 0 Then X /= l : Y /= l : Z /= l
        End Sub

        Public Shared Function Normalize(ByVal v As Vector3) As Vector3
            v.Normalize()
            Return v
        End Function

        Public Shared Function Dot(ByVal a As Vector3, ByVal b As Vector3) As Single
            Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
        End Function

        ''' <summary>A point at the given distance in a random horizontal direction.</summary>
        Public Function Around(ByVal distance As Single) As Vector3
            Dim a As Double = World.Random.NextDouble() * System.Math.PI * 2
            Return New Vector3(CSng(X + System.Math.Cos(a) * distance), CSng(Y + System.Math.Sin(a) * distance), Z)
        End Function

        Public Function ToGround() As Vector3
            ' This stub gives every X and Y the same ground height, World.GroundZ, whereas the
            ' game's ground height depends on where the point lies.
            Return New Vector3(X, Y, World.GroundZ)
        End Function

        Public Overrides Function ToString() As String
            Return "X:" & X.ToString() & " Y:" & Y.ToString() & " Z:" & Z.ToString()
        End Function

        Public Shared Operator +(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
        Public Shared Operator -(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator
        Public Shared Operator -(ByVal a As Vector3) As Vector3
            Return New Vector3(-a.X, -a.Y, -a.Z)
        End Operator
        Public Shared Operator *(ByVal a As Vector3, ByVal s As Single) As Vector3
            Return New Vector3(a.X * s, a.Y * s, a.Z * s)
        End Operator
        Public Shared Operator *(ByVal s As Single, ByVal a As Vector3) As Vector3
            Return a * s
        End Operator
        Public Shared Operator /(ByVal a As Vector3, ByVal s As Single) As Vector3
            Return New Vector3(a.X / s, a.Y / s, a.Z / s)
        End Operator
        Public Shared Operator =(ByVal a As Vector3, ByVal b As Vector3) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator
        Public Shared Operator <>(ByVal a As Vector3, ByVal b As Vector3) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Structure Vector2
        Public X As Single
        Public Y As Single
        Public Sub New(ByVal x As Single, ByVal y As Single)
            Me.X = x : Me.Y = y
        End Sub
        Public Overrides Function ToString() As String
            Return "X:" & X.ToString() & " Y:" & Y.ToString()
        End Function
    End Structure

    ''' <summary>A model name or hash. Names hash as the game does (one-at-a-time, lower case).</summary>
    Public Structure Model
        Public ReadOnly Hash As Integer
        Private ReadOnly sName As String

        Public Sub New(ByVal name As String)
            sName = name
            Hash = HashOf(name)
        End Sub
        Public Sub New(ByVal hash As Integer)
            Me.Hash = hash
            sName = Nothing
        End Sub

        Public Shared Function HashOf(ByVal name As String) As Integer
            Dim h As UInteger = 0
            For Each c As Char In name.ToLowerInvariant()
                h = CUInt((CULng(h) + AscW(c)) And &HFFFFFFFFUL)
                h = CUInt((CULng(h) + (CULng(h) << 10)) And &HFFFFFFFFUL)
                h = h Xor (h >> 6)
            Next
            h = CUInt((CULng(h) + (CULng(h) << 3)) And &HFFFFFFFFUL)
            h = h Xor (h >> 11)
            h = CUInt((CULng(h) + (CULng(h) << 15)) And &HFFFFFFFFUL)
            Return BitConverter.ToInt32(BitConverter.GetBytes(h), 0)
        End Function

        ''' <summary>The stand-in knows every named model; a bare hash is known when not 0.</summary>
        Public ReadOnly Property isValid As Boolean
            Get
                Return Hash <> 0
            End Get
        End Property

        ''' <summary>The stand-in has no model data: every model is a box 2 wide, 0.6 deep, 0.5 high.</summary>
        Public Function GetDimensions() As Vector3
            Return New Vector3(2, 0.6F, 0.5F)
        End Function

        Public Overrides Function ToString() As String
            If sName IsNot Nothing Then Return sName
            Return World.ModelName(Hash)
        End Function

        Public Shared Widening Operator CType(ByVal name As String) As Model
            Return New Model(name)
        End Operator
        Public Shared Widening Operator CType(ByVal hash As Integer) As Model
            Return New Model(hash)
        End Operator
        Public Shared Operator =(ByVal a As Model, ByVal b As Model) As Boolean
            Return a.Hash = b.Hash
        End Operator
        Public Shared Operator <>(ByVal a As Model, ByVal b As Model) As Boolean
            Return a.Hash <> b.Hash
        End Operator
    End Structure

    Public NotInheritable Class Helper
        Public Shared Function DegreeToRadian(ByVal d As Double) As Double
            Return d * System.Math.PI / 180.0
        End Function
        Public Shared Function RadianToDegree(ByVal r As Double) As Double
            Return r * 180.0 / System.Math.PI
        End Function
        ''' <summary>Heading 0 looks north (+Y); it grows counter-clockwise.</summary>
        Public Shared Function HeadingToDirection(ByVal heading As Single) As Vector3
            Dim r As Double = DegreeToRadian(heading)
            Return New Vector3(CSng(-System.Math.Sin(r)), CSng(System.Math.Cos(r)), 0)
        End Function
        ''' <summary>-180 to 180.</summary>
        Public Shared Function DirectionToHeading(ByVal dir As Vector3) As Single
            Return CSng(RadianToDegree(System.Math.Atan2(-dir.X, dir.Y)))
        End Function
        ''' <summary>X is the pitch, Z the heading, in degrees.</summary>
        Public Shared Function RotationToDirection(ByVal rot As Vector3) As Vector3
            Dim p As Double = DegreeToRadian(rot.X)
            Dim h As Double = DegreeToRadian(rot.Z)
            Return New Vector3(CSng(-System.Math.Sin(h) * System.Math.Cos(p)), CSng(System.Math.Cos(h) * System.Math.Cos(p)), CSng(System.Math.Sin(p)))
        End Function
        Public Shared Function DirectionToRotation(ByVal dir As Vector3, Optional ByVal roll As Single = 0) As Vector3
            dir.Normalize()
            Dim p As Double = RadianToDegree(System.Math.Asin(System.Math.Max(-1.0, System.Math.Min(1.0, dir.Z))))
            Return New Vector3(CSng(p), roll, DirectionToHeading(dir))
        End Function
        Public Shared Function StringToKey(ByVal s As String, ByVal def As Keys) As Keys
            Dim k As Keys
            If [Enum].TryParse(s, True, k) Then Return k
            Return def
        End Function
    End Class

End Namespace

