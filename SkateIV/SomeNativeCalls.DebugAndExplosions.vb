' Helpers for a game script, built mostly on native calls. They draw a crosshair, set object
' physics and health, clean file names, copy embedded resources to disk, and send debug text to
' the screen, the console or a log file. The largest routine fakes an explosion: it plays effects,
' then pushes and damages nearby vehicles and peds. Others read mouse, wheel and controller input
' into shared pointer fields and state, fade the screen while blocking the calling thread, convert
' angles, and load models with a retry. Shared state includes aimTexture, the open log writer with
' its file name, and the mouse pointers.
Imports System.Runtime.InteropServices
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports GTA.Chase
Imports GTA.Forms
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class SomeNativeCalls

    Public Sub drawGameCrosshair(ByVal pos2D As Vector2, ByVal sizeMulti As Double, ByVal drawColor As Color)
        If aimTexture > 0 Then
            ' DRAW_SPRITE takes screen fractions, so pixel positions are divided by the
            ' resolution: at 1280x720, (640,360) becomes (0.5,0.5). The height is also scaled by
            ' screenCoef, while the base size is 0.015 times sizeMulti.
            Native.Function.Call("DRAW_SPRITE", aimTexture, pos2D.X / Game.Resolution.Width, pos2D.Y / Game.Resolution.Height, 0.015 * sizeMulti, 0.015 * screenCoef * sizeMulti, 0, CInt(drawColor.R), CInt(drawColor.G), CInt(drawColor.B), CInt(drawColor.A))
        Else
            'not loaded or error loading the textures -> use simple geometric form
            drawRectX(pos2D.X - 10 * sizeMulti, pos2D.Y, 8 * sizeMulti, 4 * sizeMulti, Color.Black)
            drawRectX(pos2D.X + 10 * sizeMulti, pos2D.Y, 8 * sizeMulti, 4 * sizeMulti, Color.Black)
            drawRectX(pos2D.X, pos2D.Y - 10 * sizeMulti, 4 * sizeMulti, 8 * sizeMulti, Color.Black)
            drawRectX(pos2D.X, pos2D.Y + 10 * sizeMulti, 4 * sizeMulti, 8 * sizeMulti, Color.Black)
            drawRectX(pos2D.X - 10 * sizeMulti, pos2D.Y, 7 * sizeMulti, 3 * sizeMulti, Color.White)
            drawRectX(pos2D.X + 10 * sizeMulti, pos2D.Y, 7 * sizeMulti, 3 * sizeMulti, Color.White)
            drawRectX(pos2D.X, pos2D.Y - 10 * sizeMulti, 3 * sizeMulti, 7 * sizeMulti, Color.White)
            drawRectX(pos2D.X, pos2D.Y + 10 * sizeMulti, 3 * sizeMulti, 7 * sizeMulti, Color.White)
        End If
    End Sub

    'call from thread
    Public Shared Sub setObjectHealth(ByVal o As GTA.Object, ByVal health As Single)
        Native.Function.Call("SET_OBJECT_HEALTH", o, health)
    End Sub

    Public Shared Sub setObjectMass(ByVal o As GTA.Object, ByVal mass As Double, Optional ByVal center As Vector3 = Nothing)
        ' When center is omitted, the Nothing default for a Vector3 gives a zero vector.
        Native.Function.Call("SET_OBJECT_PHYSICS_PARAMS", o, mass, -100.0, center.X, center.Y, center.Z, 0, 0, 0, 0, 0)
    End Sub

    Public Shared Function correctFileName(ByVal sname As String) As String
        ' Only removes characters that Windows forbids in file names, it never substitutes them:
        ' "a/b:c?.txt" becomes "abc.txt". A name made only of such characters ends up empty.
        correctFileName = sname
        correctFileName = correctFileName.Replace("/", "")
        correctFileName = correctFileName.Replace("\", "")
        correctFileName = correctFileName.Replace(":", "")
        correctFileName = correctFileName.Replace(">", "")
        correctFileName = correctFileName.Replace("<", "")
        correctFileName = correctFileName.Replace("*", "")
        correctFileName = correctFileName.Replace("|", "")
        correctFileName = correctFileName.Replace("?", "")
        correctFileName = correctFileName.Replace("""", "")
    End Function

    Public Shared Sub saveResourceToDisk(ByVal resourceName As String,
                                  ByVal fileName As String)
        ' An existing file is never overwritten, so OpenOrCreate here always creates a new file.
        ' Both streams are disposed by the Using block.
        If Not IO.File.Exists(fileName) Then
            Using FsTmp As New IO.FileStream(fileName, IO.FileMode.OpenOrCreate), rsTmp As IO.Stream = My.Resources.ResourceManager.GetStream(resourceName)
                rsTmp.CopyTo(FsTmp)
            End Using
        End If
    End Sub

    Public Shared Sub debugMsg(ByVal sMsg As String, _
                        Optional ByVal iDisplayTime As Short = 5000, _
                        Optional ByVal bScreenMsg As Boolean = True, _
                        Optional ByVal bConsoleMsg As Boolean = True, _
                        Optional ByVal sLogFile As String = "")
        If bScreenMsg Then
            ' The Short display time is widened to Integer for the native, so the longest possible
            ' time is 32767 ms.
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", sMsg, CInt(iDisplayTime), 1)
        End If
        If bConsoleMsg Then
            Game.Console.Print(sMsg)
        End If
        ' An empty sLogFile skips logging. The screen and console outputs are independent of it
        ' and of each other.
        If sLogFile <> "" Then
            ' One writer stays open across calls while the name repeats. A different name closes
            ' it and opens a new writer, which replaces that file's contents. Going back to an
            ' earlier name therefore starts that file over.
            If sLogFile <> lastLogFile Then
                If Not tmpLogFile Is Nothing Then tmpLogFile.Close()
                tmpLogFile = New IO.StreamWriter(sLogFile)
                lastLogFile = sLogFile
            End If
            If Not tmpLogFile Is Nothing Then
                tmpLogFile.WriteLine(sMsg)
            End If
        End If
    End Sub

    Public Shared Sub AddFakeExplosion(ByVal pos As Vector3,
                       ByVal radius As Double,
                       Optional ByVal fxSizeMulti As Double = 1,
                       Optional ByVal ptfx As String = "exp_fireball",
                       Optional ByVal sound As String = "explosions_mids",
                       Optional ByVal protectedPeds As List(Of Ped) = Nothing,
                       Optional ByVal protectedPos As Vector3 = Nothing,
                       Optional ByVal damageMulti As Double = 1,
                       Optional ByVal bExplodeCars As Boolean = True)
        ' A zero or negative radius returns before any effect, sound or damage.
        If radius <= 0 Then Exit Sub
        If protectedPeds Is Nothing Then
            protectedPeds = New List(Of Ped)
        End If
        ' Vehicles within 10 units of protectedPos are never exploded. With the default, that zone
        ' lies around the world origin.
        If protectedPos = Nothing Then protectedPos = Vector3.Zero
        Dim tmpdist As Double
        If ptfx <> "" Then
            ' Effect scale is radius*0.1*fxSizeMulti, so radius 10 gives scale 1. waitEx then
            ' blocks 200 ms before any sound or force.
            triggerPTFX(ptfx, pos, Vector3.Zero, radius * 0.1 * fxSizeMulti)
            waitEx(200)
        End If
        If sound <> "" Then
            playSoundFromPos(sound, pos, -1)
        End If

        'vehs distance
        For Each veh As Vehicle In World.GetVehicles(pos, radius * 2)
            ' Vehicles are fetched within twice the radius because the test below also accepts a
            ' point 2 units in front or behind the vehicle.
            Try
                'test if its in the radius
                If veh Is Nothing OrElse (veh.Position.DistanceTo(pos) > radius AndAlso
                    veh.GetOffsetPosition(Vector3.RelativeFront * 2).DistanceTo(pos) > radius AndAlso
                    veh.GetOffsetPosition(Vector3.RelativeBack * 2).DistanceTo(pos) > radius) Then Continue For
                ' tmpdist falls linearly with distance: radius 10 and a vehicle 4 away give 6 for
                ' both push and damage. A vehicle hit only by its front or back point gets 0.
                tmpdist = radius - veh.Position.DistanceTo(pos)
                If tmpdist < 0 Then tmpdist = 0

                ' Adding WorldUp tilts the push upward. Applying it at an offset of half the
                ' direction also gives the vehicle some spin.
                Dim direction As Vector3 = Vector3.Normalize(veh.Position + Vector3.WorldUp - pos)
                veh.ApplyForce(direction * tmpdist, direction * 0.5)

                'broken windows
                For i As Short = 0 To 4
                    ' Window indices 0 to 4 are smashed on every vehicle that is hit, whatever its
                    ' distance.
                    Native.Function.Call("SMASH_CAR_WINDOW", veh, CInt(i))
                Next

                ' Radius 10 and a vehicle 4 away give tmpdist 6, so 300 and 600*damageMulti. An
                ' end-point-only hit has tmpdist 0 and so deals no damage.
                Native.Function.Call("damage_car", veh, pos.X, pos.Y, pos.Z,
                            50 * tmpdist, tmpdist * 100 * damageMulti)

                ' A vehicle explodes only if the damage leaves its health below 200 and it is more
                ' than 10 units from protectedPos.
                If veh.Health < 200 AndAlso veh.Position.DistanceTo(protectedPos) > 10 Then
                    veh.Explode()
                End If
            Catch
            End Try
        Next
        'peds distance
        For Each P As Ped In World.GetPeds(pos, radius)
            Try
                ' Peds in protectedPeds are skipped entirely: no ragdoll, force or damage.
                If P Is Nothing OrElse protectedPeds.Contains(P) Then
                    Continue For
                End If
                tmpdist = radius - P.Position.DistanceTo(pos)
                ' CInt rounds to even, so 2.5 becomes 2 and 3.5 becomes 4.
                Dim intDist As Integer = CInt(tmpdist)
                If Not P.isSittingInVehicle() Then
                    Dim direction As Vector3 = Vector3.Normalize(P.Position + Vector3.WorldUp - pos)

                    P.PreventRagdoll = False
                    ' A ped on foot 4 units from a radius-10 blast ragdolls for 6000 ms and takes
                    ' 60 damage.
                    P.ForceRagdoll(CInt(tmpdist * 1000), True)

                    ' The push is never weaker than 2.5, so peds near the edge still get knocked
                    ' over.
                    If tmpdist < 2.5 Then
                        P.ApplyForce(direction * 2.5F, direction * 0.5F)
                    Else
                        P.ApplyForce(direction * tmpdist, direction * 0.5F)
                    End If
                    Native.Function.Call("DAMAGE_CHAR", P, intDist * 10, 2)
                Else
                    ' A ped in a vehicle takes only intDist damage. If that would reach their
                    ' health, they are killed outright instead.
                    If intDist < P.Health Then
                        Native.Function.Call("DAMAGE_CHAR", P, intDist, 2)
                    Else
                        'highly unlikely
                        P.Die()
                    End If
                End If
            Catch
            End Try
        Next
    End Sub

    Public Sub updateMouseWheel()
        ' Reads into the shared pointer. The state keeps the result of the latest call until the
        ' next one, so this is meant to run every frame.
        Native.Function.Call("GET_MOUSE_WHEEL", tmpMouseWheelPointer)
        If tmpMouseWheelPointer.Value < 0 Then
            mouseWheelState = TMouseWheelState.scrollDown
        ElseIf tmpMouseWheelPointer.Value > 0 Then
            mouseWheelState = TMouseWheelState.scrollUp
        Else
            mouseWheelState = TMouseWheelState.none
        End If
    End Sub

    Public Overloads Shared Function getMouseMovementPixel(Optional bConsiderXBoxControl As Boolean = False) As Vector2
        Try
            'its alright because we read mouse pos only when camera control is "unchanged"
            getMouseMovementPixel = Nothing
            ' A controller in use overrides the mouse only when bConsiderXBoxControl is True.
            ' Stick values are scaled by 0.15, while mouse deltas use the sensitivity fields.
            If bConsiderXBoxControl AndAlso myXBoxControl.usingController() Then
                myXBoxControl.UpdateAnalogueSticksData(0)
                getMouseMovementPixel.X = myXBoxControl.rightStick.X * 0.15
                getMouseMovementPixel.Y = myXBoxControl.rightStick.Y * 0.15
            Else
                Native.Function.Call("GET_MOUSE_INPUT", tmpMouseXPointer, tmpMouseYPointer)
                getMouseMovementPixel.X = tmpMouseXPointer.Value * mouse_X_Sensib
                getMouseMovementPixel.Y = tmpMouseYPointer.Value * mouse_Y_Sensib
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' blocking function -> call from script thread only !
    ''' </summary>
    ''' <param name="time">complete wait time</param>
    Public Shared Sub fadeScreenToBlack(Optional ByVal time As Short = 500)
        ' The fade itself lasts 10 ms. The full time is then spent in waitEx, which is what blocks
        ' the caller.
        Game.FadeScreenOut(10, True)
        waitEx(time)
    End Sub

    ''' <summary>
    ''' blocking function -> call from script thread only !
    ''' </summary>
    ''' <param name="time">complete wait time</param>
    Public Shared Sub fadeScreenBackToNormal(Optional ByVal time As Short = 500)
        Game.FadeScreenIn(10, True)
        waitEx(time)
    End Sub

    ''' <summary>
    ''' just due to incompetence of the homeboys @Rockstar
    ''' </summary>
    ''' <param name="vec">Vector3 in Degree (as shown ingame with vehicles or objects)</param>
    ''' <returns>Vector3 in Radian</returns>
    Public Shared Function convertVec3DegreeToRadian(ByVal vec As Vector3) As Vector3
        ' Each component goes through the helper, and the changed copy is returned.
        vec.X = Helper.DegreeToRadian(vec.X)
        vec.Y = Helper.DegreeToRadian(vec.Y)
        vec.Z = Helper.DegreeToRadian(vec.Z)
        Return vec
    End Function

    ''' <summary>
    ''' just due to incompetence of the homeboys @Rockstar
    ''' </summary>
    ''' <param name="vec">Vector3 in Radian</param>
    ''' <returns>Vector3 in Degree (as shown ingame with vehicles or objects)</returns>
    Public Shared Function convertVec3RadianToDegree(ByVal vec As Vector3) As Vector3
        vec.X = Helper.RadianToDegree(vec.X)
        vec.Y = Helper.RadianToDegree(vec.Y)
        vec.Z = Helper.RadianToDegree(vec.Z)
        Return vec
    End Function

    Public Shared Sub object_setRecordCollisions(ByVal o As GTA.Object,
                        ByVal bRecord As Boolean)
        ' Switches native collision recording for this object, which object_hasCollided then
        ' queries.
        Native.Function.Call("SET_OBJECT_RECORDS_COLLISIONS", o, bRecord)
    End Sub

    Public Shared Function object_hasCollided(ByVal o As GTA.Object) As Boolean
        Return Native.Function.Call(Of Boolean)("has_object_collided_with_anything", o)
    End Function

    Public Shared Function requestModel(ByVal iModel As Integer, _
                                Optional timeOut As Short = 500) As Boolean
        ' startTime is set for each attempt, so each gets its own timeOut budget; a model that loaded
        ' during the last poll is not reported as a failure.
        For i As Short = 1 To 2
            Dim startTime As DateTime = Now
            Native.Function.Call("REQUEST_MODEL", iModel)
            requestModel = Native.Function.Call(Of Boolean)("HAS_MODEL_LOADED", iModel)
            Do Until requestModel
                Game.WaitInCurrentScript(10)
                requestModel = Native.Function.Call(Of Boolean)("HAS_MODEL_LOADED", iModel)
                ' Each attempt polls every 10 ms. With timeOut 500, the first failure retries
                ' once, so the wait can reach about a second before False is returned.
                If Not requestModel AndAlso Now.Subtract(startTime).TotalMilliseconds > timeOut Then
                    'second attempt?
                    If i = 1 Then
                        Exit Do
                    Else
                        'maybe after another attempt faster? return with error
                        Return False
                    End If
                End If
            Loop
            If requestModel Then Exit For
        Next
        ' Reached only after a loop exit with the model loaded.
        Return True
    End Function

    ''' <summary>
    ''' can't find a way in the natives (reimplement)
    ''' only works for the native driver
    ''' </summary>
    Public Function getPedSeat(ByVal p As Ped) As VehicleSeat
        If Not p.CurrentVehicle Is Nothing Then
            ' Seats are tested as Driver, LeftRear, RightFront, then RightRear. A ped in a vehicle
            ' who matches none of them is reported as Driver. A ped on foot gets None.
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = p Then Return VehicleSeat.Driver
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.LeftRear) = p Then Return VehicleSeat.LeftRear
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.RightFront) = p Then Return VehicleSeat.RightFront
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.RightRear) = p Then Return VehicleSeat.RightRear
            Return VehicleSeat.Driver
        Else
            Return VehicleSeat.None
        End If
    End Function

End Class
