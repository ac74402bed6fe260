Imports System.Media
Imports System.Runtime.InteropServices
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing

Imports NAudio.Wave
Imports System.IO
Imports System.Text

Imports System.Security.Cryptography
Imports System.Reflection

Partial Public Class SomeNativeCalls

    Public Function isCoordVisible(WorldCoord As Vector3, Optional AreaSize As Double = 1, Optional bSphereMode As Boolean = True) As Boolean
        Try
            Dim bIsVisible As Boolean = False
            If (bSphereMode) Then
                bIsVisible = Native.Function.Call(Of Boolean)("CAM_IS_SPHERE_VISIBLE", GTA.Game.CurrentCamera, WorldCoord.X, WorldCoord.Y, WorldCoord.Z, AreaSize)
            End If
            If (Not bIsVisible) Then
                Dim PerspCoord As Vector3 = GTA.Game.CurrentCamera.Position + (GTA.Game.CurrentCamera.Direction * 2)
                ' The sphere test is checked once against a point 2 units in front of the camera,
                ' which should always pass. If it fails, the flag latches and every later call
                ' uses the geometric test below instead of the native result.
                If (isCoordVisibleSecondMethod OrElse Not Native.Function.Call(Of Boolean)("CAM_IS_SPHERE_VISIBLE", GTA.Game.CurrentCamera, PerspCoord.X, PerspCoord.Y, PerspCoord.Z, 1.5)) Then
                    isCoordVisibleSecondMethod = True
                    Dim ActualDistance As Double = (GTA.Game.CurrentCamera.Position).DistanceTo(WorldCoord)
                    Dim CameraCoordAligned As Vector3 = (GTA.Game.CurrentCamera.Position + (GTA.Game.CurrentCamera.Direction * ActualDistance))
                    ' A point is counted as visible when the spot at the same distance along the
                    ' camera's aim is closer to it than the camera is. For distance d and angle θ
                    ' off-axis, that gap is 2·d·sin(θ/2), so the test passes for θ under 60°. A
                    ' target 10 straight ahead gives a gap of 0 < 10 (visible); one 10 behind
                    ' gives 20 (not visible).
                    Return (CameraCoordAligned.DistanceTo(WorldCoord) < ActualDistance)
                End If
            Else
                Return bIsVisible
            End If
        Catch
        End Try
        ' This is reached on any exception, and also when the native test said not visible and the
        ' probe passed, so a true result from the geometric test only comes once the flag is
        ' latched.
        Return False
    End Function

    Public Sub changeWantedLevel(stars As Short, Optional bNoDrop As Boolean = True)
        Dim maxWantedLevel As GTA.Native.Pointer
        Try
            maxWantedLevel = New GTA.Native.Pointer(GetType(Integer))
            Native.Function.Call("GET_MAX_WANTED_LEVEL", maxWantedLevel)
            ' The cap is only raised, never lowered, so it is never below the requested stars.
            If maxWantedLevel.Value < stars Then
                Native.Function.Call("SET_MAX_WANTED_LEVEL", CInt(stars))
            End If

        Catch

        End Try
        ' This runs outside the Try, so the cap is set to 6 even when reading the current maximum
        ' failed.
        If stars > 4 Then
            Native.Function.Call("SET_MAX_WANTED_LEVEL", 6)
        End If
        If bNoDrop Then
            Native.Function.Call("ALTER_WANTED_LEVEL_NO_DROP", GTA.Game.LocalPlayer, CInt(stars))
        Else
            Native.Function.Call("ALTER_WANTED_LEVEL", GTA.Game.LocalPlayer, CInt(stars))
        End If
        Native.Function.Call("APPLY_WANTED_LEVEL_CHANGE_NOW", GTA.Game.LocalPlayer)
    End Sub

    Public Sub scarePeds(pos As GTA.Vector3, round As Double, increaseWanted As Short, Optional excludePeds As List(Of Ped) = Nothing)
        ' Calls within one second of the last accepted call do nothing. The clock is reset before
        ' the work, so a pass that throws still waits.
        Dim seconds As TimeSpan = DateTime.Now.Subtract(timeWaitScarePedsAgain)
        If (seconds.TotalMilliseconds < 1000) Then GoTo SkipScare
        timeWaitScarePedsAgain = DateTime.Now
        Try
            ' Trimming from the front keeps at most 25 peds before this pass; the oldest entries
            ' drop out and can be scared again later.
            While (scaredPedsList.Count > 25)
                scaredPedsList.RemoveAt(0)
            End While
            Dim tmpPeds As Ped() = World.GetPeds(pos, CSng(round))
            Dim x As Integer = 0
            While (x < tmpPeds.Length)
                Dim tmpPed As Ped = tmpPeds(x)
                If (tmpPed IsNot Nothing AndAlso tmpPed.Health > 0 AndAlso tmpPed <> GTA.Game.LocalPlayer.Character AndAlso Not tmpPed.IsRequiredForMission) Then
                    ' Nothing means no exclusions.
                    If (Not excludePeds Is Nothing) Then
                        If (excludePeds.Contains(tmpPed)) Then GoTo Continue2
                    End If
                    If tmpPed.PedType = PedType.Cop Then
                        If (increaseWanted > 0) Then
                            ' This runs once for each cop found, with the same value. Cops never
                            ' enter the list, so they count again on every pass.
                            Native.Function.Call("ALTER_WANTED_LEVEL_NO_DROP", GTA.Game.LocalPlayer, CInt(increaseWanted))
                            Native.Function.Call("APPLY_WANTED_LEVEL_CHANGE_NOW", GTA.Game.LocalPlayer)
                        End If

                    ElseIf (tmpPed.CurrentVehicle IsNot Nothing AndAlso tmpPed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = tmpPed) Then
                        If (Not scaredPedsList.Contains(tmpPed)) Then
                            scaredPedsList.Add(tmpPed)
                            tmpPed.Task.AlwaysKeepTask = False
                            tmpPed.Task.AlwaysKeepTask = True
                            tmpPed.Task.CruiseWithVehicle(tmpPed.CurrentVehicle, 80, False)
                        End If
                    ElseIf tmpPed.CurrentVehicle Is Nothing Then
                        If (Not scaredPedsList.Contains(tmpPed)) Then
                            scaredPedsList.Add(tmpPed)
                            tmpPed.Task.AlwaysKeepTask = False
                            tmpPed.Task.AlwaysKeepTask = True
                            ' The run target is around the player, not around pos.
                            tmpPed.Task.RunTo(GTA.Game.LocalPlayer.Character.Position.Around(100))
                            Native.Function.Call("HIGH_FALL_SCREAM", tmpPed)

                        End If
                    End If
                End If
Continue2:
                x = x + 1
            End While
        Catch
        End Try
SkipScare:
    End Sub
    Public Sub scarePedsAux(pos As GTA.Vector3, round As Double, increaseWanted As Short, attacker As Ped)
        ' This has its own timer and list, so it runs independently of scarePeds.
        Dim seconds As TimeSpan = DateTime.Now.Subtract(timeWaitScarePedsAuxAgain)
        If (seconds.TotalMilliseconds < 1000) Then GoTo SkipScare
        timeWaitScarePedsAuxAgain = DateTime.Now
        Try
            While (scaredPedsAuxList.Count > 25)
                scaredPedsAuxList.RemoveAt(0)
            End While
            Dim tmpPeds As Ped() = World.GetPeds(pos, CSng(round))
            Dim x As Integer = 0
            While (x < tmpPeds.Length)
                Dim tmpPed As Ped = tmpPeds(x)
                If (tmpPed IsNot Nothing AndAlso tmpPed.Health > 0 AndAlso tmpPed <> GTA.Game.LocalPlayer.Character AndAlso tmpPed <> attacker AndAlso Not tmpPed.IsRequiredForMission) Then
                    Try
                        ' Peds under a player's control are skipped. If the check throws, the ped
                        ' is treated as uncontrolled.
                        If (tmpPed.GetControllingPlayer IsNot Nothing) Then GoTo Continue2
                    Catch
                    End Try
                    If tmpPed.PedType = PedType.Cop Then
                        If (increaseWanted > 0) Then
                            Native.Function.Call("ALTER_WANTED_LEVEL_NO_DROP", GTA.Game.LocalPlayer, CInt(increaseWanted))
                            Native.Function.Call("APPLY_WANTED_LEVEL_CHANGE_NOW", GTA.Game.LocalPlayer)
                        End If

                    ElseIf (tmpPed.CurrentVehicle IsNot Nothing AndAlso tmpPed.CurrentVehicle.GetPedOnSeat(VehicleSeat.Driver) = tmpPed) Then
                        If (Not scaredPedsAuxList.Contains(tmpPed)) Then
                            scaredPedsAuxList.Add(tmpPed)
                            tmpPed.Task.CruiseWithVehicle(tmpPed.CurrentVehicle, 80, False)
                        End If
                    ElseIf tmpPed.CurrentVehicle Is Nothing Then
                        If (Not scaredPedsAuxList.Contains(tmpPed)) Then
                            scaredPedsAuxList.Add(tmpPed)
                            ' Peds on foot flee the attacker rather than running to a point.
                            tmpPed.Task.FleeFromChar(attacker)

                        End If
                    End If
                End If
Continue2:
                x = x + 1
            End While
        Catch
        End Try
SkipScare:
    End Sub

    Public Shared Function getGroundPos(pos As GTA.Vector3, Optional bThrowException As Boolean = False) As Vector3
        Try
            ' groundPointer must already hold a Pointer. Otherwise this throws and pos comes back
            ' unchanged, or the error is rethrown if asked.
            Native.Function.Call("GET_GROUND_Z_FOR_3D_COORD", pos.X, pos.Y, pos.Z, groundPointer)
            Return New Vector3(pos.X, pos.Y, CSng(groundPointer.Value))
        Catch ex As Exception
            If (bThrowException) Then Throw New Exception("Error detecting ground pos: " + ex.Message)
            Return pos
        End Try
    End Function

    Public Shared Function headingDiff(heading_1 As Double, heading_2 As Double) As Double
        Dim result As Double
        ' Headings from 0 to 360 are mapped to -180 to 180 first.
        If (heading_1 > 180) Then heading_1 -= 360
        If (heading_2 > 180) Then heading_2 -= 360
        result = heading_1 - heading_2
        ' The result lies in -180 to 180 and is positive when heading_1 is ahead. 10 vs 350 gives
        ' 20; 170 vs 190 gives -340, wrapped to 20; 190 vs 170 gives 340 → 20 → -20.
        If (result < -180) Then
            result = 360 + result
        ElseIf (result > 180) Then
            result = 360 - result
            If (result > 0) Then
                result *= -1
            End If
        End If
        Return result
    End Function

    Public Function getScriptName() As String
        Return scriptName
    End Function

    Shared Sub getMainIniFile()
        scriptName = Path.GetFileName(System.Reflection.Assembly.GetExecutingAssembly().GetName.Name)
        Dim script_ini_name As String = scriptName
        ' The last four characters of the assembly name are replaced with .ini, so "abcd.xyz"
        ' becomes "abcd.ini". A name shorter than four characters throws.
        script_ini_name = script_ini_name.Substring(0, script_ini_name.Length - 4) + ".ini"
        ' The path is relative to the process working directory.
        sMainIniFile = ".\Scripts\" + script_ini_name
    End Sub

    Public Function getWidthCoef() As Double
        Return width_Coef
    End Function
    Public Function getHeightCoef() As Double
        Return height_Coef
    End Function

    ''' <summary>
    ''' The call is late-bound, so any object with NoLongerNeeded works. The caller's reference is
    ''' cleared even when the call fails.
    ''' </summary>
    Public Sub NoLongerNeededSafely(ByRef obj As Object)
        Try
            obj.NoLongerNeeded()
        Catch ex As Exception

        End Try
        obj = Nothing
    End Sub


    Public Function Encrypt(ByVal plainText As String) As String
        ' enPasW starts as Nothing, which the VB = operator treats as equal to "", so the first
        ' call loads both values.
        If (enPasW = "") Then
            ' A missing entry defaults to digits of the current date and time, scaled, so each
            ' install gets its own value. The stored values must not change afterwards or earlier
            ' ciphertext no longer decrypts.
            enPasW = mainSettings.settingsGetString("enPasW", "general", CStr((CDbl((DateAndTime.Now.Month & DateAndTime.Now.Year & DateAndTime.Now.Day & DateAndTime.Now.Hour & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond))) * CDbl(2)), True)
            enSalW = mainSettings.settingsGetString("enSalW", "general", CStr((CDbl((DateAndTime.Now.Day & DateAndTime.Now.Month & DateAndTime.Now.Hour & DateAndTime.Now.Year & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond))) * CDbl(3)), True)
        End If
        Try
            ' Convert strings into byte arrays.
            ' Let us assume that strings only contain ASCII codes.
            ' If strings include Unicode characters, use Unicode, UTF7, or UTF8
            ' encoding.
            Dim passPhrase As String = "yourPa4fdsa864fa6ssPhrase" + enPasW
            ' Passphrase, salt, hash, iteration count, key size, mode and IV must match Decrypt
            ' exactly.
            Dim saltValue As String = "mySa4f56das465ltValue" + enSalW
            ' Convert our plaintext into a byte array.
            ' Let us assume that plaintext contains UTF8-encoded characters.
            Dim plainTextBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(plainText)
            ' First, we must create a password, from which the key will be derived.
            ' This password will be generated from the specified passphrase and 
            ' salt value. The password will be created using the specified hash 
            ' algorithm. Password creation can be done in several iterations.
            Dim password As New System.Security.Cryptography.PasswordDeriveBytes(passPhrase, _
                                                                                 System.Text.Encoding.ASCII.GetBytes(saltValue), _
                                                                                 "SHA1", _
                                                                                 2)
            ' Use the password to generate pseudo-random bytes for the encryption
            ' key. Specify the size of the key in bytes (instead of bits).
            Dim keyBytes As Byte() = password.GetBytes(256 / 8)
            ' Create uninitialized Rijndael encryption object.
            Dim symmetricKey As New System.Security.Cryptography.RijndaelManaged()
            ' It is reasonable to set encryption mode to Cipher Block Chaining
            ' (CBC). Use default options for other symmetric key parameters.
            symmetricKey.Mode = System.Security.Cryptography.CipherMode.CBC
            ' Generate encryptor from the existing key bytes and initialization 
            ' vector. Key size will be defined based on the number of the key 
            ' bytes.
            Dim encryptor As System.Security.Cryptography.ICryptoTransform = symmetricKey.CreateEncryptor(keyBytes, System.Text.Encoding.ASCII.GetBytes("@1B2c3D4e5F6g7H8"))
            ' Define memory stream which will be used to hold encrypted data.
            Dim memoryStream As New System.IO.MemoryStream()
            ' Define the cryptographic stream that writes into the memory stream.
            Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, _
                                                                              encryptor, _
                                                                              System.Security.Cryptography.CryptoStreamMode.Write)
            ' Start encrypting.
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
            ' Finish encrypting.
            cryptoStream.FlushFinalBlock()
            ' Convert our encrypted data from a memory stream into a byte array.
            Dim cipherTextBytes As Byte() = memoryStream.ToArray()
            ' Close both streams.
            memoryStream.Close()
            ' FlushFinalBlock must come before ToArray, or the padded last block is missing from
            ' the output.
            cryptoStream.Close()
            ' Convert encrypted data into a base64-encoded string.
            Dim cipherText As String = Convert.ToBase64String(cipherTextBytes)
            ' Return encrypted string.
            Encrypt = cipherText
        Catch
            Game.Console.Print("Error encrypting data")
            ' An empty string marks failure to callers.
            Encrypt = ""
        End Try
    End Function
    Public Function Decrypt(ByVal cipherText As String) As String
        If (enPasW = "") Then
            enPasW = mainSettings.settingsGetString("enPasW", "general", CStr((CDbl((DateAndTime.Now.Month & DateAndTime.Now.Year & DateAndTime.Now.Day & DateAndTime.Now.Hour & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond))) * CDbl(2)), True)
            enSalW = mainSettings.settingsGetString("enSalW", "general", CStr((CDbl((DateAndTime.Now.Day & DateAndTime.Now.Month & DateAndTime.Now.Hour & DateAndTime.Now.Year & DateAndTime.Now.Minute & DateAndTime.Now.Millisecond))) * CDbl(3)), True)
        End If
        Try
            ' Convert strings defining encryption key characteristics into byte
            ' arrays. Let us assume that strings only contain ASCII codes.
            ' If strings include Unicode characters, use Unicode, UTF7, or UTF8
            ' encoding.
            Dim passPhrase As String = "yourPa4fdsa864fa6ssPhrase" + enPasW
            ' The 32-byte key selects 256-bit Rijndael; the 16-character ASCII IV fills the
            ' default 128-bit block.
            Dim saltValue As String = "mySa4f56das465ltValue" + enSalW
            ' Convert our ciphertext into a byte array.
            Dim cipherTextBytes As Byte() = System.Convert.FromBase64String(cipherText)
            ' First, we must create a password, from which the key will be 
            ' derived. This password will be generated from the specified 
            ' passphrase and salt value. The password will be created using
            ' the specified hash algorithm. Password creation can be done in
            ' several iterations.
            Dim password As New System.Security.Cryptography.PasswordDeriveBytes(passPhrase, _
                                                                                 System.Text.Encoding.ASCII.GetBytes(saltValue), _
                                                                                 "SHA1", _
                                                                                 2)
            ' Use the password to generate pseudo-random bytes for the encryption
            ' key. Specify the size of the key in bytes (instead of bits).
            Dim keyBytes As Byte() = password.GetBytes(256 / 8)
            ' Create uninitialized Rijndael encryption object.
            Dim symmetricKey As New System.Security.Cryptography.RijndaelManaged()
            ' It is reasonable to set encryption mode to Cipher Block Chaining
            ' (CBC). Use default options for other symmetric key parameters.
            symmetricKey.Mode = System.Security.Cryptography.CipherMode.CBC
            ' Generate decryptor from the existing key bytes and initialization 
            ' vector. Key size will be defined based on the number of the key 
            ' bytes.
            Dim decryptor As System.Security.Cryptography.ICryptoTransform = symmetricKey.CreateDecryptor(keyBytes, System.Text.Encoding.ASCII.GetBytes("@1B2c3D4e5F6g7H8"))
            ' Define memory stream which holds the encrypted data.
            Dim memoryStream As New System.IO.MemoryStream(cipherTextBytes)
            ' Define the cryptographic stream that reads from the memory stream.
            Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, _
                                                                              decryptor, _
                                                                              System.Security.Cryptography.CryptoStreamMode.Read)
            ' Since at this point we don't know what the size of decrypted data
            ' will be, allocate the buffer long enough to hold ciphertext;
            ' plaintext is never longer than ciphertext.
            Dim plainTextBytes As Byte() = New Byte(cipherTextBytes.Length - 1) {}
            ' Start decrypting.
            Dim decryptedByteCount As Integer = cryptoStream.Read(plainTextBytes, _
                                                                  0, _
                                                                  plainTextBytes.Length)
            ' Close both streams.
            memoryStream.Close()
            cryptoStream.Close()
            ' Convert decrypted data into a string. 
            ' Let us assume that the original plaintext string was UTF8-encoded.
            Dim plainText As String = System.Text.Encoding.UTF8.GetString(plainTextBytes, _
                                                                          0, _
                                                                          decryptedByteCount)
            ' Return decrypted string.
            Return plainText
        Catch
            Game.Console.Print("Error decrypting data")
            ' Failure returns "0", so callers that parse the result as a number read zero.
            Decrypt = "0"
        End Try
    End Function
    Public Shared Function createObject(ByRef obj As GTA.Object, sModel As String, pos As Vector3) As Object
        ' Only an empty reference is filled; an existing object is returned untouched.
        If (obj Is Nothing) Then
            ' A zero position means place it on the ground 25 units behind the camera, lifted one
            ' unit, so it appears out of view.
            If pos = Vector3.Zero Then
                pos = GTA.World.GetGroundPosition(GTA.Game.CurrentCamera.Position - GTA.Game.CurrentCamera.Direction * 25.0F, GroundType.Closest) + GTA.Vector3.WorldUp
            End If
            Dim m As New Model(sModel)
            requestModel(m.Hash, 500)
            ' Reuse order is the idle pool first, then any world object of this model not already
            ' handed out, and only then a new object.
            For Each o As GTA.Object In idleObjects
                Try
                    If (Not o Is Nothing) Then
                        If (o.Model.Hash = m.Hash) Then
                            ' Removing during For Each is only tolerated because Exit For follows
                            ' at once and the enumerator never advances past the change.
                            idleObjects.Remove(o)
                            obj = o
                            Exit For
                        End If
                    End If
                Catch

                End Try
            Next
            Try
                If (obj Is Nothing) Then
                    For Each o As GTA.Object In GTA.World.GetAllObjects(m)
                        Try
                            If (Not o Is Nothing AndAlso Not protectedObjects.Contains(o)) Then
                                obj = o
                                Exit For
                            End If
                        Catch
                        End Try
                    Next
                End If
            Catch
            End Try
            If obj Is Nothing Then
                obj = World.CreateObject(m, pos)
            End If
            If Not obj Is Nothing Then
                Native.Function.Call("REQUEST_COLLISION_AT_POSN", obj.Position.X, obj.Position.Y, obj.Position.Z)
                obj.CurrentRoom = GTA.Game.LocalPlayer.Character.CurrentRoom
                obj.Visible = True
                obj.FreezePosition = False
                obj.Collision = True
                ' Every object handed out is recorded, so a later world scan never takes an object
                ' that another caller still holds.
                If Not protectedObjects.Contains(obj) Then
                    protectedObjects.Add(obj)
                End If
            End If
            Native.Function.Call("MARK_MODEL_AS_NO_LONGER_NEEDED", m.Hash)
        End If
        Return obj
    End Function

    ''' <summary>
    ''' Errors are swallowed, so a failure part way can leave the object partly hidden.
    ''' </summary>
    Public Shared Sub hideObject(ByRef o As GTA.Object, bNoLongerNeeded As Boolean, Optional bVisible As Boolean = False, Optional bDetach As Boolean = True, Optional bCollision As Boolean = False, Optional bFreezePosition As Boolean = True)
        Try
            o.Visible = bVisible
            o.Collision = bCollision
            o.FreezePosition = bFreezePosition
            If (bDetach) Then
                o.Detach()
            End If
            If bNoLongerNeeded Then
                If (protectedObjects.Contains(o)) Then
                    protectedObjects.Remove(o)
                End If
                ' Released objects are moved to a random spot within 10 of the world origin before
                ' release, away from play.
                o.Position = GTA.Vector3.Zero.Around(10)
                o.NoLongerNeeded()
                o = Nothing
            Else
                If Not idleObjects.Contains(o) Then
                    idleObjects.Add(o)
                End If
            End If
        Catch
        End Try
    End Sub

End Class
