' Handles crowd reactions, reuse of game entities, aiming helpers and encryption of settings
' strings. scarePeds and scarePedsAux each run at most once per second and keep a list of peds
' they have already tasked. Peds that are not cops are made to drive off or run, and cops in range
' can raise the player's wanted level. createObject, hideObject and createVehicle share the idle
' and protected lists: hidden items wait in an idle list, and a create call reuses a matching idle
' item first, then an unprotected world entity of the same model, and spawns a new one only after
' both fail. Encrypt and Decrypt derive the same key from the same stored settings values, so each
' can read what the other writes.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Reflection

Partial Public Class SomeNativeCalls

    ''' <summary>
    ''' Tasks living, non-mission peds within round of pos, skipping the player and any ped in
    ''' excludePeds; cops in range can raise the wanted level instead.
    ''' </summary>
    Public Sub scarePeds(ByVal pos As Vector3, ByVal round As Double, ByVal increaseWanted As Short, Optional ByVal excludePeds As List(Of Ped) = Nothing)
        ' A call within 1000 ms of the last accepted call returns at once; the timestamp is only
        ' updated by calls that get past this check.
        If Now.Subtract(timeWaitScarePedsAgain).TotalMilliseconds < 1000 Then Exit Sub
        timeWaitScarePedsAgain = Now()
        Dim p As Ped
        ' Any exception ends the pass silently, and peds tasked before it keep their new tasks.
        Try
            ' Drops the oldest entries until at most 25 remain; peds added below can push the
            ' count past 25 until the next call trims it.
            While scaredPedsList.Count > 25

                scaredPedsList.RemoveAt(0)
            End While
            For Each p In World.GetPeds(pos, round)
                If Not p Is Nothing AndAlso p.Health > 0 AndAlso p <> Game.LocalPlayer.Character AndAlso Not p.isRequiredForMission Then
                    If Not excludePeds Is Nothing AndAlso excludePeds.Contains(p) Then Continue For
                    ' Cops never get tasks here; each living cop in range repeats the wanted-level
                    ' calls, so three cops with increaseWanted 1 run the pair three times.
                    If Not p.PedType = PedType.Cop Then
                        ' Only the driver gets a driving task; a passenger falls into the Else
                        ' branch and is skipped there, because its CurrentVehicle is not Nothing.
                        If Not p.CurrentVehicle Is Nothing AndAlso p.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = p Then
                            ' A ped still in the list is not tasked again, so repeated calls don't
                            ' restart its task every second.
                            If Not scaredPedsList.Contains(p) Then
                                scaredPedsList.Add(p)
                                p.Task.AlwaysKeepTask = False
                                p.Task.AlwaysKeepTask = True
                                ' The driver cruises its current vehicle at speed 80.
                                p.Task.CruiseWithVehicle(p.CurrentVehicle, 80, False)
                            End If
                        Else
                            If p.CurrentVehicle Is Nothing Then
                                If Not scaredPedsList.Contains(p) Then
                                    scaredPedsList.Add(p)
                                    p.Task.AlwaysKeepTask = False
                                    p.Task.AlwaysKeepTask = True
                                    ' The run target is a random point near the player's position,
                                    ' within 100 units, not a point away from pos.
                                    p.Task.RunTo(Game.LocalPlayer.Character.Position.Around(100))
                                    [Function].Call("HIGH_FALL_SCREAM", p)
                                End If
                            End If
                        End If
                    ElseIf increaseWanted > 0 Then
                        [Function].Call("ALTER_WANTED_LEVEL_NO_DROP", Game.LocalPlayer, increaseWanted)
                        [Function].Call("APPLY_WANTED_LEVEL_CHANGE_NOW", Game.LocalPlayer)
                    End If

                End If
            Next
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Works like scarePeds but with its own timer and list, no exclusion list, and the extra
    ''' exclusion of the ped passed last; walking peds flee from that ped.
    ''' </summary>
    Public Sub scarePedsAux(ByVal pos As Vector3, ByVal round As Double, ByVal increaseWanted As Short, ByVal attacker As Ped)
        If Now.Subtract(timeWaitScarePedsAuxAgain).TotalMilliseconds < 1000 Then Exit Sub
        timeWaitScarePedsAuxAgain = Now()
        Dim p As Ped
        Try
            While scaredPedsAuxList.Count > 25

                scaredPedsAuxList.RemoveAt(0)
            End While
            For Each p In World.GetPeds(pos, round)
                ' Besides the player, the ped passed as the last argument is never tasked, so it
                ' does not flee from itself.
                If Not p Is Nothing AndAlso p.Health > 0 AndAlso p <> Game.LocalPlayer.Character AndAlso p <> attacker AndAlso Not p.isRequiredForMission Then
                    Try
                        ' Peds with a controlling player are skipped; if this check throws, the
                        ' error is ignored and the ped is still processed.
                        If Not p.GetControllingPlayer Is Nothing Then Continue For
                    Catch : End Try

                    If Not p.PedType = PedType.Cop Then
                        If Not p.CurrentVehicle Is Nothing AndAlso p.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = p Then
                            If Not scaredPedsAuxList.Contains(p) Then
                                scaredPedsAuxList.Add(p)
                                ' Unlike scarePeds, AlwaysKeepTask is left untouched here.
                                p.Task.CruiseWithVehicle(p.CurrentVehicle, 80, False)
                            End If
                        Else
                            If p.CurrentVehicle Is Nothing Then
                                If Not scaredPedsAuxList.Contains(p) Then
                                    scaredPedsAuxList.Add(p)
                                    ' Walking peds flee from the ped passed last; passengers in
                                    ' vehicles are left alone, as in scarePeds.
                                    p.Task.FleeFromChar(attacker)
                                End If
                            End If
                        End If
                    ElseIf increaseWanted > 0 Then
                        [Function].Call("ALTER_WANTED_LEVEL_NO_DROP", Game.LocalPlayer, increaseWanted)
                        [Function].Call("APPLY_WANTED_LEVEL_CHANGE_NOW", Game.LocalPlayer)
                    End If
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Keeps X and Y of pos and takes Z from the native ground query, which writes into the shared
    ''' groundPointer.
    ''' </summary>
    Public Shared Function getGroundPos(pos As Vector3, Optional bThrowException As Boolean = False) As Vector3
        Try
            [Function].Call("GET_GROUND_Z_FOR_3D_COORD", pos.X, pos.Y, pos.Z, groundPointer)
            ' groundPointer is shared, so its value is read right after the native call fills it.
            Return New Vector3(pos.X, pos.Y, CType(groundPointer.Value, Single))
        Catch e As Exception
            ' On failure the result is the input position unchanged; with bThrowException the
            ' error is rethrown with its message wrapped instead.
            getGroundPos = pos
            If bThrowException Then Throw New Exception("Error detecting ground pos: " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Headings above 180 are first moved into the signed range, then the gap is wrapped to stay
    ''' within ±180. Example: 170 and 190 become 170 and -170, the raw gap is 340, 360 - 340 = 20,
    ''' and the sign flip returns -20.
    ''' </summary>
    Public Shared Function headingDiff(ByVal heading_1 As Double, ByVal heading_2 As Double) As Double
        If heading_1 > 180 Then heading_1 -= 360
        If heading_2 > 180 Then heading_2 -= 360

        Dim final As Double = heading_1 - heading_2

        ' Example: 190 and 170 become -170 and 170, the raw gap is -340, and 360 + (-340) returns
        ' 20.
        If final < -180 Then
            final = 360 + final
        ElseIf final > 180 Then
            final = 360 - final
            If final > 0 Then
                final = final * -1
            End If
        End If

        Return final
    End Function

    Public Function getScriptName() As String
        Return scriptName
    End Function

    ''' <summary>
    ''' Builds the settings path from the assembly name and stores both in shared fields, so it must
    ''' run before anything reads scriptName or sMainIniFile.
    ''' </summary>
    Public Shared Sub getMainIniFile()
        scriptName = IO.Path.GetFileName(Assembly.GetExecutingAssembly().GetName.Name)
        Dim sIni = scriptName
        ' Drops the last four characters and appends .ini, so a name such as "Menu.net" gives
        ' "Menu.ini"; a name shorter than four characters makes Substring throw.
        sIni = sIni.Substring(0, sIni.Length - 4) & ".ini"
        ' The path is relative to the process's current directory.
        sMainIniFile = ".\Scripts\" & sIni
    End Sub

    Public Function getWidthCoef() As Double
        Return width_Coef
    End Function

    Public Function getHeightCoef() As Double
        Return height_Coef
    End Function

    ''' <summary>
    ''' obj is typed Object, so NoLongerNeeded is bound late and works on any entity type that has
    ''' it; errors are swallowed, and the caller's variable is cleared in every case.
    ''' </summary>
    Public Sub NoLongerNeededSafely(ByRef obj As Object)
        Try

            obj.NoLongerNeeded()
        Catch e As System.Exception
        End Try
        obj = Nothing
    End Sub

    Public Function Encrypt(ByVal plainText As String) As String
        ' The password and salt parts load together on first use. The default offered is the
        ' current date and time digits joined into one number and multiplied, by 2 for the
        ' password and 3 for the salt, so a fresh setup gets a time-based value.
        If enPasW = "" Then
            enPasW = mainSettings.settingsGetString("enPasW", "general", (DateAndTime.Now.Month & DateAndTime.Now.Year & DateAndTime.Now.Day & DateAndTime.Now.Hour & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond) * 2, True)
            enSalW = mainSettings.settingsGetString("enSalW", "general", (DateAndTime.Now.Day & DateAndTime.Now.Month & DateAndTime.Now.Hour & DateAndTime.Now.Year & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond) * 3, True)
        End If
        Try
            ' The stored setting is appended to a fixed prefix; Decrypt must build the same string
            ' or it cannot decrypt.
            Dim passPhrase As String = "PASSPHRASE_PLACEHOLDER" & enPasW
            Dim saltValue As String = "SALT_PLACEHOLDER" & enSalW
            Dim hashAlgorithm As String = "SHA1"
            Dim passwordIterations As Integer = 2
            Dim initVector As String = "@1B2c3D4e5F6g7H8"
            Dim keySize As Integer = 256
            Dim initVectorBytes As Byte()
            ' The 16 ASCII characters give the 16-byte IV that the default 128-bit block size
            ' needs.
            initVectorBytes = System.Text.Encoding.ASCII.GetBytes(initVector)
            Dim saltValueBytes As Byte()
            saltValueBytes = System.Text.Encoding.ASCII.GetBytes(saltValue)
            Dim plainTextBytes As Byte()
            plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText)
            ' SHA1 with 2 iterations derives 256 / 8 = 32 key bytes for 256-bit Rijndael.
            Dim password As New System.Security.Cryptography.PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
            Dim keyBytes As Byte()
            keyBytes = password.GetBytes(keySize \ 8)
            Dim encryptor As New System.Security.Cryptography.RijndaelManaged
            encryptor.Mode = System.Security.Cryptography.CipherMode.CBC
            Dim encryptor1 As System.Security.Cryptography.ICryptoTransform
            encryptor1 = encryptor.CreateEncryptor(keyBytes, initVectorBytes)
            Dim memoryStream As New System.IO.MemoryStream()
            Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, encryptor1, System.Security.Cryptography.CryptoStreamMode.Write)
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
            ' Writes the padded last block; without it the output would lack its final block and
            ' Decrypt would fail.
            cryptoStream.FlushFinalBlock()
            Dim cipherTextBytes As Byte()
            cipherTextBytes = memoryStream.ToArray()
            memoryStream.Close()
            cryptoStream.Close()
            Dim cipherText As String
            ' Base64 turns the cipher bytes into text that can be stored in the settings file.
            cipherText = Convert.ToBase64String(cipherTextBytes)
            Return cipherText
        Catch
            ' Failure returns an empty string.
            Game.Console.Print("Error encrypting data")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Encrypt step by step; any change to passphrase, salt, iterations, key size, IV or
    ''' mode must be made in both methods.
    ''' </summary>
    Public Function Decrypt(ByVal cipherText As String) As String
        If enPasW = "" Then
            enPasW = mainSettings.settingsGetString("enPasW", "general", (DateAndTime.Now.Month & DateAndTime.Now.Year & DateAndTime.Now.Day & DateAndTime.Now.Hour & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond) * 2, True)
            enSalW = mainSettings.settingsGetString("enSalW", "general", (DateAndTime.Now.Day & DateAndTime.Now.Month & DateAndTime.Now.Hour & DateAndTime.Now.Year & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond) * 3, True)
        End If
        Try
            Dim passPhrase As String = "PASSPHRASE_PLACEHOLDER" & enPasW
            Dim saltValue As String = "SALT_PLACEHOLDER" & enSalW
            Dim hashAlgorithm As String = "SHA1"
            Dim passwordIterations As Integer = 2
            Dim initVector As String = "@1B2c3D4e5F6g7H8"
            Dim keySize As Integer = 256
            Dim initVectorBytes As Byte()
            initVectorBytes = System.Text.Encoding.ASCII.GetBytes(initVector)
            Dim saltValueBytes As Byte()
            saltValueBytes = System.Text.Encoding.ASCII.GetBytes(saltValue)
            Dim cipherTextBytes As Byte()
            ' Input that isn't valid Base64 throws here and ends in the Catch branch.
            cipherTextBytes = System.Convert.FromBase64String(cipherText)
            Dim password As New System.Security.Cryptography.PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
            Dim keyBytes As Byte()
            keyBytes = password.GetBytes(keySize \ 8)
            Dim decryptor As New System.Security.Cryptography.RijndaelManaged
            decryptor.Mode = System.Security.Cryptography.CipherMode.CBC
            Dim decryptor1 As System.Security.Cryptography.ICryptoTransform
            decryptor1 = decryptor.CreateDecryptor(keyBytes, initVectorBytes)
            Dim memoryStream As New System.IO.MemoryStream(cipherTextBytes)
            Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, decryptor1, System.Security.Cryptography.CryptoStreamMode.Read)
            Dim plainTextBytes As Byte()
            ' The buffer is as long as the cipher text, which is enough because padded plain text
            ' is never longer than its cipher text.
            ReDim plainTextBytes(cipherTextBytes.Length - 1)
            Dim decryptedByteCount As Integer
            decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)
            memoryStream.Close()
            cryptoStream.Close()
            Dim plainText As String
            ' Only the bytes actually decrypted are decoded, so the unused tail of the buffer is
            ' ignored.
            plainText = System.Text.Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
            Return plainText
        Catch
            Game.Console.Print("Error decrypting data")
            ' Failure returns "0", not the empty string Encrypt uses, so callers that parse a
            ' number get zero.
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Only acts when obj is Nothing; a set obj is returned untouched.
    ''' </summary>
    Public Shared Function createObject(ByRef obj As GTA.Object, ByVal sModel As String, ByVal pos As Vector3) As Object
        If obj Is Nothing Then
            If pos = Vector3.Zero Then
                ' With no position given, the spawn point is 25 units back along the camera's view
                ' direction, dropped to the closest ground and lifted 1 unit.
                pos = World.GetGroundPosition(Game.CurrentCamera.Position - Game.CurrentCamera.Direction * 25, GroundType.Closest) + Vector3.WorldUp
            End If
            Dim mObj As New Model(sModel)
            requestModel(mObj.Hash, 500)
            'New try to reuse object
            For Each o As GTA.Object In idleObjects
                ' Exit For follows the Remove at once, so the enumerator never moves on after the
                ' list has changed.
                Try
                    If Not o Is Nothing AndAlso o.Model.Hash = mObj.Hash Then
                        idleObjects.Remove(o)
                        obj = o
                        Exit For
                    End If
                Catch : End Try
            Next
            'If not, retry with a disposed object "unprotecting" it
            Try
                If obj Is Nothing Then
                    ' World objects of the same model that are not protected count as free; the
                    ' one taken is protected further down.
                    For Each o As GTA.Object In World.GetAllObjects(mObj)
                        Try
                            If Not o Is Nothing AndAlso Not protectedObjects.Contains(o) Then
                                obj = o
                                Exit For
                            End If
                        Catch
                        End Try
                    Next
                End If
            Catch
            End Try
            'Finally if all failed, create one new object...
            If obj Is Nothing Then
                ' Only a new object is placed at pos; a reused one stays where it was.
                obj = World.CreateObject(mObj, pos)
            End If
            If Not obj Is Nothing Then

                ' These settings apply to reused and new objects alike: collision is requested at
                ' the object's own spot, it joins the player's room, and it is shown, unfrozen and
                ' solid.
                [Function].Call("REQUEST_COLLISION_AT_POSN", obj.Position.X, obj.Position.Y, obj.Position.Z)
                obj.CurrentRoom = Game.LocalPlayer.Character.CurrentRoom
                obj.Visible = True
                obj.FreezePosition = False
                obj.Collision = True

                If Not protectedObjects.Contains(obj) Then protectedObjects.Add(obj)
            End If
            ' The model is released after every attempt, even if no object was obtained.
            [Function].Call("MARK_MODEL_AS_NO_LONGER_NEEDED", mObj.Hash)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' With bNoLongerNeeded the object leaves the protected list, is moved near the world origin,
    ''' is released, and the caller's variable is cleared. Otherwise it stays protected and joins
    ''' idleObjects, where only createObject's idle search will find it.
    ''' </summary>
    Public Shared Sub hideObject(ByRef o As GTA.Object, ByVal bNoLongerNeeded As Boolean, Optional ByVal bVisible As Boolean = False, Optional ByVal bDetach As Boolean = True, Optional ByVal bCollision As Boolean = False, Optional ByVal bFreezePosition As Boolean = True)
        'La idea es reusar un  maximo de objetos para evitar que el script analice demasiados objetos
        Try
            o.Visible = bVisible
            o.Collision = bCollision
            o.FreezePosition = bFreezePosition
            If bDetach Then o.Detach()
            If bNoLongerNeeded Then 'Deleted forever from the GTA pool
                If protectedObjects.Contains(o) Then protectedObjects.Remove(o)
                ' The object ends up at a random point within 10 units of the origin.
                o.Position = Vector3.Zero.Around(10)
                o.NoLongerNeeded()
                o = Nothing
            Else
                If Not idleObjects.Contains(o) Then idleObjects.Add(o)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Only a new vehicle is placed at pos, made visible and unfrozen. Vehicles from the idle list or
    ''' the world scan come back as they are; a new one and one taken by the world scan are
    ''' protected. With bReuse False a new vehicle is always created.
    ''' </summary>
    Public Shared Function createVehicle(ByRef veh As GTA.Vehicle, ByVal sModel As String, ByVal pos As Vector3, ByVal bReuse As Boolean) As GTA.Vehicle
        ' A vehicle already set is returned as it is.
        If veh Is Nothing Then
            Dim mVeh As New Model(sModel)
            'New try to reuse object
            If bReuse AndAlso veh Is Nothing Then
                ' A matching idle vehicle is taken without a protectedCars check; Exit For right
                ' after the Remove keeps the loop from moving on over the changed list.
                For Each v In idleCars
                    If Not v Is Nothing AndAlso v.Model.Hash = mVeh.Hash Then
                        veh = v
                        idleCars.Remove(v)
                        Exit For
                    End If
                Next
                'If not, retry with a disposed object "unprotecting" it
                If veh Is Nothing Then
                    ' The world search matches by model name; the vehicle it takes is protected at
                    ' once, so later calls won't take it again.
                    For Each v In World.GetAllVehicles(sModel)
                        Try
                            If Not v Is Nothing AndAlso Not protectedCars.Contains(v) Then
                                veh = v
                                protectedCars.Add(v)
                                Exit For
                            End If
                        Catch
                        End Try
                    Next
                End If
            End If
            'Finally if all failed, create one new vehicle...

            If veh Is Nothing Then
                ' The model is only requested when a vehicle has to be spawned.
                requestModel(mVeh.Hash, 500)
                veh = World.CreateVehicle(sModel, pos)
                If Not veh Is Nothing Then

                    [Function].Call("REQUEST_COLLISION_AT_POSN", veh.Position.X, veh.Position.Y, veh.Position.Z)
                    veh.CurrentRoom = Game.LocalPlayer.Character.CurrentRoom
                    veh.Visible = True
                    veh.FreezePosition = False
                    If Not protectedCars.Contains(veh) Then protectedCars.Add(veh)
                End If
                [Function].Call("MARK_MODEL_AS_NO_LONGER_NEEDED", mVeh.Hash)
            End If

        End If
        Return veh
    End Function

    ''' <summary>
    ''' Builds an aim ray from the camera, with its X rotation shifted by xRotOffset. For each ped,
    ''' the ray point at the distance of the ped's head is compared with the ped's position, and the
    ''' ped counts if that gap is below diameter.
    ''' </summary>
    Public Shared Function getTargetedPed(ByVal pedList As List(Of Ped), ByVal diameter As Double, ByVal bCloser As Boolean, ByVal xRotOffset As Double, Optional minDist As Double = 1) As Object
        Dim retPed As Ped = Nothing
        ' Gaps of 1000 or more can never win when bCloser is set.
        Dim dist As Double = 1000
        Dim cam As Camera = Game.CurrentCamera
        Dim camVector As Vector3 = Game.CurrentCamera.Rotation
        camVector.X += xRotOffset
        camVector = Helper.RotationToDirection(camVector)

        If Not pedList Is Nothing Then
            For Each p In pedList
                Try
                    ' Health of 0 still passes this check.
                    If Not p Is Nothing AndAlso p.Health >= 0 Then
                        Dim wVector As Vector3 = p.GetBonePosition(Bone.Head)
                        Dim actualDistance As Double = wVector.DistanceTo(cam.Position)
                        ' Peds nearer than minDist to the camera are skipped, such as one right at
                        ' the lens.
                        If actualDistance < minDist Then Continue For
                        Dim v As Vector3 = cam.Position + camVector * actualDistance
                        ' Example: a head 20 units away puts the ray point 20 units out; a ped 1.5
                        ' from that point passes a diameter of 2.
                        Dim dDistance As Double = v.DistanceTo(p.Position)

                        If dDistance < diameter Then
                            ' Without bCloser the first match in list order is returned; with it,
                            ' the ped with the smallest gap wins.
                            If Not bCloser Then
                                retPed = p
                                Exit For
                            Else
                                If dDistance < dist Then
                                    dist = dDistance
                                    retPed = p
                                End If
                            End If
                        End If
                    End If
                Catch
                End Try
            Next
        End If
        ' Returns Nothing when no ped matches; the result is typed Object, so callers must cast
        ' it.
        Return retPed
    End Function

    ''' <summary>
    ''' Same ray test as getTargetedPed, but the vehicle's position is used for both the distance
    ''' and the gap, and there is no health check.
    ''' </summary>
    Public Shared Function getTargetedVehicle(ByVal vehList As List(Of Vehicle), ByVal diameter As Double, ByVal bCloser As Boolean, ByVal xRotOffset As Double, Optional minDist As Double = 1) As Object
        Dim retVehicle As Vehicle = Nothing
        Dim dist As Double = 1000
        Dim cam As Camera = Game.CurrentCamera
        Dim camVector As Vector3 = Game.CurrentCamera.Rotation
        camVector.X += xRotOffset
        camVector = Helper.RotationToDirection(camVector)

        If Not vehList Is Nothing Then
            For Each v In vehList
                Try
                    If Not v Is Nothing Then
                        Dim wVector As Vector3 = v.Position
                        Dim actualDistance As Double = wVector.DistanceTo(cam.Position)
                        If actualDistance < minDist Then Continue For
                        Dim v2 As Vector3 = cam.Position + camVector * actualDistance
                        Dim dDistance As Double = v2.DistanceTo(v.Position)

                        If dDistance < diameter Then
                            If Not bCloser Then
                                retVehicle = v
                                Exit For
                            Else
                                If dDistance < dist Then
                                    dist = dDistance
                                    retVehicle = v
                                End If
                            End If
                        End If
                    End If
                Catch
                End Try
            Next
        End If
        Return retVehicle
    End Function

    ''' <summary>
    ''' Asks the native for the model of the ped's current weapon type and returns the first
    ''' weaponsConfig entry with that model hash, or Nothing if none match.
    ''' </summary>
    Public Function getPedWeaponConfig(p As Ped) As TWeaponsCfg
        Dim mWeapon As New Native.Pointer(GetType(Model))
        [Function].Call("GET_WEAPONTYPE_MODEL", p.Weapons.CurrentType, mWeapon)
        Dim wModel = CType(mWeapon.Value, Model)
        For Each c In weaponsConfig
            If c.mModel.Hash = wModel.Hash Then Return c
        Next
        Return Nothing
    End Function

End Class
