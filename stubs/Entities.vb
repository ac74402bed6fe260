' Stand-in for the game's script hook (ScriptHookDotNet): peds, vehicles, objects, blips, pickups,
' cameras. Not the real host: a tiny world on flat ground, see World.vb.

Namespace GTA

    ''' <summary>What every world thing shares: a handle, a model, a place and its motion.</summary>
    Public MustInherit Class HandleObject
        Public ReadOnly Property Handle As Integer
        Public Property Model As Model
        Friend pos As Vector3
        Public Property Velocity As Vector3
        Public Property Rotation As Vector3
        Public Property Health As Integer = 100
        Public Property Visible As Boolean = True
        Public Property FreezePosition As Boolean
        Public Property Collision As Boolean = True
        Friend deleted As Boolean
        Friend attachedTo As HandleObject
        Friend attachOffset As Vector3
        ''' <summary>Degrees a second, as SET_OBJECT_INITIAL_ROTATION_VELOCITY sets it.</summary>
        Friend angVel As Vector3
        ''' <summary>Set by the world when the thing lands on the ground while recording is on.</summary>
        Friend recordCollisions As Boolean
        Friend hasCollided As Boolean
        Friend anims As New Dictionary(Of String, PlayingAnim)(StringComparer.OrdinalIgnoreCase)

        Protected Sub New(ByVal m As Model, ByVal position As Vector3)
            Handle = World.NextHandle()
            Model = m
            pos = position
            World.entities.Add(Me)
        End Sub

        ''' <summary>The ground height of this kind of thing's position.</summary>
        Friend Overridable ReadOnly Property GroundOffset As Single
            Get
                Return 0
            End Get
        End Property

        Public Overridable Property Position As Vector3
            Get
                Return pos
            End Get
            Set(ByVal value As Vector3)
                pos = value
            End Set
        End Property

        Public Property Heading As Single
            Get
                Return ((Rotation.Z Mod 360.0F) + 360.0F) Mod 360.0F
            End Get
            Set(ByVal value As Single)
                value = value Mod 360.0F
                If value < 0 Then value += 360.0F
                Rotation = New Vector3(Rotation.X, Rotation.Y, value)
            End Set
        End Property

        Public ReadOnly Property Direction As Vector3
            Get
                Return Helper.HeadingToDirection(Heading)
            End Get
        End Property

        Public Function GetOffsetPosition(ByVal offset As Vector3) As Vector3
            Dim f As Vector3 = Direction
            Dim r As New Vector3(f.Y, -f.X, 0)
            Return Position + r * offset.X + f * offset.Y + Vector3.WorldUp * offset.Z
        End Function

        Public Function Exists() As Boolean
            Return Not deleted
        End Function

        Public Sub Delete()
            deleted = True
            World.entities.Remove(Me)
            For Each o As HandleObject In World.entities.ToArray()
                If o.attachedTo Is Me Then o.attachedTo = Nothing
            Next
        End Sub

        Public Sub NoLongerNeeded()
            World.released.Add(Me)
        End Sub

        Public ReadOnly Property isAttachedSomewhere As Boolean
            Get
                Return attachedTo IsNot Nothing
            End Get
        End Property

        Public Sub Detach()
            attachedTo = Nothing
        End Sub

        ''' <summary>Follows the parent at the offset (turned with it). A link that would close a
        ''' loop is not made: the parent stays free.</summary>
        Friend Sub AttachTo(ByVal parent As HandleObject, ByVal offset As Vector3)
            Dim p As HandleObject = parent
            While p IsNot Nothing
                If p Is Me Then Return
                p = p.attachedTo
            End While
            attachedTo = parent
            attachOffset = offset
            pos = parent.GetOffsetPosition(offset)
        End Sub

        ''' <summary>The chain of things this one is attached to, nearest first.</summary>
        Friend Function AttachChain() As String
            Dim s As String = ""
            Dim p As HandleObject = attachedTo
            While p IsNot Nothing
                s &= If(s = "", "", ", on ") & "#" & p.Handle & " " & p.ToString()
                p = p.attachedTo
            End While
            Return s
        End Function

        ''' <summary>
        ''' The direction is added straight to Velocity and the rotation argument is ignored in this
        ''' stub, whereas the game applies a physics force that can also spin the entity.
        ''' </summary>
        Public Sub ApplyForce(ByVal direction As Vector3, Optional ByVal rotation As Vector3 = Nothing)
            Velocity += direction
        End Sub

        Public Sub ApplyForceRelative(ByVal direction As Vector3, Optional ByVal rotation As Vector3 = Nothing)
            ApplyForce(GetOffsetPosition(direction) - Position, rotation)
        End Sub

        ''' <summary>Two things touch when they are less than a unit apart.</summary>
        Public Function isTouching(ByVal other As HandleObject) As Boolean
            ' Touching here is only a distance test between positions, not a collision check as in
            ' the game, so large models whose edges meet but whose centres are a unit or more
            ' apart read as not touching.
            Return other IsNot Nothing AndAlso other IsNot Me AndAlso Position.DistanceTo(other.Position) < 1
        End Function

        Public Property isRequiredForMission As Boolean
        Public Property CurrentRoom As Room

        Public Overrides Function ToString() As String
            Return Me.GetType().Name.ToLower() & " " & Model.ToString()
        End Function

        Public Shared Operator =(ByVal a As HandleObject, ByVal b As HandleObject) As Boolean
            Return Object.ReferenceEquals(a, b)
        End Operator
        Public Shared Operator <>(ByVal a As HandleObject, ByVal b As HandleObject) As Boolean
            Return Not Object.ReferenceEquals(a, b)
        End Operator
    End Class

    Public Class PlayingAnim
        Public StartTime As Double
        Public Speed As Double = 1
        Public Looped As Boolean
        Public Function CurrentTime() As Double
            Dim t As Double = (World.Clock - StartTime) * Speed
            If Looped Then Return t - System.Math.Floor(t)
            Return System.Math.Min(1.0, t)
        End Function
        Public Sub SetTime(ByVal t As Double)
            StartTime = World.Clock - t / System.Math.Max(Speed, 0.0001)
        End Sub
    End Class

    Public Class AnimationSet
        Public ReadOnly Property Name As String
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class Ped
        Inherits HandleObject
        Friend vehicle As Vehicle
        Friend animGroup As String = "move_player"
        Public Property isRagdoll As Boolean
        Public Property WantedByPolice As Boolean
        Public Property PreventRagdoll As Boolean
        Public Property Gender As Gender = Gender.Male
        Public Property RelationshipGroup As RelationshipGroup
        Public Property PedType As PedType
        Friend ReadOnly myWeapons As WeaponCollection
        Friend ReadOnly myTask As Tasks
        Friend ReadOnly myAnimation As PedAnimation
        Friend ReadOnly myEuphoria As Euphoria

        Public Sub New(ByVal m As Model, ByVal position As Vector3)
            MyBase.New(m, position)
            myWeapons = New WeaponCollection(Me)
            myTask = New Tasks(Me)
            myAnimation = New PedAnimation(Me)
            myEuphoria = New Euphoria(Me)
        End Sub

        Friend Overrides ReadOnly Property GroundOffset As Single
            Get
                Return 0.9F
            End Get
        End Property

        Public ReadOnly Property CurrentVehicle As Vehicle
            Get
                Return vehicle
            End Get
        End Property
        Public ReadOnly Property Weapons As WeaponCollection
            Get
                Return myWeapons
            End Get
        End Property
        Public ReadOnly Property Task As Tasks
            Get
                Return myTask
            End Get
        End Property
        Public ReadOnly Property Animation As PedAnimation
            Get
                Return myAnimation
            End Get
        End Property
        Public ReadOnly Property Euphoria As Euphoria
            Get
                Return myEuphoria
            End Get
        End Property
        Public Sub Die()
            Health = 0
        End Sub
        Public ReadOnly Property isSittingInVehicle As Boolean
            Get
                Return vehicle IsNot Nothing
            End Get
        End Property
        ''' <summary>
        ''' Both arguments are ignored here, so the ped stays ragdolled until isRagdoll is cleared,
        ''' unlike the game, where the ragdoll lasts for the given milliseconds.
        ''' </summary>
        Public Sub ForceRagdoll(ByVal ms As Integer, ByVal force As Boolean)
            isRagdoll = True
        End Sub
        Public Function GetBonePosition(ByVal b As Bone) As Vector3
            ' Only the head gets an offset: 0.7 straight up, not turned with the ped. Every other
            ' bone gives the ped's own position, unlike the game, which reports where each bone is
            ' in the skeleton.
            If b = Bone.Head Then Return Position + New Vector3(0, 0, 0.7F)
            Return Position
        End Function
        Public Function GetControllingPlayer() As Player
            If World.player IsNot Nothing AndAlso World.player.Character Is Me Then Return World.player
            Return Nothing
        End Function
    End Class

    Public Class Room
    End Class

    Public Class PedAnimation
        Private ReadOnly p As Ped
        Friend Sub New(ByVal ped As Ped)
            p = ped
        End Sub
        ''' <summary>blendSpeed only blends; the animation plays at speed 1. Unknown05 loops it.</summary>
        Public Sub Play(ByVal animSet As AnimationSet, ByVal name As String, ByVal blendSpeed As Single, Optional ByVal flags As AnimationFlags = AnimationFlags.None)
            World.PlayAnim(p, animSet.Name, name, 1, (flags And AnimationFlags.Unknown05) <> 0)
        End Sub
        Public Function isPlaying(ByVal animSet As AnimationSet, ByVal name As String) As Boolean
            Return World.IsPlayingAnim(p, animSet.Name, name)
        End Function
        Public Function GetCurrentAnimationTime(ByVal animSet As AnimationSet, ByVal name As String) As Single
            Return CSng(World.AnimTime(p, animSet.Name, name))
        End Function
    End Class

    Public Class Tasks
        Private ReadOnly p As Ped
        Public Property AlwaysKeepTask As Boolean
        Friend Sub New(ByVal ped As Ped)
            p = ped
        End Sub
        Public Sub ClearAllImmediately()
            p.anims.Clear()
        End Sub
        ''' <summary>
        ''' FleeFromChar, FightAgainst, CruiseWithVehicle and RunTo have empty bodies in this stub,
        ''' so the ped carries on unchanged, while the game gives each of them to the ped as a task.
        ''' </summary>
        Public Sub FleeFromChar(ByVal other As Ped)
        End Sub
        Public Sub FightAgainst(ByVal other As Ped, Optional ByVal ms As Integer = -1)
        End Sub
        Public Sub CruiseWithVehicle(ByVal v As Vehicle, ByVal speed As Single, ByVal obeyTraffic As Boolean)
        End Sub
        Public Sub RunTo(ByVal target As Vector3)
        End Sub
        ''' <summary>
        ''' The seat argument is ignored, and the ped is attached at the vehicle's centre.
        ''' </summary>
        Public Sub WarpIntoVehicle(ByVal v As Vehicle, ByVal seat As VehicleSeat)
            p.vehicle = v
            p.AttachTo(v, Vector3.Zero)
        End Sub
        Public Sub LeaveVehicle()
            p.vehicle = Nothing
            p.Detach()
        End Sub
    End Class

    Public Class Euphoria
        Private ReadOnly p As Ped
        Friend Sub New(ByVal ped As Ped)
            p = ped
        End Sub
        Public ReadOnly Property BodyBalance As EuphoriaMove
            Get
                Return New EuphoriaMove(p)
            End Get
        End Property
        Public ReadOnly Property BeingShot As EuphoriaMove
            Get
                Return New EuphoriaMove(p)
            End Get
        End Property
    End Class

    Public Class EuphoriaMove
        Private ReadOnly p As Ped
        Friend Sub New(ByVal ped As Ped)
            p = ped
        End Sub
        Public Sub Start(Optional ByVal ms As Integer = -1)
            p.isRagdoll = True
        End Sub
    End Class

    Public Class WeaponCollection
        Private ReadOnly p As Ped
        Friend ammo As New Dictionary(Of Weapon, Integer)
        Public Property CurrentType As Weapon = Weapon.Unarmed
        Friend Sub New(ByVal ped As Ped)
            p = ped
        End Sub
        Default Public ReadOnly Property Item(ByVal w As Weapon) As WeaponInfo
            Get
                Return New WeaponInfo(Me, w)
            End Get
        End Property
        Public ReadOnly Property Current As WeaponInfo
            Get
                Return Item(CurrentType)
            End Get
        End Property
        Public ReadOnly Property Unarmed As WeaponInfo
            Get
                Return Item(Weapon.Unarmed)
            End Get
        End Property
        Public ReadOnly Property BaseballBat As WeaponInfo
            Get
                Return Item(Weapon.Melee_BaseballBat)
            End Get
        End Property
        Public ReadOnly Property Knife As WeaponInfo
            Get
                Return Item(Weapon.Melee_Knife)
            End Get
        End Property
    End Class

    Public Class WeaponInfo
        Private ReadOnly c As WeaponCollection
        Public ReadOnly Property Type As Weapon
        Friend Sub New(ByVal col As WeaponCollection, ByVal w As Weapon)
            c = col
            Type = w
        End Sub
        Public Property Ammo As Integer
            Get
                Dim a As Integer = 0
                c.ammo.TryGetValue(Type, a)
                Return a
            End Get
            Set(ByVal value As Integer)
                c.ammo(Type) = value
            End Set
        End Property
        Public Sub [Select]()
            c.CurrentType = Type
        End Sub
        Public Shared Widening Operator CType(ByVal w As WeaponInfo) As Weapon
            Return w.Type
        End Operator
        Public Shared Operator =(ByVal a As WeaponInfo, ByVal b As Weapon) As Boolean
            Return a.Type = b
        End Operator
        Public Shared Operator <>(ByVal a As WeaponInfo, ByVal b As Weapon) As Boolean
            Return a.Type <> b
        End Operator
    End Class

    Public Class Vehicle
        Inherits HandleObject
        Friend windowsSmashed As New List(Of Integer)
        Friend tyresBurst As New List(Of Integer)
        Public Property Color As ColorIndex
        Public Property EngineHealth As Single = 1000
        Public Property PetrolTankHealth As Single = 1000
        Public Sub New(ByVal m As Model, ByVal position As Vector3)
            MyBase.New(m, position)
            Health = 1000
        End Sub
        Public Sub Explode()
            World.AddExplosion(Position, ExplosionType.Default, 1)
            Health = 0
        End Sub
        Public Function GetPedOnSeat(ByVal seat As VehicleSeat) As Ped
            ' The seat argument is ignored, so this returns the first ped found in the vehicle,
            ' whatever seat was asked for, unlike the game, which answers for that one seat.
            For Each e As HandleObject In World.entities
                Dim p As Ped = TryCast(e, Ped)
                If p IsNot Nothing AndAlso p.vehicle Is Me Then Return p
            Next
            Return Nothing
        End Function
    End Class

    Public Class [Object]
        Inherits HandleObject
        Public Sub New(ByVal m As Model, ByVal position As Vector3)
            MyBase.New(m, position)
            Health = 1000
        End Sub
        Public Sub AttachToPed(ByVal p As Ped, ByVal bone As Bone, ByVal offset As Vector3, ByVal rotation As Vector3)
            ' The offset is applied from the ped's position and heading, not from the bone, and
            ' the rotation argument is ignored. The bone is only stored in attachBone.
            AttachTo(p, offset)
            attachBone = bone
        End Sub
        Public Sub AttachToVehicle(ByVal v As Vehicle, ByVal offset As Vector3, ByVal rotation As Vector3)
            ' The rotation argument is ignored in this stub, so the object keeps its own rotation
            ' instead of taking the given one relative to the vehicle.
            AttachTo(v, offset)
        End Sub
        Friend attachBone As Bone
    End Class

    Public Class Pickup
        Inherits HandleObject
        Public ReadOnly Property Weapon As Weapon
        Public ReadOnly Property Ammo As Integer
        Private Sub New(ByVal pos As Vector3, ByVal w As Weapon, ByVal ammo As Integer)
            MyBase.New(New Model(0), pos)
            Weapon = w
            Me.Ammo = ammo
            FreezePosition = True
        End Sub
        Public Shared Function CreateWeaponPickup(ByVal pos As Vector3, ByVal w As Weapon, ByVal ammo As Integer) As Pickup
            Return New Pickup(pos, w, ammo)
        End Function
        Public Overrides Function ToString() As String
            Return "pickup " & Weapon.ToString() & " ammo " & Ammo
        End Function
    End Class

    Public Class Blip
        Inherits HandleObject
        Public Property Icon As BlipIcon
        Public Property Color As BlipColor
        Public Property Name As String = ""
        Public Property Scale As Single = 1
        Friend Sub New(ByVal pos As Vector3)
            MyBase.New(New Model(0), pos)
            FreezePosition = True
        End Sub
        Public Overrides Function ToString() As String
            Return "blip " & Icon.ToString()
        End Function
    End Class

    Public Class Camera
        Public Property Position As Vector3
        Public Property Rotation As Vector3
        Public Property FOV As Single = 45
        Public Property isActive As Boolean
        Public Property Direction As Vector3
            Get
                Return Helper.RotationToDirection(Rotation)
            End Get
            Set(ByVal value As Vector3)
                Rotation = Helper.DirectionToRotation(value, 0)
            End Set
        End Property
        Public Property Heading As Single
            Get
                Return ((Rotation.Z Mod 360.0F) + 360.0F) Mod 360.0F
            End Get
            Set(ByVal value As Single)
                Rotation = New Vector3(Rotation.X, Rotation.Y, value)
            End Set
        End Property
        ''' <summary>An active script camera is the game's current camera.</summary>
        Public Sub Activate()
            isActive = True
            Game.activeCam = Me
        End Sub
        Public Sub Deactivate()
            isActive = False
            If Game.activeCam Is Me Then Game.activeCam = Nothing
        End Sub
        Public Sub Delete()
            Deactivate()
        End Sub
    End Class

    Public Class Player
        Private ReadOnly ch As Ped
        Friend wanted As Integer
        Public Property CanControlCharacter As Boolean = True
        Friend Sub New(ByVal p As Ped)
            ch = p
        End Sub
        ''' <summary>A ped is the player when it is the player's character.</summary>
        Public Shared Operator =(ByVal p As Ped, ByVal pl As Player) As Boolean
            Return pl IsNot Nothing AndAlso Object.ReferenceEquals(p, pl.Character)
        End Operator
        Public Shared Operator <>(ByVal p As Ped, ByVal pl As Player) As Boolean
            Return Not p = pl
        End Operator
        Public ReadOnly Property Character As Ped
            Get
                Return ch
            End Get
        End Property
        Public Property WantedLevel As Integer
            Get
                Return wanted
            End Get
            Set(ByVal value As Integer)
                wanted = value
            End Set
        End Property
    End Class

End Namespace
