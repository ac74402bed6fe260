' Wraps game natives, called by name through Function.Call, for sounds, particle effects, ped and
' object animations, world objects, on-screen markers, collision, wanted level and 3D-to-screen
' projection. The start-effect helpers return an integer id that updatePTFX and stopPTFX take
' back. Most ped helpers swap a Nothing ped for the local player's character. The play and load
' helpers poll every 10 ms with Game.WaitInCurrentScript until the game confirms or a millisecond
' budget runs out, so they block the calling script. CoordToScreen and isCoordVisible keep state
' between calls in class-level fields.
Imports GTA
Imports GTA.Native

Partial Public Class SomeNativeCalls

    ''' <summary>
    ''' ID is passed first and SoundName second; -1 is the default, and stopSound needs the same ID
    ''' to stop this sound later.
    ''' </summary>
    Public Shared Sub playSoundFromPed(ByVal SoundName As String, ByVal ped As Ped, Optional ID As Integer = -1)
        [Function].Call("PLAY_SOUND_FROM_PED", ID, SoundName, ped)
    End Sub


    Public Shared Sub playSoundFromVehicle(ByVal SoundName As String, ByVal veh As GTA.Vehicle, Optional ID As Integer = -1)
        [Function].Call("PLAY_SOUND_FROM_VEHICLE", ID, SoundName, veh)
    End Sub


    Public Shared Sub stopSound(ByVal ID As Integer)
        [Function].Call("STOP_SOUND", ID)
    End Sub


    Public Shared Sub stopPTFX(ByVal ID As Integer)
        [Function].Call("stop_ptfx", ID)
    End Sub


    ''' <summary>
    ''' The integer returned by START_PTFX is the handle to keep for updatePTFX or stopPTFX; size
    ''' defaults to 1 and is forwarded unchanged.
    ''' </summary>
    Public Shared Function startPTFX(ByVal ptfx As String, ByVal pos As Vector3, rot As Vector3, Optional size As Double = 1) As Integer
        Return [Function].Call(Of Integer)("START_PTFX", ptfx, pos.X, pos.Y, pos.Z, rot.X, rot.Y, rot.Z, size)
    End Function


    Public Shared Function startPTFXOnPed(ByVal ptfx As String, ped As Ped, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1) As Integer
        Return [Function].Call(Of Integer)("START_PTFX_ON_PED", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Function

    ''' <summary>
    ''' The bone enum is converted with CInt and passed after the rotation and before size, unlike
    ''' the non-bone variant where size follows the rotation directly.
    ''' </summary>
    Public Shared Function startPTFXOnPedBone(ByVal ptfx As String, ped As Ped, ByVal bone As GTA.Bone, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1) As Integer
        Return [Function].Call(Of Integer)("START_PTFX_ON_PED_BONE", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, CInt(bone), size)
    End Function


    Public Shared Function startPTFXOnObject(ByVal ptfx As String, obj As GTA.Object, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1) As Integer
        Return [Function].Call(Of Integer)("START_PTFX_ON_OBJ", ptfx, obj, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Function

    Public Shared Function startPTFXOnObjectBone(ByVal ptfx As String, obj As GTA.Object, ByVal bone As GTA.Bone, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1) As Integer
        Return [Function].Call(Of Integer)("START_PTFX_ON_OBJ_BONE", ptfx, obj, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, CInt(bone), size)
    End Function


    Public Shared Function startPTFXOnVehicle(ByVal ptfx As String, veh As GTA.Vehicle, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1) As Integer
        Return [Function].Call(Of Integer)("START_PTFX_ON_VEH", ptfx, veh, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Function

    ''' <summary>
    ''' The trigger variants return nothing, so unlike the start variants there is no id with which
    ''' to move or stop the effect afterwards.
    ''' </summary>
    Public Shared Sub triggerPTFX(ByVal ptfx As String, ByVal pos As Vector3, rot As Vector3, Optional size As Double = 1)
        [Function].Call("TRIGGER_PTFX", ptfx, pos.X, pos.Y, pos.Z, rot.X, rot.Y, rot.Z, size)
    End Sub

    Public Shared Sub triggerPTFXOnPed(ByVal ptfx As String, ped As Ped, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1)
        [Function].Call("TRIGGER_PTFX_ON_PED", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Sub

    Public Shared Sub triggerPTFXOnPedBone(ByVal ptfx As String, ped As Ped, ByVal bone As GTA.Bone, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1)
        [Function].Call("TRIGGER_PTFX_ON_PED_BONE", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, CInt(bone), size)
    End Sub


    Public Shared Sub triggerPTFXOnObject(ByVal ptfx As String, obj As GTA.Object, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1)
        [Function].Call("TRIGGER_PTFX_ON_OBJ", ptfx, obj, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Sub

    Public Shared Sub triggerPTFXOnVehicle(ByVal ptfx As String, veh As GTA.Vehicle, ByVal offset As Vector3, ByVal rot As Vector3, Optional size As Double = 1)
        [Function].Call("TRIGGER_PTFX_ON_VEH", ptfx, veh, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Sub

    ''' <summary>
    ''' Takes an id returned by one of the start variants and replaces that effect's offset and
    ''' rotation in one call.
    ''' </summary>
    Public Shared Sub updatePTFX(ByVal ID As Integer, ByVal newPos As Vector3, ByVal newRot As Vector3)
        [Function].Call("UPDATE_PTFX_OFFSETS", ID, newPos.X, newPos.Y, newPos.Z, newRot.X, newRot.Y, newRot.Z)
    End Sub

    ''' <summary>
    ''' percent is forwarded as given, with no range check.
    ''' </summary>
    Public Sub setAnimPercent(ByVal p As Ped, ByVal animSetName As String, ByVal animName As String, ByVal percent As Double)
        If p Is Nothing Then
            p = Game.LocalPlayer.Character
        End If
        [Function].Call("SET_CHAR_ANIM_CURRENT_TIME", p, animSetName, animName, percent)
    End Sub

    Public Sub setAnimSpeed(ByVal p As Ped, ByVal animSetName As String, ByVal animName As String, ByVal speed As Double)
        If p Is Nothing Then
            p = Game.LocalPlayer.Character
        End If
        [Function].Call("SET_CHAR_ANIM_SPEED", p, animSetName, animName, speed)
    End Sub

    Public Sub setAllAnimsSpeed(ByVal p As Ped, ByVal speed As Double)
        If p Is Nothing Then
            p = Game.LocalPlayer.Character
        End If
        [Function].Call("SET_CHAR_ALL_ANIMS_SPEED", p, speed)
    End Sub

    ''' <summary>
    ''' Starts the animation, then checks every 10 ms whether it is playing until timeOut
    ''' milliseconds are used up. With the default 500 that is at most 50 waits, and the result is
    ''' True only if playback was seen before the budget hit zero. A timeOut of 0 or less skips the
    ''' loop and returns False even if the animation did start.
    ''' </summary>
    Public Function securePlayAnim(ByVal p As Ped, ByVal animset As AnimationSet, ByVal animName As String, ByVal speed As Double, Optional ByVal animFlag As AnimationFlags = AnimationFlags.None, Optional timeOut As Short = 500) As Boolean
        If p Is Nothing Then
            p = Game.LocalPlayer.Character
        End If
        p.Animation.Play(animset, animName, speed, animFlag)
        Dim t As Double = 10
        While timeOut > 0 AndAlso Not p.Animation.isPlaying(animset, animName)
            ' timeOut is a Short and t a Double, so each pass converts the difference back to
            ' Short.
            timeOut -= t
            Game.WaitInCurrentScript(t)
        End While
        Return timeOut > 0
    End Function

    ''' <summary>
    ''' Reports True only when the game says the animation is playing and its current time is still
    ''' below timeToIgnore. With the default of 2, a current time of 0.4 gives True, and a time of 2
    ''' or more gives False.
    ''' </summary>
    Public Function isPlayingAnim(ByVal p As Ped, ByVal animSet As String, ByVal animName As String, Optional ByVal timeToIgnore As Double = 2) As Boolean
        If p Is Nothing Then
            p = Game.LocalPlayer.Character
        End If
        isPlayingAnim = [Function].Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", p, animSet, animName)
        If isPlayingAnim Then
            ' The native writes the current time into this Single-typed pointer rather than
            ' returning it.
            Dim timePointer As New Pointer(GetType(Single))
            [Function].Call("GET_CHAR_ANIM_CURRENT_TIME", p, animSet, animName, timePointer)
            isPlayingAnim = timePointer.Value < timeToIgnore
        End If
    End Function

    ''' <summary>
    ''' Starts the object animation at startSpeed and polls isObjPlayingAnim every 10 ms. Only once
    ''' playback is seen is the speed changed to speed, so on timeout the animation keeps
    ''' startSpeed. The object natives take animName before the set name, the reverse of the ped
    ''' natives above.
    ''' </summary>
    Public Function securePlayObjAnim(ByVal o As GTA.Object, ByVal animset As AnimationSet, ByVal animName As String, ByVal startSpeed As Double, ByVal speed As Double, bLoop As Boolean, Optional timeOut As Short = 500) As Boolean
        [Function].Call("PLAY_OBJECT_ANIM", o, animName, animset.Name, startSpeed, bLoop, 1)
        Dim t As Double = 10
        While timeOut > 0 AndAlso Not isObjPlayingAnim(o, animset, animName)
            timeOut -= t
            Game.WaitInCurrentScript(t)
        End While
        If timeOut > 0 Then setObjAnimSpeed(o, animset, animName, speed)
        Return timeOut > 0
    End Function


    Public Sub setObjAnimSpeed(ByVal o As GTA.Object, ByVal animSet As AnimationSet, ByVal animName As String, ByVal speed As Double)
        [Function].Call("SET_OBJECT_ANIM_SPEED", o, animName, animSet.Name, speed)
    End Sub

    Public Sub setObjAnimPercent(ByVal o As GTA.Object, ByVal animSet As AnimationSet, ByVal animName As String, ByVal perc As Double)
        [Function].Call("SET_OBJECT_ANIM_CURRENT_TIME", o, animName, animSet.Name, perc)
    End Sub

    ''' <summary>
    ''' An empty animName returns False without calling the game; otherwise the same timeToIgnore
    ''' cut-off as isPlayingAnim is applied through getObjAnimCurrentTime.
    ''' </summary>
    Public Function isObjPlayingAnim(ByVal o As GTA.Object, ByVal animSet As AnimationSet, ByVal animName As String, Optional ByVal timeToIgnore As Double = 2) As Boolean
        If animName = "" Then Return False
        isObjPlayingAnim = [Function].Call(Of Boolean)("IS_object_PLAYING_ANIM", o, animName, animSet.Name)
        If isObjPlayingAnim Then
            isObjPlayingAnim = getObjAnimCurrentTime(o, animSet, animName) < timeToIgnore
        End If
    End Function

    Public Function getObjAnimCurrentTime(ByVal o As GTA.Object, ByVal animSet As AnimationSet, ByVal animName As String) As Double
        Dim p As New Pointer(GetType(Single))
        [Function].Call("GET_OBJECT_ANIM_CURRENT_TIME", o, animName, animSet.Name, p)
        Return p.Value
    End Function

    ''' <summary>
    ''' Requests the set, then counts up in 10 ms steps until HAVE_ANIMS_LOADED is true or iTimeout
    ''' is reached. With the default of 1000 that is up to 100 waits. An iTimeout of 0 or less still
    ''' sends the request but returns False at once.
    ''' </summary>
    Public Function loadAnimSet(ByVal sAnimSet As String, Optional iTimeout As Short = 1000) As Boolean
        Dim iTime As Short = 0
        [Function].Call("request_anims", sAnimSet)
        While iTime < iTimeout AndAlso Not [Function].Call(Of Boolean)("HAVE_ANIMS_LOADED", sAnimSet)
            iTime += 10
            Game.WaitInCurrentScript(10)
        End While
        Return iTime < iTimeout

    End Function

    ''' <summary>
    ''' For every object of model s, detaches it and releases it to the game, then either moves it
    ''' to a random spot within 10 units of the world origin or, with bjustDelete, deletes it. An
    ''' exception on one object is swallowed so the loop goes on with the rest.
    ''' </summary>
    Public Shared Sub clearObject(ByVal s As String, Optional ByVal bjustDelete As Boolean = False)
        For Each oObj As GTA.Object In World.GetAllObjects(s)
            Try
                If Not oObj Is Nothing Then
                    oObj.Detach()
                    oObj.NoLongerNeeded()
                    If Not bjustDelete Then
                        oObj.Position = Vector3.Zero.Around(10)
                    Else
                        oObj.Delete()
                    End If
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Scales per-frame amounts against 50 fps, capped at 2.5: 25 fps gives 2, 100 fps gives 0.5,
    ''' and 10 fps would give 5 but is capped to 2.5.
    ''' </summary>
    Public Function fpsCoef() As Double
        Return Math.Min(50 / Game.FPS, 2.5)
    End Function

    Public Sub drawCorona(ByVal pos As Vector3, diameter As Double, red As Short, green As Short, blue As Short)
        ' The two zero arguments are fixed, and the Short colours are widened with CInt for the
        ' native.
        [Function].Call("draw_corona", pos.X, pos.Y, pos.Z, diameter, 0, 0, CInt(red), CInt(green), CInt(blue))
    End Sub

    Public Shared Sub drawCheckpoint(ByVal pos As Vector3, diameter As Double, red As Short, green As Short, blue As Short, alpha As Short)
        [Function].Call("DRAW_CHECKPOINT_WITH_ALPHA", pos.X, pos.Y, pos.Z, diameter, CInt(red), CInt(green), CInt(blue), CInt(alpha))
    End Sub

    ''' <summary>
    ''' bCollision is passed straight through to turn the car's collision on or off.
    ''' </summary>
    Public Sub setCarCollision(ByVal car As Vehicle, ByVal bCollision As Boolean)
        [Function].Call("set_car_collision", car, bCollision)
    End Sub

    Public Sub setPedCollision(ByVal ped As Ped, ByVal bCollision As Boolean)
        [Function].Call("SET_CHAR_COLLISION", ped, bCollision)
    End Sub

    ''' <summary>
    ''' Probes from the top down, returning n+1 for the first "greater than n" that holds. At three
    ''' stars, the checks against 5, 4 and 3 fail and the check against 2 succeeds, giving 3. It
    ''' takes up to six native calls.
    ''' </summary>
    Public Function getWantedLevel() As Integer
        If [Function].Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 5) Then Return 6
        If [Function].Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 4) Then Return 5
        If [Function].Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 3) Then Return 4
        If [Function].Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 2) Then Return 3
        If [Function].Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 1) Then Return 2
        If [Function].Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 0) Then Return 1
        Return 0
    End Function

    Public Function CoordToScreen(posOn3D As Vector3) As Vector2
        Try
            ' The flag is cleared before the viewport query, so the id is fetched at most once,
            ' even if that call throws.
            If bGetGameViewPortID Then
                bGetGameViewPortID = False
                Dim gameViewPortIDP As New Pointer(GetType(Integer))
                [Function].Call("GET_GAME_VIEWPORT_ID", gameViewPortIDP)
                gameViewPortID = gameViewPortIDP.Value
            End If
            ' The projected X and Y come back through two class-level pointers shared by every
            ' call.
            [Function].Call("GET_VIEWPORT_POSITION_OF_COORD", posOn3D.X, posOn3D.Y, posOn3D.Z, gameViewPortID, X_3dTo2d_Pointer, Y_3dTo2d_Pointer)
            Dim pos2d As Vector2
            pos2d = New Vector2(X_3dTo2d_Pointer.Value, Y_3dTo2d_Pointer.Value)
            Return pos2d
        Catch
        End Try
        ' Any exception during projection yields (0,0).
        CoordToScreen = New Vector2(0, 0)
    End Function

    ''' <summary>
    ''' When bSphereMode is set, the camera's sphere test is tried first; if it says not visible or
    ''' is skipped, a geometric test decides.
    ''' </summary>
    Public Function isCoordVisible(ByVal WorldCoord As Vector3, Optional AreaSize As Double = 1, Optional bSphereMode As Boolean = True) As Boolean
        Try
            Dim bRes As Boolean = False
            If bSphereMode Then bRes = [Function].Call(Of Boolean)("CAM_IS_SPHERE_VISIBLE", Game.CurrentCamera, WorldCoord.X, WorldCoord.Y, WorldCoord.Z, AreaSize)
            If Not bRes Then
                Dim OverPos As Vector3 = Game.CurrentCamera.Position + Game.CurrentCamera.Direction * 2
                ' Until the geometric path has been used once, a visible sphere 2 units ahead of
                ' the camera makes the method return False, which ranks the sphere test's "not
                ' visible" above geometry.
                If Not isCoordVisibleSecondMethod Then
                    If [Function].Call(Of Boolean)("CAM_IS_SPHERE_VISIBLE", Game.CurrentCamera, OverPos.X, OverPos.Y, OverPos.Z, 1.5) Then Return False
                End If
                ' This flag is never reset, so after the first fallback the check 2 units ahead is
                ' skipped on every later call.
                isCoordVisibleSecondMethod = True
                Dim dist As Double = Game.CurrentCamera.Position.DistanceTo(WorldCoord)
                Dim fakePos As Vector3 = Game.CurrentCamera.Position + Game.CurrentCamera.Direction * CSng(dist)
                ' A point on the view ray at the same distance is compared with the coordinate.
                ' With a unit direction this holds inside about 60 degrees of the view axis. A
                ' coordinate straight ahead at 10 gives 0 < 10, so True. One straight behind gives
                ' 20 < 10, so False.
                Return fakePos.DistanceTo(WorldCoord) < dist
            End If
            Return bRes
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Raises the maximum wanted level first if it is below stars, ignoring any failure. For more
    ''' than 4 stars it forces the maximum to 6. Only then does it alter the level, with or without
    ''' the no-drop variant, and apply the change at once.
    ''' </summary>
    Public Sub changeWantedLevel(ByVal stars As Short, Optional bNoDrop As Boolean = True)
        Try
            Dim maxStar As New Pointer(GetType(Integer))
            [Function].Call("GET_MAX_WANTED_LEVEL", maxStar)
            If maxStar.Value < stars Then
                [Function].Call("SET_MAX_WANTED_LEVEL", CInt(stars))
            End If

        Catch
        End Try
        If stars > 4 Then
            [Function].Call("SET_MAX_WANTED_LEVEL", 6)
        End If
        If bNoDrop Then
            [Function].Call("ALTER_WANTED_LEVEL_NO_DROP", Game.LocalPlayer, CInt(stars))
        Else
            [Function].Call("ALTER_WANTED_LEVEL", Game.LocalPlayer, CInt(stars))
        End If
        [Function].Call("APPLY_WANTED_LEVEL_CHANGE_NOW", Game.LocalPlayer)

    End Sub


End Class
