' Adds a set of game-side helpers to the shared SomeNativeCalls partial class: a water-depth test,
' a wanted-level raiser, a gun mounted on a vehicle or object, a guided rocket, sound players, an
' on-screen message and weapon settings. TMinigun and TRocket work on entities the caller assigns
' first, and they act through native calls. TRocket's flight, explosion and re-attach only advance
' when tick is called again and again. NIBSoundPlayer chooses at construction between an
' NAudioPlayer and MCI command strings on an alias kept in NIBSoundAliasList, and
' TSmoothSoundChange alternates two such players to loop a track. TDisplayMsg holds a message and
' draws it through drawTextWithEffect on each graphics tick until its time runs out.
#Region "Imports"

Imports GTA
Imports GTA.Native
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Reflection

Imports System.Threading
Imports System.Media

Imports Microsoft.VisualBasic.Interaction
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Runtime.InteropServices

#End Region

Partial Public Class SomeNativeCalls

    ''' <summary>
    ''' Asks the game for the water surface height at pos through a Single pointer and compares it
    ''' with pos.Z raised by zOffset. For example, pos.Z = 3, zOffset = 1 and a water height of 5
    ''' give 4 &lt;= 5, so True. A point exactly at the surface also counts as under water.
    ''' </summary>
    Public Shared Function isUnderWater(ByVal pos As Vector3, Optional ByVal zOffset As Double = 0) As Boolean
        Dim waterHeight As New GTA.Native.Pointer(GetType(Single))
        GTA.Native.Function.Call("GET_WATER_HEIGHT", pos.X, pos.Y, pos.Z, waterHeight)
        Return pos.Z + zOffset <= CDbl(waterHeight)
    End Function

    ''' <summary>
    ''' Adds fractional increments to forcedWantedLevel and, at most once per second, raises the
    ''' real wanted level to the floor of that total when the current level is lower; the level is
    ''' never lowered here. For example, three calls of 0.4 make 1.2, so a check that finds level 0
    ''' sets it to 1. Calls inside the one-second window only add to the total.
    ''' </summary>
    Public Sub increaseWanted(ByVal amount As Double)
        forcedWantedLevel += amount
        Dim wantedLevel As Short
        If Now.Subtract(timeCheckForcedWantedLevel).TotalMilliseconds > 1000 Then
            timeCheckForcedWantedLevel = Now
            wantedLevel = CShort(getWantedLevel())
            If wantedLevel < Math.Floor(forcedWantedLevel) Then
                changeWantedLevel(CShort(Math.Floor(forcedWantedLevel)), True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires single bullets from a mount point on a vehicle or an object, with optional muzzle,
    ''' tracer and shell-casing particle effects. Set veh or obj and the offsets before calling
    ''' shoot.
    ''' </summary>
    Public Class TMinigun

#Region "Variables, constructors and destructors"
        Public veh As Vehicle = Nothing
        Public obj As GTA.Object = Nothing
        ''' <summary>
        ''' Offsets in the entity's local space: FXOffset places the muzzle and tracer effects, and
        ''' shootOffset is where the bullet starts.
        ''' </summary>
        Public FXOffset, shootOffset As Vector3
        Public muzSize As Double = 1.0
        Public traceSize As Double = 1.0
        Public damage As Integer = 100
        Public muzFXName As String = "muz_minigun"
        Public traceFXName As String = "wpn_bullet_trace"
        Public range As Double = 200
        Public bulletsFXName As String = "weap_ejected_rifle"
        Public bulletsSize As Double = 2.0
        ''' <summary>
        ''' Local offset of the ejected-shell effect, used only when obj is set.
        ''' </summary>
        Public bulletsFXOffset As Vector3
        ''' <summary>
        ''' Minimum delay in milliseconds between shots. At 0 or less there is no rate limit and
        ''' timeWait is never updated.
        ''' </summary>
        Public timeWaitShootAgain As Double = 0
        Dim timeWait As DateTime = Now
        ''' <summary>
        ''' Distance passed to Around on the target point before the shot direction is computed; 0
        ''' keeps shots on the aimed line.
        ''' </summary>
        Public recoilAmount As Double = 0
        ''' <summary>
        ''' When True, the muzzle or tracer effect is attached to the entity using the FXRotationAdd
        ''' rotations, instead of being triggered once at a world position with the shot's rotation.
        ''' </summary>
        Public bMuzFxOnEntity As Boolean = False
        Public bTraceFxOnEntity As Boolean = False
        Public FXRotationAddMuz, FXRotationAddTrace, traceFXCorrection As Vector3

#End Region

        ''' <summary>
        ''' Returns False when the delay has not passed, when neither veh nor obj is set, or when a
        ''' call throws; in that last case the message is printed to the game console. Otherwise it
        ''' triggers the effects, fires one bullet and returns True. For positions veh is checked
        ''' first, while for entity-attached effects obj is checked first.
        ''' </summary>
        Public Function shoot(ByVal targetPos As Vector3) As Boolean
            Try
                If timeWaitShootAgain > 0 Then
                    Dim timeDiff As TimeSpan = Now.Subtract(timeWait)
                    ' A rejected call leaves timeWait unchanged, so it does not extend the wait.
                    If timeDiff.TotalMilliseconds < timeWaitShootAgain Then
                        Return False
                    Else
                        timeWait = Now
                    End If
                End If

                Dim muzPos, shootPos, bulletPosOnEnt, posMock As Vector3
                If Not veh Is Nothing Then
                    shootPos = veh.GetOffsetPosition(shootOffset)
                    muzPos = veh.GetOffsetPosition(FXOffset)
                    bulletPosOnEnt = veh.GetOffsetPosition(bulletsFXOffset)
                ElseIf Not obj Is Nothing Then
                    shootPos = obj.GetOffsetPosition(shootOffset)
                    muzPos = obj.GetOffsetPosition(FXOffset)
                    bulletPosOnEnt = obj.GetOffsetPosition(bulletsFXOffset)
                Else
                    Return False
                End If
                posMock = targetPos
                Dim bulletDir As Vector3 = Vector3.Normalize(targetPos - shootPos)
                Dim bulletTarget As Vector3 = shootPos + bulletDir * CSng(range)
                ' The bullet follows the direction from shootPos to the target moved by
                ' recoilAmount, and the end point is extended to range units so the bullet carries
                ' past the target. For example, with shootPos at the origin, the target at
                ' (10,0,0), range 200 and no recoil, the end point is (200,0,0).
                bulletDir = Vector3.Normalize(posMock.Around(CSng(recoilAmount)) - shootPos)
                Dim bulletTargetRot As Vector3 = Helper.DirectionToRotation(bulletDir)
                bulletTarget = shootPos + bulletDir * CSng(range)

                If bMuzFxOnEntity = True Then
                    If Not obj Is Nothing Then
                        If Not muzFXName = "" Then triggerPTFXOnObject(muzFXName, obj, FXOffset, FXRotationAddMuz, muzSize)
                    ElseIf Not veh Is Nothing Then
                        If Not muzFXName = "" Then triggerPTFXOnVehicle(muzFXName, veh, FXOffset, FXRotationAddMuz, muzSize)
                    End If
                Else
                    ' The effect rotation takes the X and Z of the shot direction's rotation, with
                    ' Y fixed at 0.
                    If Not muzFXName = "" Then GTA.Native.Function.Call("TRIGGER_PTFX", muzFXName, muzPos.X, muzPos.Y, muzPos.Z, bulletTargetRot.X, 0, bulletTargetRot.Z, muzSize)
                End If
                If bTraceFxOnEntity = True Then
                    If Not obj Is Nothing Then
                        If Not traceFXName = "" Then triggerPTFXOnObject(traceFXName, obj, FXOffset, FXRotationAddTrace, traceSize)
                    ElseIf Not veh Is Nothing Then
                        If Not traceFXName = "" Then triggerPTFXOnVehicle(traceFXName, veh, FXOffset, FXRotationAddTrace, traceSize)
                    End If
                Else
                    ' The tracer is triggered at the muzzle plus traceFXCorrection, with its X
                    ' rotation 90 lower than the muzzle effect's.
                    If Not traceFXName = "" Then GTA.Native.Function.Call("TRIGGER_PTFX", traceFXName, muzPos.X + traceFXCorrection.X, muzPos.Y + traceFXCorrection.Y, muzPos.Z + traceFXCorrection.Z, -90.0 + bulletTargetRot.X, 0, bulletTargetRot.Z, traceSize)
                End If
                ' Shell casings are emitted only for an object mount, at bulletsFXOffset, rotated
                ' 90 about Y.
                If Not bulletsFXName = "" Then
                    If Not obj Is Nothing Then
                        GTA.Native.Function.Call("TRIGGER_PTFX_ON_OBJ", bulletsFXName, obj, bulletPosOnEnt.X, bulletPosOnEnt.Y, bulletPosOnEnt.Z, 0, 90.0, 0, bulletsSize)
                    End If
                End If

                ' The bullet runs from shootPos to bulletTarget and carries damage as its damage
                ' value.
                GTA.Native.Function.Call("FIRE_SINGLE_BULLET", shootPos.X, shootPos.Y, shootPos.Z, bulletTarget.X, bulletTarget.Y, bulletTarget.Z, damage)


                Return True
            Catch ex As Exception
                Game.Console.Print("Error shooting minigun: " & ex.Message)
            End Try
            Return False
        End Function

    End Class

    ''' <summary>
    ''' A reusable rocket object that rides attached to carToAttach. shoot launches it, tick steers
    ''' it each frame toward the vehicle's aim, shootDir or an optional target, and after the
    ''' explosion tick attaches it again so it can fire again. Rocket and carToAttach must be set
    ''' before shoot.
    ''' </summary>
    Public Class TRocket

#Region "Variables, constructors and destructors"

        Public sRocketModel As String = "cj_rpg_rocket"
        ''' <summary>
        ''' Strength of the native explosion. At 0 or less that explosion is skipped and only the
        ''' fake explosion, if one is configured, takes place.
        ''' </summary>
        Public explosionForce As Double = 100.0
        Public carToAttach As Vehicle = Nothing
        Public attachOffset, attachRot As Vector3
        Public visibleWhenIdle As Boolean = False
        Public visibleWhenFlying As Boolean = True
        Public ptfxLaunch As String = ""
        Public ptfxForFlight As String = "weap_rocket_player"
        Public shootSound As String = "general_explosions_lows_grenade_explosion_r"
        Public shootSound2 As String = "slo_mo_rocket_launch_grenade_2"
        Public flightSound As String = "GENERAL_WEAPONS_ROCKET_LOOP"
        ''' <summary>
        ''' Handles from the sound and particle calls. Values of 0 or less mean nothing is running,
        ''' and stopFX relies on that.
        ''' </summary>
        Public flightSoundID As Integer = -1
        Public ptfxIDFlight As Integer = -1
        Public soundExplosion As String = ""
        Public camShakeExplosion As Double = 1.0
        Public explosionVisible As Boolean = True
        Public PTFXExplosion As String = ""
        Public flightSpeed As Double = 80.0
        Public PTFXExplosionSize As Double = 1.0
        Public released As Boolean = False
        Public shootDir As Vector3
        Public targetVeh As Vehicle = Nothing
        Public targetPed As Ped = Nothing
        ''' <summary>
        ''' Milliseconds after launch during which a collision is ignored and collision recording is
        ''' restarted, so an early contact such as one with carToAttach does not set the rocket off.
        ''' </summary>
        Public timeWaitAfterShootValue As Integer = 100
        Dim timeWaitAfterShoot As DateTime = Now
        Dim timeOut As DateTime = Now
        ''' <summary>
        ''' Flight time limit in milliseconds, after which the rocket explodes even without a
        ''' collision; 0 or less turns the limit off.
        ''' </summary>
        Dim timeOutValue As Short = 3000
        ''' <summary>
        ''' Blend weight moving from the vehicle's aim (0) to shootDir and the target (1). It
        ''' restarts at 0 on each launch and grows by 0.1 per tick.
        ''' </summary>
        Public coefTarget As Double = 0
        Dim timeWaitReattach As DateTime = Now
        ''' <summary>
        ''' True while the rocket is attached and may be launched; shoot clears it and attach sets
        ''' it again.
        ''' </summary>
        Dim ready As Boolean = True
        Public Rocket As GTA.Object = Nothing
        Public explosionPos As Vector3
        ''' <summary>
        ''' Radius for AddFakeExplosion; 0 or less skips the fake explosion.
        ''' </summary>
        Public fakeExplosionRadius As Double = 0
        Public protectedPedsList As List(Of Ped) = New List(Of Ped)

#End Region

        ''' <summary>
        ''' Stops the flight particle and flight sound when their handles are positive. The handles
        ''' are kept, so the next launch reuses flightSoundID.
        ''' </summary>
        Public Sub stopFX()
            If ptfxIDFlight > 0 Then stopPTFX(ptfxIDFlight)
            If flightSoundID > 0 Then stopSound(flightSoundID)
        End Sub

        ''' <summary>
        ''' Sets the rocket back to idle and ready, stops the flight effects, and places the rocket
        ''' on carToAttach at attachOffset and attachRot, visible only if visibleWhenIdle is set.
        ''' </summary>
        Public Sub attach()
            ready = True
            released = False
            stopFX()
            Rocket.AttachToVehicle(carToAttach, attachOffset, attachRot)
            Rocket.Visible = visibleWhenIdle
        End Sub

        ''' <summary>
        ''' Launches only when Rocket is set and ready is True; otherwise the thrown exception is
        ''' swallowed and False is returned, as it is for any other failure during launch.
        ''' </summary>
        Public Function shoot(ByVal dir As Vector3) As Boolean
            Try
                If Rocket Is Nothing Then Throw New Exception("error")
                If ready = False Then Throw New Exception("error")
                shootDir = dir
                ' Collision recording is switched off and back on before detaching; tick uses the
                ' same reset to discard early hits.
                object_setRecordCollisions(Rocket, False)
                object_setRecordCollisions(Rocket, True)
                Rocket.Detach()
                Rocket.Visible = visibleWhenFlying
                If ptfxForFlight <> "" Then ptfxIDFlight = startPTFXOnObject(ptfxForFlight, Rocket, Vector3.Zero, Vector3.Zero, 1.0)
                timeWaitAfterShoot = Now
                timeOut = Now
                coefTarget = 0
                ' The first push is the launch direction times flightSpeed. After that, tick sets
                ' the velocity directly on every call.
                Rocket.ApplyForce(shootDir * CSng(flightSpeed))
                If flightSound <> "" Then
                    ' A sound handle is requested only once and kept across launches.
                    If flightSoundID <= 0 Then flightSoundID = CInt(getSoundID())
                    If flightSoundID > 0 Then playSoundFromObject(flightSound, Rocket, flightSoundID)
                End If
                If shootSound <> "" Then playSoundFromVehicle(shootSound, carToAttach, -1)
                If shootSound2 <> "" Then playSoundFromVehicle(shootSound2, carToAttach, -1)
                ' From here on, tick treats the rocket as flying.
                released = True
                ready = False
                Return True
            Catch
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Call this every frame. While the rocket is released, it either explodes (on a timeout or
        ''' a collision) or steers the rocket. When the rocket is neither released nor ready, it
        ''' re-attaches the rocket 100 ms after the explosion. Returns True only on the tick that
        ''' explodes; errors are swallowed and give False.
        ''' </summary>
        Public Function tick()
            Try
                If released = True Then
                    If timeOutValue > 0 Then
                        Dim timeDiff As TimeSpan = Now.Subtract(timeOut)
                        ' A timeout jumps straight to the explosion step, even with no collision.
                        If timeDiff.TotalMilliseconds > timeOutValue Then GoTo explode
                    End If
                    If object_hasCollided(Rocket) = False Then GoTo tickActiveRocket
explode:
                    ' A collision within timeWaitAfterShootValue ms of launch is discarded:
                    ' recording is reset and the rocket keeps flying on the next tick. A timeout
                    ' with no collision skips this check.
                    If object_hasCollided(Rocket) = True AndAlso timeWaitAfterShootValue > 0 Then
                        Dim timeDiff As TimeSpan = Now.Subtract(timeWaitAfterShoot)
                        If timeDiff.TotalMilliseconds <= timeWaitAfterShootValue Then
                            object_setRecordCollisions(Rocket, False)
                            object_setRecordCollisions(Rocket, True)
                            Return False
                        End If
                    End If
                    explosionPos = Rocket.Position
                    stopFX()
                    If explosionForce > 0 Then
                        ' The fourth argument is True only when soundExplosion is empty, and the
                        ' fifth is the inverse of explosionVisible.
                        World.AddExplosion(explosionPos, ExplosionType.Rocket, CSng(explosionForce), soundExplosion = "", Not explosionVisible, CSng(camShakeExplosion))
                    End If
                    If fakeExplosionRadius > 0 Then
                        ' The fake explosion is centred on the rocket, and it is given the
                        ' protected peds and carToAttach's position.
                        AddFakeExplosion(explosionPos, fakeExplosionRadius, 1.0, PTFXExplosion, soundExplosion, protectedPedsList, carToAttach.Position, 1.0, True)
                    End If
                    ' With released False and ready still False, the ticks take the re-attach branch,
                    ' which attaches the rocket 100 ms after the explosion.
                    timeWaitReattach = Now
                    released = False
                    Return True
tickActiveRocket:
                    Dim rocketPos As Vector3 = Rocket.Position
                    Dim rocketGroundPos As Vector3 = rocketPos.ToGround
                    ' Below 0.5 above the ground, the Z of the direction's rotation is raised by
                    ' the missing height before it is turned back into shootDir. For example, 0.2
                    ' above ground adds 0.3.
                    If rocketPos.Z - rocketGroundPos.Z < 0.5 Then
                        Dim rocketGroundRot As Vector3 = Helper.DirectionToRotation(shootDir)
                        rocketGroundRot.Z += 0.5 - (rocketPos.Z - rocketGroundPos.Z)
                        shootDir = Helper.RotationToDirection(rocketGroundRot)
                    End If

                    ' Blends the vehicle's aim (attachRot plus carToAttach.Rotation), weighted by
                    ' 1 - coefTarget, with shootDir weighted by coefTarget, and adds the unit
                    ' vector to a target, also weighted by coefTarget. On the first tick
                    ' coefTarget is 0, so the rocket follows the vehicle's aim; after about ten
                    ' ticks it follows shootDir and the target equally. newDir is not normalised.
                    Dim newDir As Vector3 = Helper.RotationToDirection(attachRot + carToAttach.Rotation) * CSng(1.0 - coefTarget)
                    newDir += shootDir * CSng(coefTarget)
                    If coefTarget < 1.0 Then
                        coefTarget += 0.1
                        If coefTarget > 1.0 Then coefTarget = 1.0
                    End If
                    If Not targetVeh Is Nothing Then
                        newDir += Vector3.Normalize(targetVeh.Position - Rocket.Position) * CSng(coefTarget)
                    ElseIf Not targetPed Is Nothing Then
                        newDir += Vector3.Normalize(targetPed.Position - Rocket.Position) * CSng(coefTarget)
                    End If
                    Rocket.Rotation = Helper.DirectionToRotation(newDir)
                    ' The velocity is overwritten every tick instead of adding force, so its size
                    ' is flightSpeed times the length of newDir. That can reach about twice
                    ' flightSpeed when a target is set.
                    GTA.Native.Function.Call("SET_OBJECT_INITIAL_VELOCITY", Rocket, newDir.X * flightSpeed, newDir.Y * flightSpeed, newDir.Z * flightSpeed)


                ElseIf ready = False Then
                    Dim timeDiff As TimeSpan = Now.Subtract(timeWaitReattach)
                    ' Re-attaches once more than 100 ms have passed since the explosion. attach
                    ' sets ready, so this branch runs only once.
                    If timeDiff.TotalMilliseconds > 100 Then attach()
                End If
            Catch
            End Try
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Plays one sound file either through NAudioPlayer or through MCI command strings on an alias.
    ''' The choice comes from the bUseNaudio2 setting in the script's ini file. Every method returns
    ''' at once if loading did not succeed.
    ''' </summary>
    Public Class NIBSoundPlayer

#Region "Variables, constructors and destructors"

        Public sAlias As String
        Dim bWorking As Boolean = False
        Dim loopSound As Boolean = False
        Dim loopingSound As Boolean = False
        ''' <summary>
        ''' Track length, read once at construction; loopTick compares the position with it.
        ''' </summary>
        Public lenght As Integer
        Dim nPlayer As NAudioPlayer
        Dim bUseNaudio2 As Boolean = True
#End Region

        ''' <summary>
        ''' Throws only when the file is missing. Other errors while reading settings or opening the
        ''' sound are swallowed, which leaves the player not working.
        ''' </summary>
        Sub New(ByVal sFile As String, ByVal pAlias As String)
            If Not IO.File.Exists(sFile) Then Throw New Exception("File not found: " & sFile)
            Try
                ' The ini name is the assembly name with its last four characters replaced by
                ' .ini, looked up in the Scripts folder under the working directory. For example,
                ' Abc.net becomes Abc.ini.
                Dim assName As String = IO.Path.GetFileName(Assembly.GetExecutingAssembly.GetName.Name)
                assName = assName.Substring(0, assName.Length - 4) & ".ini"
                Dim ini As New CustomIniFile(".\Scripts\" & assName)
                ' A missing bUseNaudio2 key is written as 0, so the MCI path is used on later runs
                ' unless the ini is edited.
                If ini.ReadINI("bUseNaudio2", "general", "") = "" Then
                    Dim aa As Version = System.Environment.OSVersion.Version
                    If aa.Major >= 6 AndAlso aa.Minor >= 1 Then
                        ini.WriteINI("bUseNaudio2", "general", "0")
                    Else
                        ini.WriteINI("bUseNaudio2", "general", "0")
                    End If
                End If
                bUseNaudio2 = ini.ReadINI("bUseNaudio2", "general", "1") = "1"
                Dim NAudioVolume As Double
                ' NAudioVolume defaults to 1.5, and it is written back as 1.5 whenever its value
                ' does not parse as a number.
                If ini.ReadINI("NAudioVolume", "general", "") = "" Then ini.WriteINI("NAudioVolume", "general", "1.5")
                If Not Double.TryParse(ini.ReadINI("NAudioVolume", "general", "1.5"), NAudioVolume) Then
                    NAudioVolume = 1.5
                    ini.WriteINI("NAudioVolume", "general", "1.5")
                End If
                If bUseNaudio2 = False Then
                    ' An MCI alias may be open only once. A duplicate throws, the outer handler
                    ' swallows it, and the player stays not working.
                    If NIBSoundAliasList.Contains(pAlias) = True Then Throw New Exception("Alias already exists: " & pAlias)
                    sAlias = pAlias
                    ' The path is quoted so that file names with spaces work. The MCI return code
                    ' is not checked.
                    mciSendString("Open """ & sFile & """ alias " & pAlias, 0, 0, 0)
                    bWorking = True
                Else
                    Try
                        nPlayer = New NAudioPlayer(sFile)
                        nPlayer.setVolume(NAudioVolume)
                        bWorking = True
                    Catch
                        Game.Console.Print("Error loading NAudio player")
                    End Try
                End If
                NIBSoundAliasList.Add(sAlias)
                ' The length is read after bWorking is set, because getLength returns 0 while the
                ' player is not working.
                lenght = getLength()
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Plays the sound once. With bFromBeginning set, the MCI path first seeks to the start.
        ''' Both loop flags are cleared so loopTick will not restart the sound.
        ''' </summary>
        Public Sub play(Optional ByVal bFromBeginning As Boolean = True)
            If bWorking = False Then Return
            If bUseNaudio2 = True Then
                nPlayer.play(bFromBeginning)
            Else
                Dim s As String
                If bFromBeginning = True Then
                    s = "seek " & sAlias & " to start"
                    mciSendString(s, 0, 0, 0)
                End If
                s = "play " & sAlias
                mciSendString(s, 0, 0, 0)
            End If
            loopSound = False
            loopingSound = False
        End Sub

        ''' <summary>
        ''' Same as play, but it sets both loop flags. The looping itself happens in loopTick, which
        ''' restarts the sound near its end.
        ''' </summary>
        Public Sub playLooping(Optional ByVal bFromBeginning As Boolean = True)
            If bWorking = False Then Return
            If bUseNaudio2 = True Then
                nPlayer.play(bFromBeginning)
            Else
                Dim s As String
                If bFromBeginning = True Then
                    s = "seek " & sAlias & " to start"
                    mciSendString(s, 0, 0, 0)
                End If
                s = "play " & sAlias
                mciSendString(s, 0, 0, 0)
            End If
            loopSound = True
            loopingSound = True
        End Sub

        ''' <summary>
        ''' MCI writes the length as text into a 128-character buffer. The text is parsed after
        ''' trimming, and any parse failure returns 0.
        ''' </summary>
        Public Function getLength() As Integer
            If bWorking = False Then Return 0
            If bUseNaudio2 = True Then
                Return nPlayer.length
            Else
                Dim s As String
                Try
                    s = Space(128)
                    mciSendString("status " & sAlias & " length", s, 128, 0)
                    Return Integer.Parse(s.Trim())
                Catch
                    Return 0
                End Try
            End If
        End Function

        Dim s As String

        ''' <summary>
        ''' The MCI path switches the alias to milliseconds on every call before querying the
        ''' position. Any failure returns 0.
        ''' </summary>
        Public Function getPosition() As Integer
            If bWorking = False Then Return 0
            If bUseNaudio2 = True Then
                Return nPlayer.getPosition()
            Else
                Try
                    s = Space(128)
                    mciSendString("set " & sAlias & " time format milliseconds", 0, 0, 0)
                    mciSendString("status " & sAlias & " position", s, 128, 0)
                    Return Integer.Parse(s.Trim())
                Catch
                    Return 0
                End Try
            End If
        End Function

        Public Sub loopTick()
            If bWorking = False Then Return
            ' Restarts from the beginning once the position is within 15 of the length or past it.
            ' For example, a length of 5000 and a position of 4990 give -10, which is above -15,
            ' so the sound restarts.
            If loopingSound = True AndAlso (getPosition() - lenght) > -15 Then playLooping()
        End Sub

        ''' <summary>
        ''' Clears both loop flags first so loopTick will not restart the stopped sound.
        ''' </summary>
        Public Sub stopSound()
            If bWorking = False Then Return
            loopSound = False
            loopingSound = False
            If bUseNaudio2 = True Then nPlayer.stopPlay() Else mciSendString("stop " & sAlias, 0, 0, 0)
        End Sub

        ''' <summary>
        ''' Clears only loopingSound and keeps loopSound, so resumeSound can restore looping.
        ''' </summary>
        Public Sub pauseSound()
            If bWorking = False Then Return
            If bUseNaudio2 = True Then nPlayer.pausePlay() Else mciSendString("pause " & sAlias, 0, 0, 0)
            loopingSound = False
        End Sub

        ''' <summary>
        ''' Sets loopingSound back from loopSound, so a sound paused while looping loops again.
        ''' </summary>
        Public Sub resumeSound()
            If bWorking = False Then Return
            If bUseNaudio2 = True Then nPlayer.play(False) Else mciSendString("resume " & sAlias, 0, 0, 0)
            loopingSound = loopSound
        End Sub

        Public Sub seek(ByVal iPosition As Integer)
            If bWorking = False Then Return
            If bUseNaudio2 = True Then nPlayer.seek(iPosition) Else mciSendString("seek " & sAlias & " to " & CStr(iPosition), 0, 0, 0)
        End Sub

        ''' <summary>
        ''' The MCI path closes the alias and removes it from the shared list, so that alias can be
        ''' opened again. The NAudio path disposes the player and marks it not working, after which
        ''' every method returns at once.
        ''' </summary>
        Public Sub delete()
            If bWorking = False Then Return
            If bUseNaudio2 = False Then
                mciSendString("close " & sAlias, 0, 0, 0)
                NIBSoundAliasList.Remove(sAlias)
            Else
                nPlayer.Dispose()
                bWorking = False
            End If
            loopingSound = False
            loopSound = False
        End Sub

    End Class

    ''' <summary>
    ''' Loops a track with no gap by taking turns between two NIBSoundPlayer instances. Shortly
    ''' before the current one ends, the other starts from the beginning while the first plays out.
    ''' </summary>
    Public Class TSmoothSoundChange

#Region "Variables, constructors and destructors"

        ''' <summary>
        ''' loopTick watches actualPlayer; oldPlayer is the previous player, which may still be
        ''' finishing.
        ''' </summary>
        Dim playerOne, playerTwo As NIBSoundPlayer
        Public actualPlayer, oldPlayer As NIBSoundPlayer
        Private bUsingPlayerOne As Boolean = True
        Public looping As Boolean = False

#End Region

        ''' <summary>
        ''' While looping is set, once actualPlayer is within timeChange of its length, the players
        ''' swap and the new current one starts from the beginning. For example, with a length of
        ''' 8000 and the default of 15, the swap happens once the position passes 7985.
        ''' </summary>
        Public Sub loopTick(Optional ByVal timeChange As Short = 15)
            If looping = True AndAlso actualPlayer.getPosition > (actualPlayer.lenght - timeChange) Then
                Me.switchPlayer()
                actualPlayer.play(True)
            End If
        End Sub

        ''' <summary>
        ''' Seeks the current player to seekPos, plays it without seeking again, and then turns on
        ''' swapping in loopTick.
        ''' </summary>
        Public Sub playLooping(Optional ByVal seekPos As Short = 0)
            actualPlayer.seek(seekPos)
            actualPlayer.play(False)
            looping = True
        End Sub

        ''' <summary>
        ''' Rewinds and stops both players and turns looping off, so loopTick will not start either
        ''' one.
        ''' </summary>
        Public Sub stopAll()
            actualPlayer.seek(0)
            actualPlayer.stopSound()
            oldPlayer.seek(0)
            oldPlayer.stopSound()
            looping = False
        End Sub

        ''' <summary>
        ''' Swaps which of the two players is current; the previous current player becomes
        ''' oldPlayer.
        ''' </summary>
        Public Sub switchPlayer()
            If bUsingPlayerOne = True Then
                actualPlayer = playerTwo
                oldPlayer = playerOne
            Else
                actualPlayer = playerOne
                oldPlayer = playerTwo
            End If
            bUsingPlayerOne = Not bUsingPlayerOne
        End Sub

        ''' <summary>
        ''' An empty second file reuses the first file, but the two aliases must still differ on the
        ''' MCI path.
        ''' </summary>
        Sub New(ByVal sFile1 As String, ByVal sFile2 As String, ByVal sAlias1 As String, ByVal sAlias2 As String)
            If sFile2 = "" Then sFile2 = sFile1
            playerOne = New NIBSoundPlayer(sFile1, sAlias1)
            playerTwo = New NIBSoundPlayer(sFile2, sAlias2)
            ' Setting the flag to False before switchPlayer makes playerOne the first
            ' actualPlayer.
            bUsingPlayerOne = False
            switchPlayer()
        End Sub

    End Class

    ''' <summary>
    ''' Shows one message for a limited count of ticks. Display replaces any current message and
    ''' Tick draws it.
    ''' </summary>
    Public Class TDisplayMsg

        Dim sMsg As String = ""
        Dim time As Double = 3000
        Dim timeCount As Double = 0
        Dim bDisplay As Boolean = False
        Dim x As Short
        Public bCenter As Boolean = True
        Public YPos As Double = 950

        '----------------------------------------------------------------------------------------------

        Public Sub Display(ByVal sMessage As String, Optional ByVal display_time As Double = 3000)
            ' Four spaces are appended, and the message is shown only if it has visible
            ' characters. The value for the left-aligned draw centres the text around 840 at 10
            ' units per character; for example, 20 characters give 840 - 100 = 740.
            bDisplay = False
            time = display_time
            timeCount = 0
            sMsg = sMessage & "    "
            bDisplay = sMsg.Trim.Length > 0
            x = CShort(840 - ((sMsg.Trim.Length / 2.0) * 10))
        End Sub

        ''' <summary>
        ''' Each call adds 20 to the count, so the default time of 3000 lasts 150 draws whatever the
        ''' frame rate. Drawing stops once the count reaches time, even though bDisplay stays set.
        ''' </summary>
        Public Sub Tick(ByVal e As GraphicsEventArgs)
            If bDisplay = True AndAlso sMsg.Length > 0 Then
                If Not timeCount >= time Then
                    timeCount += 20
                    If bCenter = True Then drawTextWithEffect.drawCentered(e.Graphics, sMsg, YPos) Else drawTextWithEffect.draw(e.Graphics, sMsg, x, YPos)
                End If
            End If
        End Sub


    End Class

    ''' <summary>
    ''' Draws a line of text over a translucent dark band with an outlined font. Layout values are
    ''' scaled by width_Coef and height_Coef.
    ''' </summary>
    Private Class TDrawTextWithEffect

        Public backGroundColor As Color = Color.FromArgb(100, 0, 0, 0)
        Public textShadowColor As Color = Color.Black
        Public textColor As Color = Color.FromArgb(255, 200, 200, 200)
        Dim w As Double = Game.Resolution.Width
        Dim font As New GTA.Font(20.0F, FontScaling.Pixel)

        '-------------------------------------------------------------------------------------

        Sub drawCentered(ByVal g As GTA.Graphics, ByVal text As String, ByVal y As Double)
            ' The band is placed at half the screen width with a width of 3000, starting 11 units
            ' below y and 29 units high. The text rectangle spans the full width at the scaled y,
            ' with centred alignment.
            g.DrawRectangle(CSng(w * 0.5), CSng((y + 11.0) * height_Coef), 3000.0F, CSng(29.0 * height_Coef), backGroundColor)
            font.Effect = FontEffect.Outline
            font.EffectColor = textShadowColor
            g.DrawText(text, New System.Drawing.RectangleF(0.0F, CSng(y * height_Coef), CSng(w), 30.0F), TextAlignment.Center, textColor, font)
        End Sub

        Sub draw(ByVal g As GTA.Graphics, ByVal text As String, ByVal x As Double, ByVal y As Double)

            ' The band is fixed at 840 and 1680 base units whatever x is, scaled by width_Coef.
            ' The text is drawn at x and y scaled the same way.
            g.DrawRectangle(CSng(840 * width_Coef), CSng((y + 11.0) * height_Coef), CSng(1680 * width_Coef), CSng(29.0 * height_Coef), backGroundColor)
            font.Effect = FontEffect.Outline
            font.EffectColor = textShadowColor
            g.DrawText(text, CSng(x * width_Coef), CSng(y * height_Coef), textColor, font)

        End Sub

    End Class

    Public Enum TMouseWheelState
        scrollUp
        scrollDown
        none
    End Enum

    Public Class TWeaponsCfg
        Public name As String
        Public sModel As String
        Public mModel As Model
        Public timeShots As Double
        Public animSet As String
        Public PTFXMuzzle As String
        Public PTFXShell As String
        Public bOk As Boolean
        Public gunDimension As Vector3
    End Class


End Class
