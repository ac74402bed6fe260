' Shared helpers for script debugging, a simulated explosion, input reading, screen fades, angle
' conversion, object collision queries, model loading and seat lookup. Most members wrap a single
' native call. debugMsg keeps a log writer in shared fields between calls, so successive messages
' for one file name go to the same open writer. The input readers pass shared pointer fields to
' the native and then read their values. updateMouseWheel stores its result in mouseWheelState
' rather than returning it.
Imports System.IO
Imports GTA

Partial Public Class SomeNativeCalls

    ''' <summary>
    ''' Screen, console and file output are chosen independently, so any mix of the three is
    ''' possible. Lines stay in the StreamWriter's buffer until it is flushed or closed, and here it
    ''' is closed only when a different file name arrives.
    ''' </summary>
    Public Shared Sub debugMsg(ByVal sMsg As String, Optional ByVal iDisplayTime As Short = 5000, Optional ByVal bScreenMsg As Boolean = True, Optional ByVal bConsoleMsg As Boolean = True, Optional ByVal sLogFile As String = "")
        ' iDisplayTime is a Short, so no duration above 32767 can be passed.
        If bScreenMsg Then Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", sMsg, iDisplayTime, 1)
        If bConsoleMsg Then Game.Console.Print(sMsg)
        ' The writer is reopened only when the file name changes; the old one is closed first. A new
        ' StreamWriter overwrites that file.
        If sLogFile <> "" Then
            If sLogFile <> lastLogFile Then
                If tmpLogFile IsNot Nothing Then tmpLogFile.Close()
                tmpLogFile = New System.IO.StreamWriter(sLogFile)
                lastLogFile = sLogFile
            End If
            If tmpLogFile IsNot Nothing Then tmpLogFile.WriteLine(sMsg)
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens for a radius of zero or less. Otherwise it shows the effect, waits 200 ms
    ''' inside the call, plays the sound, and then damages vehicles and peds in that order.
    ''' </summary>
    Public Shared Sub AddFakeExplosion(ByVal pos As Vector3, ByVal radius As Double, Optional ByVal fxSizeMulti As Double = 1.0, Optional ByVal ptfx As String = "exp_fireball", Optional ByVal sound As String = "explosions_mids", Optional ByVal protectedPeds As List(Of Ped) = Nothing, Optional ByVal protectedPos As Vector3 = Nothing, Optional ByVal damageMulti As Double = 1.0, Optional ByVal bExplodeCars As Boolean = True)
        If radius > 0.0 Then
            Dim impact As Double
            Dim dir As Vector3

            If protectedPeds Is Nothing Then protectedPeds = New List(Of Ped)
            If protectedPos = Nothing Then protectedPos = Vector3.Zero

            'create ptfx at position
            If ptfx <> "" Then
                ' The effect scale grows with the radius: radius 10 and fxSizeMulti 1 give scale
                ' 1.0.
                triggerPTFX(ptfx, pos, Vector3.Zero, radius * 0.1 * fxSizeMulti)
                WaitEx(200)
            End If

            'create sound at sound position
            If sound <> "" Then playSoundFromPos(sound, pos, -1)

            'handle vehicles
            For Each thisVeh As Vehicle In World.GetVehicles(pos, radius * 2)
                ' Vehicles are fetched within twice the radius so that one whose centre is outside
                ' but whose point 2 units ahead or behind is inside still counts. Each vehicle has
                ' its own Try, so an error on one does not stop the rest.
                Try
                    If thisVeh IsNot Nothing AndAlso (thisVeh.Position.DistanceTo(pos) <= radius OrElse thisVeh.GetOffsetPosition(Vector3.RelativeFront * 2).DistanceTo(pos) <= radius OrElse thisVeh.GetOffsetPosition(Vector3.RelativeBack * 2).DistanceTo(pos) <= radius) Then
                        ' Example: radius 10, car 4 away gives impact 6. A car hit only by its
                        ' front or back point has a centre beyond the radius, so its impact is 0.
                        impact = radius - thisVeh.Position.DistanceTo(pos)
                        If impact < 0 Then impact = 0
                        ' The push points away from the blast towards a spot one unit above the
                        ' vehicle, giving it an upward tilt. The force scales with impact.
                        dir = Vector3.Normalize(thisVeh.Position + Vector3.WorldUp - pos)
                        thisVeh.ApplyForce(dir * impact, dir * 0.5)
                        ' Window indices 0 to 4 are smashed on every vehicle that is hit.
                        For i As Short = 0 To 4
                            Native.Function.Call("SMASH_CAR_WINDOW", thisVeh, CInt(i))
                        Next
                        ' With impact 6 and damageMulti 1 the two amounts are 300 and 600.
                        Native.Function.Call("damage_car", thisVeh, pos.X, pos.Y, pos.Z, 50 * impact, impact * 100 * damageMulti)
                        ' A vehicle explodes only when its health is under 200 and it is more than
                        ' 10 units from protectedPos, which is the origin when none is given.
                        If thisVeh.Health < 200 AndAlso thisVeh.Position.DistanceTo(protectedPos) > 10 Then thisVeh.Explode()
                    End If
                Catch
                End Try
            Next

            'handle peds
            For Each thisPed In World.GetPeds(pos, radius)
                Try
                    ' Peds are fetched within the radius itself, with no front/back widening.
                    ' Those in protectedPeds are skipped entirely.
                    If (thisPed IsNot Nothing) AndAlso (Not protectedPeds.Contains(thisPed)) Then
                        Dim damage As Integer
                        impact = radius - thisPed.Position.DistanceTo(pos)
                        ' Assigning the Double to an Integer rounds to even. For example, radius
                        ' 10 and a ped 3.5 away give impact 6.5 and damage 6.
                        damage = impact
                        ' A ped on foot is ragdolled for impact*1000 and pushed with a force of at
                        ' least 2.5. It then takes ten times the damage, so in the example it gets
                        ' 6500 and 60. A ped sitting in a vehicle is not pushed. It takes the
                        ' plain damage, or is killed outright when that damage reaches its health.
                        If Not thisPed.isSittingInVehicle Then
                            dir = Vector3.Normalize(thisPed.Position + Vector3.WorldUp - pos)
                            thisPed.PreventRagdoll = False
                            thisPed.ForceRagdoll(impact * 1000, True)
                            If impact < 2.5 Then
                                thisPed.ApplyForce(dir * 2.5, dir * 0.5)
                            Else
                                thisPed.ApplyForce(dir * impact, dir * 0.5)
                            End If
                            Native.Function.Call("DAMAGE_CHAR", thisPed, damage * 10, 2)
                        Else
                            If damage < thisPed.Health Then
                                Native.Function.Call("DAMAGE_CHAR", thisPed, damage, 2)
                            Else
                                thisPed.Die()
                            End If
                        End If
                    End If
                Catch
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the sign of the native value matters. Any negative value becomes scrollDown, any
    ''' positive value becomes scrollUp, and zero becomes none.
    ''' </summary>
    Public Sub updateMouseWheel()
        Native.Function.Call("GET_MOUSE_WHEEL", tmpMouseWheelPointer)
        If tmpMouseWheelPointer.Value < 0 Then
            mouseWheelState = TMouseWheelState.scrollDown
        ElseIf tmpMouseWheelPointer.Value > 0 Then
            mouseWheelState = TMouseWheelState.scrollUp
        Else
            mouseWheelState = TMouseWheelState.none
        End If
    End Sub

    ''' <summary>
    ''' When controller input is chosen and in use, the right stick scaled by 0.15 is returned.
    ''' Otherwise the raw mouse delta times the sensitivity fields is returned. On an exception the
    ''' result is left at whatever was set so far, starting from zero.
    ''' </summary>
    Public Shared Function getMouseMovementPixel(Optional ByVal bConsiderXBoxControl As Boolean = False) As Vector2
        Try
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
    ''' The fade itself takes 10 ms. The time argument only sets how long the script then waits.
    ''' </summary>
    Public Shared Sub fadeScreenToBlack(Optional ByVal time As Short = 500)
        Game.FadeScreenOut(10, True)
        SomeNativeCalls.WaitEx(time)
    End Sub

    Public Shared Sub fadeScreenBackToNormal(Optional ByVal time As Short = 500)
        Game.FadeScreenIn(10, True)
        SomeNativeCalls.WaitEx(time)
    End Sub

    Public Shared Function convertVec3DegreeToRadian(ByVal vec As Vector3) As Vector3
        vec.X = Helper.DegreeToRadian(vec.X)
        vec.Y = Helper.DegreeToRadian(vec.Y)
        vec.Z = Helper.DegreeToRadian(vec.Z)
        Return vec
    End Function

    Public Shared Function convertVec3RadianToDegree(ByVal vec As Vector3) As Vector3
        vec.X = Helper.RadianToDegree(vec.X)
        vec.Y = Helper.RadianToDegree(vec.Y)
        vec.Z = Helper.RadianToDegree(vec.Z)
        Return vec
    End Function

    Public Shared Sub object_setRecordCollisions(ByVal o As GTA.Object, ByVal bRecord As Boolean)
        Native.Function.Call("SET_OBJECT_RECORDS_COLLISIONS", o, bRecord)
    End Sub

    Public Shared Function object_hasCollided(ByVal o As GTA.Object) As Boolean
        Return Native.Function.Call(Of Boolean)("has_object_collided_with_anything", o)
    End Function

    ''' <summary>
    ''' Load a model for your mod, and return true if successfully loaded
    ''' </summary>
    ''' <param name="iModel">the model to load: ex = busid</param>
    ''' <returns>true on success or false on failure</returns>
    Public Shared Function requestModel(ByVal iModel As Integer, Optional ByVal timeOut As Short = 500) As Boolean
        ' Each attempt gets its own timeOut; a model that loaded in the last wait counts as loaded.
        For i As Short = 1 To 2
            ' The start time is taken again for each attempt, so both attempts get the full
            ' timeOut.
            Dim t0 As DateTime = Now
            Native.Function.Call("REQUEST_MODEL", iModel)
            Dim modelLoaded As Boolean = Native.Function.Call(Of Boolean)("HAS_MODEL_LOADED", iModel)
            ' Loading is polled every 10 ms until it succeeds or the timeout passes.
            While modelLoaded = False
                Game.WaitInCurrentScript(10)
                modelLoaded = Native.Function.Call(Of Boolean)("HAS_MODEL_LOADED", iModel)
                If modelLoaded = False AndAlso (Now.Subtract(t0).TotalMilliseconds > timeOut) Then
                    ' After the first timeout the model is requested a second time. A second
                    ' timeout returns False.
                    If i = 1 Then Exit While 'try again
                    Return False 'error loading the model
                End If
            End While
            If modelLoaded = True Then Return True
        Next
        Return True
    End Function

    ''' <summary>
    ''' Seats are checked in the order Driver, LeftRear, RightFront, RightRear. A ped in a vehicle
    ''' but found on none of these seats gives -1, and a ped on foot gives VehicleSeat.None.
    ''' </summary>
    Public Function getPedSeat(ByVal p As Ped) As VehicleSeat
        If p.CurrentVehicle IsNot Nothing Then
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = p Then Return VehicleSeat.Driver
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.LeftRear) = p Then Return VehicleSeat.LeftRear
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.RightFront) = p Then Return VehicleSeat.RightFront
            If p.CurrentVehicle.GetPedOnSeat(VehicleSeat.RightRear) = p Then Return VehicleSeat.RightRear
            Return -1
        Else
            Return VehicleSeat.None
        End If
    End Function


End Class
