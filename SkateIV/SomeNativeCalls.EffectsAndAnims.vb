' Wraps game natives used by the mod for sounds, particle effects, ped and object animations,
' collision, wanted level and world-to-screen projection, plus two lenient string parsers. Sound
' IDs go through a pool: storeIdleSoundID returns an ID to the pool and getSoundID hands it out
' again before asking the game for a new one. The looping particle starters return a handle that
' stopPTFX and updatePTFX take later, while the trigger variants return none. The animation and
' loading helpers block the calling script, polling every 10 ms until the game confirms the result
' or a timeout runs out. game_camera and CoordToScreen fetch a game value once and cache it in
' shared fields.
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native


Partial Public Class SomeNativeCalls

    ''' <summary>
    ''' Any text that Integer.TryParse rejects gives iDefault, so "3.5", "" or Nothing all return
    ''' the default rather than throwing.
    ''' </summary>
    Public Shared Function stringToInt32(ByVal s As String, ByVal iDefault As Integer) As Integer
        Dim iConverted As Integer = 0

        If Integer.TryParse(s, iConverted) Then
            Return iConverted
        Else
            Return iDefault
        End If
    End Function
    ''' <summary>
    ''' Double.TryParse reads the text with the current culture, so whether "1,5" or "1.5" parses
    ''' depends on the machine's number settings.
    ''' </summary>
    Public Shared Function stringToDouble(ByVal s As String, ByVal dDefault As Double) As Double
        Dim dConverted As Double = 0

        If Double.TryParse(s, dConverted) Then
            Return dConverted
        Else
            Return dDefault
        End If
    End Function

    Public Function game_camera() As Camera
        ' The native fills the pointer only on the first call, and the result is kept in gameCam
        ' for every later call.
        If gameCam Is Nothing Then
            Dim p As New Pointer(GetType(Camera))
            Native.Function.Call("GET_GAME_CAM", p)
            gameCam = p
        End If

        ' If the native gave nothing usable, the scripting library's current camera is returned
        ' instead.
        If Not gameCam Is Nothing Then
            Return gameCam
        Else
            Return Game.CurrentCamera
        End If
    End Function

    ''' <summary>
    ''' The sound is stopped before it is pooled, so a reused ID is never still playing. The
    ''' Contains check keeps each ID in the pool at most once.
    ''' </summary>
    Public Shared Sub storeIdleSoundID(ByVal id As Integer)
        stopSound(id)
        If Not idleSoundIDList.Contains(id) Then
            idleSoundIDList.Add(id)
        End If

    End Sub
    Public Shared Function getSoundID()
        ' Pooled IDs are reused oldest first because index 0 is always taken, and a fresh ID is
        ' requested from the game only when the pool is empty.
        If idleSoundIDList.Count > 0 Then
            Dim iID As Integer = idleSoundIDList.Item(0)
            idleSoundIDList.RemoveAt(0)
            stopSound(iID)
            Return iID
        Else
            Return Native.Function.Call(Of Integer)("get_sound_id")
        End If


    End Function

    ''' <summary>
    ''' ID defaults to -1 when none is given; passing an ID from getSoundID lets the caller stop the
    ''' same sound later with stopSound.
    ''' </summary>
    Public Shared Sub playSound(ByVal SoundName As String, Optional ByVal ID As Integer = -1)
        Native.Function.Call("PLAY_SOUND", ID, SoundName)
    End Sub
    Public Shared Sub playSoundFromPos(ByVal SoundName As String, ByVal pos As Vector3, Optional ByVal ID As Integer = -1)
        Native.Function.Call("PLAY_SOUND_FROM_POSITION", ID, SoundName, pos.X, pos.Y, pos.Z)
    End Sub
    Public Shared Sub playSoundFromObject(ByVal SoundName As String, ByVal obj As [Object], Optional ByVal ID As Integer = -1)
        Native.Function.Call("PLAY_SOUND_FROM_OBJECT", ID, SoundName, obj)
    End Sub
    Public Shared Sub playSoundFromPed(ByVal SoundName As String, ByVal ped As Ped, Optional ByVal ID As Integer = -1)
        Native.Function.Call("PLAY_SOUND_FROM_PED", ID, SoundName, ped)
    End Sub
    Public Shared Sub playSoundFromVehicle(ByVal SoundName As String, ByVal veh As Vehicle, Optional ByVal ID As Integer = -1)

        Native.Function.Call("PLAY_SOUND_FROM_VEHICLE", ID, SoundName, veh)
    End Sub
    Public Shared Sub stopSound(ByVal ID As Integer)

        ''''stops Looped Sounds
        Native.Function.Call("STOP_SOUND", ID)
    End Sub
    Public Shared Sub stopPTFX(ByVal ID As Integer)
        Native.Function.Call("stop_ptfx", ID)
    End Sub
    ''' <summary>
    ''' Returns the game's effect handle, which the caller keeps for stopPTFX or updatePTFX.
    ''' </summary>
    Public Shared Function startPTFX(ByVal ptfx As String, ByVal pos As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F) As Integer
        Return Native.Function.Call(Of Integer)("START_PTFX", ptfx, pos.X, pos.Y, pos.Z, rot.X, rot.Y, rot.Z, size)
    End Function
    Public Shared Function startPTFXOnPed(ByVal ptfx As String, ByVal ped As Ped, ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F) As Integer
        Return Native.Function.Call(Of Integer)("START_PTFX_ON_PED", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Function
    Public Shared Function startPTFXOnPedBone(ByVal ptfx As String, ByVal ped As Ped, ByVal bone As GTA.Bone, ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F) As Integer
        ' The bone goes in as its integer value after the rotation and before the size, matching
        ' the argument order of this native.
        Return Native.Function.Call(Of Integer)("START_PTFX_ON_PED_BONE", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, CInt(bone), size)
    End Function
    Public Shared Function startPTFXOnObject(ByVal ptfx As String, ByVal obj As [Object], ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F) As Integer
        Return Native.Function.Call(Of Integer)("START_PTFX_ON_OBJ", ptfx, obj, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Function
    Public Shared Function startPTFXOnObjectBone(ByVal ptfx As String, ByVal obj As [Object], ByVal bone As GTA.Bone, ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F) As Integer
        Return Native.Function.Call(Of Integer)("START_PTFX_ON_OBJ_BONE", ptfx, obj, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, CInt(bone), size)
    End Function
    Public Shared Function startPTFXOnVehicle(ByVal ptfx As String, ByVal veh As Vehicle, ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F) As Integer
        Return Native.Function.Call(Of Integer)("START_PTFX_ON_VEH", ptfx, veh, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Function
    ''' <summary>
    ''' The trigger variants return no handle, so these effects cannot be stopped or moved later
    ''' through this class.
    ''' </summary>
    Public Shared Sub triggerPTFX(ByVal ptfx As String, ByVal pos As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F)
        Native.Function.Call("TRIGGER_PTFX", ptfx, pos.X, pos.Y, pos.Z, rot.X, rot.Y, rot.Z, size)
    End Sub
    Public Shared Sub triggerPTFXOnPed(ByVal ptfx As String, ByVal ped As Ped, ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F)
        Native.Function.Call("TRIGGER_PTFX_ON_PED", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Sub
    Public Shared Sub triggerPTFXOnPedBone(ByVal ptfx As String, ByVal ped As Ped, ByVal bone As GTA.Bone, ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F)
        Native.Function.Call("TRIGGER_PTFX_ON_PED_BONE", ptfx, ped, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, CInt(bone), size)
    End Sub
    Public Shared Sub triggerPTFXOnObject(ByVal ptfx As String, ByVal obj As [Object], ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F)
        Native.Function.Call("TRIGGER_PTFX_ON_OBJ", ptfx, obj, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Sub
    Public Shared Sub triggerPTFXOnVehicle(ByVal ptfx As String, ByVal veh As Vehicle, ByVal offset As Vector3, ByVal rot As Vector3, Optional ByVal size As Double = 1.0F)
        Native.Function.Call("TRIGGER_PTFX_ON_VEH", ptfx, veh, offset.X, offset.Y, offset.Z, rot.X, rot.Y, rot.Z, size)
    End Sub
    ''' <summary>
    ''' Takes a handle returned by one of the startPTFX functions and replaces its offset and
    ''' rotation.
    ''' </summary>
    Public Shared Sub updatePTFX(ByVal ID As Integer, ByVal newPos As Vector3, ByVal newRot As Vector3)
        Native.Function.Call("UPDATE_PTFX_OFFSETS", ID, newPos.X, newPos.Y, newPos.Z, newRot.X, newRot.Y, newRot.Z)
    End Sub
    Public Sub setAnimPercent(ByVal p As Ped, ByVal animSetName As String, ByVal animName As String, ByVal percent As Double)
        ' A Nothing ped means the local player's character, and the other ped animation helpers
        ' follow the same rule.
        If p Is Nothing Then p = Game.LocalPlayer.Character
        Native.Function.Call("SET_CHAR_ANIM_CURRENT_TIME", p, animSetName, animName, percent)
    End Sub
    Public Sub setAnimSpeed(ByVal p As Ped, ByVal animSetName As String, ByVal animName As String, ByVal speed As Double)
        If p Is Nothing Then p = Game.LocalPlayer.Character
        Native.Function.Call("SET_CHAR_ANIM_SPEED", p, animSetName, animName, speed)
    End Sub
    Public Sub setAllAnimsSpeed(ByVal p As Ped, ByVal speed As Double)
        If p Is Nothing Then p = Game.LocalPlayer.Character
        Native.Function.Call("SET_CHAR_ALL_ANIMS_SPEED", p, speed)
    End Sub
    Public Function securePlayAnim(ByVal p As Ped, ByVal animset As AnimationSet, ByVal animName As String, ByVal speed As Double, Optional ByVal animFlag As AnimationFlags = 0, Optional ByVal timeOut As Short = 500) As Boolean
        If p Is Nothing Then p = Game.LocalPlayer.Character
        p.Animation.Play(animset, animName, CSng(speed), animFlag)
        ' Each pass subtracts 10 from timeOut and waits 10 ms, so the default of 500 allows up to
        ' 50 polls, about half a second.
        Dim fWait As Double = 10.0

        While (timeOut > 0) AndAlso Not p.Animation.isPlaying(animset, animName)
            timeOut = CShort(timeOut - fWait)
            Game.WaitInCurrentScript(CInt(fWait))
        End While

        ' True only when the animation was seen playing before the budget ran out; the animation
        ' itself was still requested either way.
        Return timeOut > 0
    End Function
    Public Function isPlayingAnim(ByVal p As Ped, ByVal animSet As Object, ByVal animName As String, Optional ByVal timeToIgnore As Double = 2) As Boolean
        If p Is Nothing Then p = Game.LocalPlayer.Character
        Dim sAnimSetName As String
        ' animSet may be an AnimationSet or a String holding the set name; any other type makes
        ' the DirectCast throw.
        If animSet.GetType IsNot GetType(String) Then
            sAnimSetName = DirectCast(animSet, AnimationSet).Name
        Else
            sAnimSetName = DirectCast(animSet, String)
        End If

        Dim b As Boolean = Native.Function.Call(Of Boolean)("IS_CHAR_PLAYING_ANIM", p, sAnimSetName, animName)

        ' A playing animation still counts as false once its current time reaches timeToIgnore.
        ' With the default of 2, any reported time below 2 counts as playing.
        If b Then
            Dim f As New Pointer(GetType(Single))

            Native.Function.Call("GET_CHAR_ANIM_CURRENT_TIME", p, sAnimSetName, animName, f)
            b = f.Value < timeToIgnore
        End If

        Return b
    End Function
    Public Function securePlayObjAnim(ByVal o As [Object], ByVal animset As AnimationSet, ByVal animName As String, ByVal startSpeed As Double, ByVal speed As Double, ByVal bLoop As Boolean, Optional ByVal timeOut As Short = 500) As Boolean


        ' The animation starts at startSpeed. The requested speed is applied only after polling
        ' confirms the animation is running.
        Native.Function.Call("PLAY_OBJECT_ANIM", o, animName, animset.Name, startSpeed, bLoop, 1)
        Dim fWait As Double = 10.0

        ' Polls through isObjPlayingAnim, so an animation whose current time is already at or past
        ' timeToIgnore's default of 2 is treated as not started.
        While (timeOut > 0) AndAlso Not isObjPlayingAnim(o, animset, animName)
            timeOut = CShort(timeOut - fWait)
            Game.WaitInCurrentScript(CInt(fWait))
        End While

        If timeOut > 0 Then setObjAnimSpeed(o, animset, animName, speed)
        Return timeOut > 0
    End Function
    Public Sub setObjAnimSpeed(ByVal o As [Object], ByVal animSet As AnimationSet, ByVal animName As String, ByVal speed As Double)

        Native.Function.Call("SET_OBJECT_ANIM_SPEED", o, animName, animSet.Name, speed)
    End Sub
    Public Sub setObjAnimPercent(ByVal o As [Object], ByVal animSet As AnimationSet, ByVal animName As String, ByVal perc As Double)
        Native.Function.Call("SET_OBJECT_ANIM_CURRENT_TIME", o, animName, animSet.Name, perc)


    End Sub
    Public Function isObjPlayingAnim(ByVal o As [Object], ByVal animSet As AnimationSet, ByVal animName As String, Optional ByVal timeToIgnore As Double = 2) As Boolean

        ' An empty name returns False right away, without calling the game.
        If animName = "" Then Return False
        Dim b As Boolean = Native.Function.Call(Of Boolean)("IS_object_PLAYING_ANIM", o, animName, animSet.Name)

        If b Then
            b = getObjAnimCurrentTime(o, animSet, animName) < timeToIgnore
        End If

        Return b
    End Function
    Public Function getObjAnimCurrentTime(ByVal o As [Object], ByVal animSet As AnimationSet, ByVal animName As String) As Double
        ' The native writes the time into a Single pointer, which is widened to Double for the
        ' caller.
        Dim f As New Pointer(GetType(Single))

        Native.Function.Call("GET_OBJECT_ANIM_CURRENT_TIME", o, animName, animSet.Name, f)


        Return CDbl(f.Value)
    End Function

    Public Function loadAnimSet(ByVal sAnimSet As String, Optional ByVal iTimeout As Short = 1000) As Boolean
        Dim iSpentTime As Short = 0

        Native.Function.Call("request_anims", sAnimSet)

        ' Polls every 10 ms; the default budget of 1000 gives about 100 polls. The load state is
        ' not rechecked after the last wait, so the result only shows whether the loop stopped
        ' early.
        While (iSpentTime < iTimeout) AndAlso Not Native.Function.Call(Of Boolean)("HAVE_ANIMS_LOADED", sAnimSet)
            iSpentTime += 10
            Game.WaitInCurrentScript(10)
        End While

        Return iSpentTime < iTimeout
    End Function

    Public Shared Sub clearObject(ByVal s As String, Optional ByVal bjustDelete As Boolean = False)
        ' The name is converted to a Model, and every object of that model in the world is
        ' handled.
        For Each o As GTA.Object In World.GetAllObjects(CType(s, Model))
            Try
                If Not o Is Nothing Then
                    ' Each object is detached and released to the game first; then it is either
                    ' moved to a random point within 10 units of the world origin or deleted.
                    o.Detach()
                    o.NoLongerNeeded()
                    If Not bjustDelete Then
                        o.Position = Vector3.Zero.Around(10)
                    Else
                        o.Delete()
                    End If
                End If
            Catch
            End Try

        Next

    End Sub
    ''' <summary>
    ''' Gives a frame-time factor of 50 divided by FPS, capped at 2.5. For example, 25 FPS gives
    ''' 2.0, 100 FPS gives 0.5, and 10 FPS would give 5 but returns 2.5.
    ''' </summary>
    Public Function fpsCoef() As Double
        Return (Math.Min(50.0F / (Game.FPS), 2.5))
    End Function

    Public Sub drawCorona(ByVal pos As Vector3, ByVal diameter As Double, ByVal red As Short, ByVal green As Short, ByVal blue As Short)
        Native.Function.Call("draw_corona", pos.X, pos.Y, pos.Z, diameter, 0, 0, CInt(red), CInt(green), CInt(blue))


    End Sub

    Public Shared Sub drawCheckpoint(ByVal pos As Vector3, ByVal diameter As Double, ByVal red As Short, ByVal green As Short, ByVal blue As Short, ByVal alpha As Short)
        Native.Function.Call("DRAW_CHECKPOINT_WITH_ALPHA", pos.X, pos.Y, pos.Z, diameter, CInt(red), CInt(green), CInt(blue), CInt(alpha))


    End Sub

    Public Sub setCarCollision(ByVal car As Vehicle, ByVal bCollision As Boolean)
        Native.Function.Call("set_car_collision", car, bCollision)

    End Sub
    Public Sub setPedCollision(ByVal ped As Ped, ByVal bCollision As Boolean)
        Native.Function.Call("SET_CHAR_COLLISION", ped, bCollision)
    End Sub

    Public Function getWantedLevel() As Integer

        ' Thresholds are tested from the highest down, so the result is one more than the largest
        ' threshold exceeded. For example, a level of 3 fails the checks for 5, 4 and 3, passes
        ' the check for 2, and returns 3. This can take up to six native calls.
        If Native.Function.Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 5) Then
            Return 6
        ElseIf Native.Function.Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 4) Then
            Return 5
        ElseIf Native.Function.Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 3) Then
            Return 4
        ElseIf Native.Function.Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 2) Then
            Return 3
        ElseIf Native.Function.Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 1) Then
            Return 2
        ElseIf Native.Function.Call(Of Boolean)("IS_WANTED_LEVEL_GREATER", Game.LocalPlayer, 0) Then
            Return 1
        Else
            Return 0
        End If

    End Function

    Public Function CoordToScreen(ByVal posOn3D As Vector3) As Vector2
        Try
            ' The viewport ID is fetched once; clearing the flag keeps it cached in gameViewPortID
            ' for later calls.
            If bGetGameViewPortID Then
                bGetGameViewPortID = False
                Dim p As New Pointer(GetType(Integer))
                Native.Function.Call("GET_GAME_VIEWPORT_ID", p)
                gameViewPortID = CInt(p.Value)
            End If
            ' The shared X and Y pointer fields receive the projected coordinates and are reused
            ' on every call.
            Native.Function.Call("GET_VIEWPORT_POSITION_OF_COORD", posOn3D.X, posOn3D.Y, posOn3D.Z, gameViewPortID, X_3dTo2d_Pointer, Y_3dTo2d_Pointer)
            Return New Vector2(CSng(X_3dTo2d_Pointer.Value), CSng(Y_3dTo2d_Pointer.Value))
        Catch

        End Try

        ' Any exception ends here, so callers cannot tell a failure from a point that really
        ' projects to (0,0).
        Return New Vector2(0, 0)
    End Function

End Class
