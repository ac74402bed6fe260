' Stand-in for the game's script hook (ScriptHookDotNet): the world and the game state. Not the real
' host: flat ground at z = 0, the player's ped at the origin, entities made by scripts or "spawn".
Imports System.Windows.Forms

Namespace GTA

    Public NotInheritable Class World
        Public Const GroundZ As Single = 0
        Friend Shared entities As New List(Of HandleObject)
        Friend Shared released As New List(Of HandleObject)
        Friend Shared Random As New Random(1)
        Private Shared handleSeq As Integer = 1
        Private Shared ReadOnly watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Private Shared lastStep As Double = 0
        Private Shared ReadOnly names As New Dictionary(Of Integer, String)
        Friend Shared player As Player

        ''' <summary>Seconds of real time since the world began.</summary>
        Public Shared ReadOnly Property Clock As Double
            Get
                Return watch.Elapsed.TotalSeconds
            End Get
        End Property

        Friend Shared Function NextHandle() As Integer
            handleSeq += 1
            Return handleSeq
        End Function

        ''' <summary>Empties the world and puts the player's ped at the origin.</summary>
        Public Shared Sub Reset()
            entities.Clear()
            released.Clear()
            Game.activeCam = Nothing
            Game.NetworkSession = False
            player = New Player(New Ped(New Model("player"), New Vector3(0, 0, 0.9F)))
            lastStep = Clock
        End Sub

        Public Shared Function ModelName(ByVal hash As Integer) As String
            Dim n As String = Nothing
            If names.TryGetValue(hash, n) Then Return n
            Return hash.ToString()
        End Function
        Friend Shared Sub Remember(ByVal name As String)
            names(Model.HashOf(name)) = name
        End Sub

        ''' <summary>Moves everything by the real time gone since the last step.</summary>
        Public Shared Sub [Step]()
            ' the game removes what no script needs any more, but never the player
            For Each e As HandleObject In released
                If e IsNot player.Character Then e.Delete()
            Next
            released.Clear()
            Dim now As Double = Clock
            Dim dt As Single = CSng(System.Math.Min(0.1, now - lastStep))
            lastStep = now
            For Each e As HandleObject In entities.ToArray()
                If e.attachedTo Is Nothing AndAlso Not e.FreezePosition Then
                    e.pos += e.Velocity * dt
                    e.Rotation += e.angVel * dt
                    Dim g As Single = GroundZ + e.GroundOffset
                    If e.pos.Z > g Then
                        e.Velocity -= New Vector3(0, 0, 9.8F * dt)
                    Else
                        e.pos = New Vector3(e.pos.X, e.pos.Y, g)
                        If e.Velocity.Z < 0 Then
                            e.Velocity = New Vector3(e.Velocity.X, e.Velocity.Y, 0)
                            If e.recordCollisions Then e.hasCollided = True
                        End If
                    End If
                End If
            Next
            ' attached things follow their parents, chains of up to three links
            For i As Integer = 1 To 3
                For Each e As HandleObject In entities
                    If e.attachedTo IsNot Nothing Then
                        e.pos = e.attachedTo.GetOffsetPosition(e.attachOffset)
                        e.Rotation = e.attachedTo.Rotation
                        e.Velocity = e.attachedTo.Velocity
                    End If
                Next
            Next
        End Sub

        Friend Shared Sub PlayAnim(ByVal e As HandleObject, ByVal animSet As String, ByVal name As String, ByVal speed As Double, ByVal looped As Boolean)
            e.anims(animSet & ":" & name) = New PlayingAnim With {.StartTime = Clock, .Speed = speed, .Looped = looped}
        End Sub
        Friend Shared Function FindAnim(ByVal e As HandleObject, ByVal animSet As String, ByVal name As String) As PlayingAnim
            Dim a As PlayingAnim = Nothing
            If e IsNot Nothing Then e.anims.TryGetValue(animSet & ":" & name, a)
            Return a
        End Function
        Friend Shared Function IsPlayingAnim(ByVal e As HandleObject, ByVal animSet As String, ByVal name As String) As Boolean
            Dim a As PlayingAnim = FindAnim(e, animSet, name)
            Return a IsNot Nothing AndAlso (a.Looped OrElse a.CurrentTime() < 1.0)
        End Function
        Friend Shared Function AnimTime(ByVal e As HandleObject, ByVal animSet As String, ByVal name As String) As Double
            Dim a As PlayingAnim = FindAnim(e, animSet, name)
            If a Is Nothing Then Return 0
            Return a.CurrentTime()
        End Function

        Private Shared Function Near(Of T As HandleObject)(ByVal pos As Vector3, ByVal radius As Single, ByVal m As Model?) As T()
            Return entities.OfType(Of T)().Where(Function(e) (radius <= 0 OrElse e.pos.DistanceTo(pos) <= radius) AndAlso (Not m.HasValue OrElse e.Model = m.Value)).ToArray()
        End Function

        Public Shared Function GetAllPeds() As Ped()
            Return Near(Of Ped)(Vector3.Zero, 0, Nothing)
        End Function
        Public Shared Function GetPeds(ByVal pos As Vector3, ByVal radius As Single) As Ped()
            Return Near(Of Ped)(pos, radius, Nothing)
        End Function
        Public Shared Function GetAllVehicles() As Vehicle()
            Return Near(Of Vehicle)(Vector3.Zero, 0, Nothing)
        End Function
        Public Shared Function GetAllVehicles(ByVal m As Model) As Vehicle()
            Return Near(Of Vehicle)(Vector3.Zero, 0, m)
        End Function
        Public Shared Function GetVehicles(ByVal pos As Vector3, ByVal radius As Single) As Vehicle()
            Return Near(Of Vehicle)(pos, radius, Nothing)
        End Function
        Public Shared Function GetAllObjects() As [Object]()
            Return Near(Of [Object])(Vector3.Zero, 0, Nothing)
        End Function
        Public Shared Function GetAllObjects(ByVal m As Model) As [Object]()
            Return Near(Of [Object])(Vector3.Zero, 0, m)
        End Function

        Public Shared Function CreateObject(ByVal m As Model, ByVal pos As Vector3) As [Object]
            Return New [Object](m, pos)
        End Function
        Public Shared Function CreatePed(ByVal m As Model, ByVal pos As Vector3) As Ped
            Return New Ped(m, pos)
        End Function
        Public Shared Function CreateVehicle(ByVal m As Model, ByVal pos As Vector3) As Vehicle
            Return New Vehicle(m, pos)
        End Function

        ''' <summary>
        ''' The type argument and the map are ignored here: the point is always dropped onto the
        ''' flat ground at GroundZ. The game looks up the real ground height at that spot.
        ''' </summary>
        Public Shared Function GetGroundPosition(ByVal pos As Vector3, Optional ByVal type As GroundType = GroundType.Highest) As Vector3
            Return New Vector3(pos.X, pos.Y, GroundZ)
        End Function
        ''' <summary>
        ''' The street and pavement lookups here only put the given point on the ground. The game
        ''' moves it to the nearest street or pavement node.
        ''' </summary>
        Public Shared Function GetNextPositionOnStreet(ByVal pos As Vector3) As Vector3
            Return pos.ToGround()
        End Function
        Public Shared Function GetNextPositionOnPavement(ByVal pos As Vector3) As Vector3
            Return pos.ToGround()
        End Function
        ''' <summary>
        ''' Empty in this stub. The game loads the map around the point.
        ''' </summary>
        Public Shared Sub LoadEnvironmentNow(ByVal pos As Vector3)
        End Sub
        ''' <summary>
        ''' Empty in this stub. The game loads collision around the point.
        ''' </summary>
        Public Shared Sub TriggerCollisionsAt(ByVal pos As Vector3)
        End Sub
        ''' <summary>
        ''' Every position gives "STAND" here. The game returns the name of the zone that holds the
        ''' point.
        ''' </summary>
        Public Shared Function GetZoneName(ByVal pos As Vector3) As String
            Return "STAND"
        End Function
        ''' <summary>Damages every ped and vehicle within 5 units, by 100 less 20 a unit.</summary>
        Public Shared Sub AddExplosion(ByVal pos As Vector3, ByVal type As ExplosionType, ByVal power As Single, Optional ByVal playSound As Boolean = True, Optional ByVal noVisual As Boolean = False, Optional ByVal camShake As Single = 1)
            For Each e As HandleObject In entities.ToArray()
                If (TypeOf e Is Ped OrElse TypeOf e Is Vehicle) AndAlso e.pos.DistanceTo(pos) < 5 Then
                    e.Health -= CInt(100 - e.pos.DistanceTo(pos) * 20)
                End If
            Next
            Host.Out("[explosion] " & type.ToString() & " at " & pos.ToString())
        End Sub
    End Class

    Public Class GameConsole
        Public Sub Print(ByVal text As String)
            Host.Out(text)
        End Sub
    End Class

    Public NotInheritable Class Game
        Private Shared ReadOnly con As New GameConsole()
        Private Shared ReadOnly cam As New Camera()
        Friend Shared pressed As New HashSet(Of Keys)
        Friend Shared activeCam As Camera
        ''' <summary>For IS_NETWORK_SESSION: a test may set it; the host never does.</summary>
        Public Shared Property NetworkSession As Boolean
        Public Shared Property TimeScale As Single = 1
        Public Shared ReadOnly Property Console As GameConsole
            Get
                Return con
            End Get
        End Property
        Public Shared ReadOnly Property LocalPlayer As Player
            Get
                Return World.player
            End Get
        End Property
        ''' <summary>The game camera looks from 5 units behind and 2 above the player, forward.</summary>
        Public Shared ReadOnly Property CurrentCamera As Camera
            Get
                If activeCam IsNot Nothing Then Return activeCam
                If Not cam.isActive AndAlso World.player IsNot Nothing Then
                    Dim p As Ped = World.player.Character
                    cam.Position = p.Position - p.Direction * 5 + New Vector3(0, 0, 2)
                    cam.Rotation = New Vector3(0, 0, p.Heading)
                End If
                Return cam
            End Get
        End Property
        ''' <summary>
        ''' Fixed at 1680 by 1050 here. The game reports its actual screen resolution.
        ''' </summary>
        Public Shared ReadOnly Property Resolution As Drawing.Size
            Get
                Return New Drawing.Size(1680, 1050)
            End Get
        End Property
        ''' <summary>
        ''' A fixed 100 here. The game returns the measured frame rate.
        ''' </summary>
        Public Shared ReadOnly Property FPS As Single
            Get
                Return 100
            End Get
        End Property
        Public Shared Function isKeyPressed(ByVal k As Keys) As Boolean
            Return pressed.Contains(k)
        End Function
        ''' <summary>The fixed key table of the game's default keyboard layout.</summary>
        Public Shared Function GameKeyTable(ByVal k As GameKey) As Keys
            Select Case k
                Case GameKey.MoveForward : Return Keys.W
                Case GameKey.MoveBackward : Return Keys.S
                Case GameKey.MoveLeft : Return Keys.A
                Case GameKey.MoveRight : Return Keys.D
                Case GameKey.Sprint : Return Keys.ShiftKey
                Case GameKey.Crouch : Return Keys.ControlKey
                Case GameKey.Jump : Return Keys.Space
                Case GameKey.EnterCar : Return Keys.F
                Case GameKey.Attack : Return Keys.LButton
                Case GameKey.Aim : Return Keys.RButton
                Case Else : Return Keys.None
            End Select
        End Function
        Public Shared Function isGameKeyPressed(ByVal k As GameKey) As Boolean
            Return pressed.Contains(GameKeyTable(k))
        End Function
        Public Shared Sub WaitInCurrentScript(ByVal ms As Integer)
            Host.Pause(ms)
        End Sub
        ''' <summary>
        ''' Every statistic reads 0 here. The game returns the recorded value.
        ''' </summary>
        Public Shared Function GetIntegerStatistic(ByVal s As IntegerStatistic) As Integer
            Return 0
        End Function
        ''' <summary>
        ''' Both fades do nothing here, and the wait flag is ignored. The game fades the screen over
        ''' ms milliseconds.
        ''' </summary>
        Public Shared Sub FadeScreenIn(ByVal ms As Integer, Optional ByVal wait As Boolean = False)
        End Sub
        Public Shared Sub FadeScreenOut(ByVal ms As Integer, Optional ByVal wait As Boolean = False)
        End Sub
    End Class

End Namespace
