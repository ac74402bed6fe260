' Shared helpers for a GTA IV script built on the GTA .NET scripting API. The constructor reads
' resolution scaling, mouse sensitivity and crosshair settings from the main ini file and loads a
' crosshair texture. After that, tick refreshes the resolution coefficients every two seconds and
' forwards to debugMsgTick. The other members wrap native calls for peds, vehicles, objects,
' positions and blips, and add file and parsing utilities. Some native pointers are shared fields
' reused from call to call. isGameKeyDown relies on the controller object the constructor creates.
Imports System.Drawing
Imports GTA
Imports GTA.Native
Imports SMath = System.Math

Partial Public Class SomeNativeCalls
#Region "Variables"
    ''' <summary>
    ''' Created lazily and shared by getObjectHealth and getObjectMass. Each of them resets it to 0
    ''' before the native call, so a call that writes nothing reads back 0.
    ''' </summary>
    Private Shared objectHealthPointer As Native.Pointer = Nothing
    ''' <summary>
    ''' Windows MCI command-string entry point from winmm.dll, bound to its ANSI export through the
    ''' alias.
    ''' </summary>
    Public Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
    Private targetHUDRotation As Double = 0
    Private Shared tmpLogFile As System.IO.StreamWriter = Nothing
    Private Shared lastLogFile As String = ""
    ''' <summary>
    ''' Timestamps pushed by startDebugTimer and consumed, then cleared, by reportDebugTimers.
    ''' </summary>
    Private debugTimers As List(Of DateTime) = New List(Of DateTime)
    ''' <summary>
    ''' isGameKeyDown refreshes this timestamp and the two cached flags below at most once every 100
    ''' ms, to limit native queries per key check.
    ''' </summary>
    Private timeCheckPlayerVehicle As DateTime = Now
    Private playerInVehicle As Boolean = False
    Private usingStandardControls As Boolean = True
    Private Shared myXBoxControl As XControls
    ''' <summary>
    ''' Throttles the resolution refresh in tick to once every 2000 ms.
    ''' </summary>
    Private timeWaitTickAgain As DateTime = Now
    ''' <summary>
    ''' Set to -1 by the constructor when the game reports inverted look; otherwise it stays 1.
    ''' </summary>
    Public mouseYCoef As Short = 1
    Private sTxdCrosshair As String
    Private sTextureCrosshair As String
    ''' <summary>
    ''' A value above 0 means the sprite crosshair is drawn. It is -1 when loading threw, and stays
    ''' 0 when LOAD_TXD returned 0 or less; both cases use the rectangle fallback.
    ''' </summary>
    Private aimTexture As Integer
    ''' <summary>
    ''' Screen aspect ratio (width / height), used to stretch the sprite height so the crosshair
    ''' looks square. At 1920x1080 it is about 1.778, so a 0.015-wide sprite is about 0.0267 tall.
    ''' </summary>
    Private screenCoef As Double = 1
    Private tmpMouseWheelPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Integer))
    Public mouseWheelState As TMouseWheelState
    Private Shared tmpMouseXPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Integer))
    Private Shared tmpMouseYPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Integer))
    Private Shared mouse_X_Sensib As Double = 1.0
    Private Shared mouse_Y_Sensib As Double = 1.0
    Private Shared idleSoundIDList As List(Of Integer) = New List(Of Integer)
    Private Shared NIBSoundAliasList As List(Of String) = New List(Of String)
    Private Shared groundPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Single))

    Public radarPos As Vector3
    Public radarSize As Vector2

    Private gameCam As Camera = Nothing
    Private gameViewPortID As Integer = 0
    Private bGetGameViewPortID As Boolean = True
    Private X_3dTo2d_Pointer As Native.Pointer = New Native.Pointer(GetType(Single))
    Private Y_3dTo2d_Pointer As Native.Pointer = New Native.Pointer(GetType(Single))
    Private isCoordVisibleSecondMethod As Boolean = False
    Public scaredPedsList As List(Of Ped) = New List(Of Ped)
    Public timeWaitScarePedsAgain As DateTime = Now
    Public scaredPedsAuxList As List(Of Ped) = New List(Of Ped)
    Public timeWaitScarePedsAuxAgain As DateTime = Now
    Private Shared sMainIniFile As String = ""
    Private Shared scriptName As String = ""
    Public mainSettings As CustomIniFile = Nothing
    Public bUseCustomRes As Boolean = False
    Public custom_height As Short
    Public custom_width As Short
    ''' <summary>
    ''' Horizontal scale relative to a 1680-wide reference. At 1920 wide it is 1920 / 1680 ≈ 1.143;
    ''' height_Coef uses 1050 the same way.
    ''' </summary>
    Private Shared width_Coef As Double
    Private Shared height_Coef As Double
    Public enPasW As String = ""
    Public enSalW As String = ""
    Public weaponsConfig As List(Of TWeaponsCfg) = New List(Of TWeaponsCfg)
    Private Shared drawTextWithEffect As TDrawTextWithEffect = New TDrawTextWithEffect

    Public Const clothes_head As Short = 0
    Public Const clothes_hair As Short = 7
    Public Const clothes_teeth As Short = 9
    Public Const clothes_upper As Short = 1
    Public Const clothes_hands As Short = 4
    Public Const clothes_suse As Short = 3
    Public Const clothes_sus2 As Short = 8
    Public Const clothes_lower As Short = 2
    Public Const clothes_feet As Short = 5
    Private timerSinceLastPlayerArrest As DateTime = Now
    Private playerPreviousHealth As Integer = 100
    Public forcedWantedLevel As Double = 0
    Private timeCheckForcedWantedLevel As DateTime = Now
    Private Shared idleObjects As List(Of GTA.Object) = New List(Of GTA.Object)
    Private Shared protectedObjects As List(Of GTA.Object) = New List(Of GTA.Object)
    Private Shared idleCars As List(Of Vehicle) = New List(Of Vehicle)
    Private Shared protectedCars As List(Of Vehicle) = New List(Of Vehicle)
    Private Shared tmpProtectCarList As List(Of Vehicle) = New List(Of Vehicle)
    Private Shared tmpProtectPedList As List(Of Ped) = New List(Of Ped)
    Private Shared tmpCarsToProtect As List(Of Vehicle) = New List(Of Vehicle)
    Private Shared tmpPedsToProtect As List(Of Ped) = New List(Of Ped)
    Private Shared timeReloadProtectedVehicles As DateTime = Now
    Private Shared savegameID As Double = -1
    Private Shared debugList As List(Of String) = New List(Of String)
#End Region

#Region "New"
    Public Sub New()
        Dim txdID As Integer
        ' These base coefficients come from the real resolution and are replaced below when a
        ' custom resolution is enabled.
        width_Coef = Game.Resolution.Width / 1680
        height_Coef = Game.Resolution.Height / 1050
        getMainIniFile()
        mainSettings = New CustomIniFile(sMainIniFile)
        ' Only the exact string "1" enables the custom resolution; any other value leaves it off.
        bUseCustomRes = mainSettings.settingsGetString("bUseCustomResolution", "general", "0", True) = "1"
        custom_height = mainSettings.settingsGetInt32("custom_height", "general", Game.Resolution.Height, True)
        custom_width = mainSettings.settingsGetInt32("custom_width", "general", Game.Resolution.Width, True)
        ' With the custom resolution off, the ini width and height are discarded in favour of the
        ' real resolution.
        If Not bUseCustomRes Then
            custom_width = Game.Resolution.Width
            custom_height = Game.Resolution.Height
        End If
        If bUseCustomRes Then
            width_Coef = custom_width / 1680
            height_Coef = custom_height / 1050
        End If
        If GTA.Native.Function.Call(Of Boolean)("IS_LOOK_INVERTED") Then
            mouseYCoef = -1
        End If
        ' The current field values, 1.0 at first, act as defaults when the ini has no entry.
        mouse_X_Sensib = mainSettings.settingsGetDouble("mouse_X_Sensib", "hotkeys", mouse_X_Sensib, True)
        mouse_Y_Sensib = mainSettings.settingsGetDouble("mouse_y_Sensib", "hotkeys", mouse_Y_Sensib, True)
        ' The controller object is shared, so every new instance replaces the one that
        ' isGameKeyDown uses for all instances.
        myXBoxControl = New XControls()
        sTxdCrosshair = mainSettings.settingsGetString("sTxdCrosshair", "general", "darts", True)
        sTextureCrosshair = mainSettings.settingsGetString("sTextureCrosshair", "general", "target", True)
        ' Always taken from the real resolution, even when a custom resolution is configured.
        screenCoef = Game.Resolution.Width / Game.Resolution.Height
        Try
            ' A texture lookup happens only when the dictionary loaded with a positive ID.
            txdID = GTA.Native.Function.Call(Of Integer)("LOAD_TXD", sTxdCrosshair)
            If txdID > 0 Then
                aimTexture = GTA.Native.Function.Call(Of Integer)("GET_TEXTURE", txdID, sTextureCrosshair)
            End If
        Catch
            aimTexture = -1
        End Try
    End Sub
#End Region

#Region "Default events to call inside Main script"
#End Region


#Region "Inser line into clothes.ide"
    Public Shared Function insertLineIntoClothesIDE(ByVal line As String)
        ' Any exception is reported through debugMsg and swallowed. The caller always gets False,
        ' whether the file was changed or not.
        Try
            Const pathClothesIDE As String = ".\pc\data\maps\props\commercial\clothes.ide"
            Dim f As System.IO.FileAttributes = System.IO.File.GetAttributes(pathClothesIDE)
            ' The attributes that were read are discarded. The file is set to Normal, which clears
            ' read-only, so the rewrite below can open it.
            f = System.IO.FileAttributes.Normal
            System.IO.File.SetAttributes(pathClothesIDE, f)
            Dim clothesIDE As System.IO.StreamReader = New System.IO.StreamReader(pathClothesIDE)  'pour lire le fichier texte
            Dim clothesIDELines As List(Of String) = New List(Of String)
            Dim clothesIDELinesOriginal As List(Of String) = New List(Of String)
            ' Normalised to lowercase and trimmed, so matching ignores case and outer spaces. The
            ' line that gets inserted is also lowercase.
            line = line.ToLower.Trim
            Do While Not clothesIDE.EndOfStream  'parcours ligne par ligne le fichier texte
                clothesIDELines.Add(clothesIDE.ReadLine)
            Loop
            clothesIDE.Close()
            clothesIDE.Dispose()
            clothesIDELinesOriginal.AddRange(clothesIDELines)

            Dim i As Integer
            ' Removes every existing copy of the line. Walking backwards keeps RemoveAt from
            ' shifting indexes that have not been visited yet.
            For i = clothesIDELines.Count - 1 To 0 Step -1
                If clothesIDELines(i).ToLower.Trim = line Then
                    clothesIDELines.RemoveAt(i)
                End If
            Next
            ' Inserts directly after the first line equal to "objs". If there is no such line, the
            ' removed copies are not put back.
            For i = 0 To clothesIDELines.Count - 1 Step 1
                If clothesIDELines(i).ToLower.Trim = "objs" Then  '''si arrive à la section voulue, ajoute dans la section et sort
                    clothesIDELines.Insert(i + 1, line)
                    Exit For
                End If
            Next
            ' The file is rewritten only when the line count changed. A new line adds one;
            ' duplicates removed give a lower count. A single existing copy is removed and
            ' re-added, so the count stays the same and the file is left untouched, even if the
            ' copy sat outside the section.
            If Not clothesIDELinesOriginal.Count = clothesIDELines.Count Then
                Dim wClothesIDE As System.IO.StreamWriter = New System.IO.StreamWriter(pathClothesIDE)
                For Each s As String In clothesIDELines
                    wClothesIDE.WriteLine(s)
                Next
                wClothesIDE.Close()
                wClothesIDE.Dispose()
                debugMsg("Objects data inserted in clothes.ide, restart the game...", 10000, True, True, "")
            End If
        Catch ex As Exception
            debugMsg("Error inserting obj data into clothes.ide: " & ex.Message, 5000, True, True, "")
        End Try
        Return False
    End Function
#End Region
#Region "getCloserStreetPavPos"
    ''' <summary>
    ''' The street node wins whenever it is within maxDist, even if the pavement is closer. Example:
    ''' street 10, pavement 2, maxDist 20 gives the street. Street 30, pavement 5 gives the
    ''' pavement. If neither is within range, pos comes back unchanged.
    ''' </summary>
    Public Shared Function getCloserStreetPavPos(ByVal pos As Vector3, ByVal maxDist As Double) As Vector3
        Dim closerStreetPos As Vector3 = World.GetNextPositionOnStreet(pos)
        Dim closerPavPos As Vector3 = World.GetNextPositionOnPavement(pos)
        Dim distStreet As Double = closerStreetPos.DistanceTo(pos)
        Dim distPav As Double = closerPavPos.DistanceTo(pos)
        If distStreet < maxDist Then Return closerStreetPos
        If distPav < maxDist Then Return closerPavPos
        Return pos
    End Function
#End Region
#Region "damageChar"
    Public Shared Sub damageChar(ByVal p As Ped, ByVal amount As Integer, Optional ByVal type As Short = 2)
        Try
            ' Skipped when the damage would push health below zero. Exactly reaching zero is
            ' allowed: health 50 with amount 60 does nothing, while amount 50 applies.
            If p.Health - amount < 0 Then Return
            ' In a vehicle the ped is first flagged to die in the car, and damage_char gets 1
            ' instead of the type argument.
            If p.CurrentVehicle IsNot Nothing Then

                GTA.Native.Function.Call("SET_CHAR_FORCE_DIE_IN_CAR", p, 1)
                GTA.Native.Function.Call("damage_char", p, amount, 1)
            Else
                GTA.Native.Function.Call("damage_char", p, amount, CInt(type))
            End If
        Catch

        End Try
    End Sub
#End Region
#Region "loadTexture"
    Public Shared Sub loadTexture(ByVal res As System.Drawing.Bitmap, ByRef tex As GTA.Texture, ByVal sFile As String)
        ' Overwrites sFile with the bitmap and reads the bytes back, so the file on disk remains
        ' after loading.
        res.Save(sFile)
        tex = New GTA.Texture(System.IO.File.ReadAllBytes(sFile))
    End Sub
#End Region
#Region "startDebugTimer"
    Public Sub startDebugTimer()
        debugTimers.Add(Now)
    End Sub
#End Region
#Region "reportDebugTimers"
    Public Sub reportDebugTimers()
        Dim s As String = ""
        ' Each entry becomes " index:ms", where ms is the time from that timer's start to this
        ' report, not the time between timers. IndexOf returns the first match, so identical
        ' timestamps share one index.
        For Each d In debugTimers
            s &= " " & debugTimers.IndexOf(d) & ":" & Now.Subtract(d).TotalMilliseconds
        Next
        debugTimers.Clear()
        debugMsg(s, 25000, True, True, "")
    End Sub
#End Region
#Region "Control Script System"

    Public Function isGameKeyDown(ByVal key As GameKey)
        ' Without a controller the game's own key state is returned. The rest of the method maps
        ' game keys to controller buttons and the left stick.
        If Not myXBoxControl.usingController Then
            Return Game.isGameKeyPressed(key)
        End If

        ' Refreshes the cached in-vehicle and control-scheme flags at most every 100 ms; calls in
        ' between use the stale values.
        If Now.Subtract(timeCheckPlayerVehicle).TotalMilliseconds > 100 Then
            timeCheckPlayerVehicle = Now
            playerInVehicle = Game.LocalPlayer.Character.CurrentVehicle IsNot Nothing
            usingStandardControls = GTA.Native.Function.Call(Of Boolean)("USING_STANDARD_CONTROLS")
        End If

        If key = GameKey.Aim Then
            ' In a vehicle, Aim and Attack both read the left bumper.
            If playerInVehicle Then
                Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_LEFT, 0)
            Else
                If usingStandardControls Then
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_LEFT, 0)
                Else
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_RIGHT, 0)
                End If
            End If
        ElseIf key = GameKey.Attack Then
            If playerInVehicle Then
                Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_LEFT, 0)
            Else
                If usingStandardControls Then
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_RIGHT, 0)
                Else
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_LEFT, 0) OrElse myXBoxControl.isButtonDown(myXBoxControl.BUTTON_B, 0)
                End If
            End If
        ElseIf key = 1091 Then  'up

            If playerInVehicle Then
                If usingStandardControls Then
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_LEFT, 0)
                Else
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_X, 0)
                End If
            Else
                ' Stick data is refreshed just before reading leftSitck, so the value is current
                ' for this call.
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return myXBoxControl.leftSitck.Y > 0
            End If
        ElseIf key = 1090 Then  'down
            If playerInVehicle Then
                If usingStandardControls Then
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_RIGHT, 0)
                Else
                    Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_A, 0)
                End If
            Else
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return myXBoxControl.leftSitck.Y < 0
            End If
        ElseIf key = 1092 Then  'left
            myXBoxControl.UpdateAnalogueSticksData(0)
            Return myXBoxControl.leftSitck.X < 0
        ElseIf key = 1093 Then  'right
            myXBoxControl.UpdateAnalogueSticksData(0)
            Return myXBoxControl.leftSitck.X > 0
        ElseIf key = GameKey.Sprint Then
            ' In a vehicle Sprint means stick down (Y < 0) and Crouch means stick up (Y > 0); on
            ' foot they are buttons.
            If playerInVehicle Then
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return myXBoxControl.leftSitck.Y < 0
            Else
                Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_A, 0)
            End If
        ElseIf key = GameKey.Crouch Then
            If playerInVehicle Then
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return myXBoxControl.leftSitck.Y > 0
            Else
                Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_STICK_LEFT, 0)
            End If
        ElseIf key = GameKey.EnterCar Then
            Return myXBoxControl.isButtonDown(myXBoxControl.BUTTON_Y, 0)
        End If

        ' Any key not mapped above reads as not pressed while a controller is in use.
        Return False
    End Function

#End Region
#Region "tick()"
    Public Sub tick()

        ' Re-reads the resolution so a change takes effect within two seconds. Custom ini values
        ' are kept when the custom resolution is enabled.
        If Now.Subtract(timeWaitTickAgain).TotalMilliseconds > 2000 Then
            timeWaitTickAgain = Now
            width_Coef = Game.Resolution.Width / 1680
            height_Coef = Game.Resolution.Height / 1050
            If Not bUseCustomRes Then
                custom_width = Game.Resolution.Width
                custom_height = Game.Resolution.Height
            End If
            If bUseCustomRes Then
                width_Coef = custom_width / 1680
                height_Coef = custom_height / 1050
            End If
        End If

        ' Runs on every call, outside the two-second throttle.
        debugMsgTick()
    End Sub
#End Region
#Region "addGunAmmoButDontChange"
    Public Sub addGunAmmoButDontChange(ByVal p As Ped, ByVal gun As Weapon, ByVal ammo As Integer)
        Dim currentWeapon As Integer

        ' The current weapon is stored first so it can be reselected after the ammo change.
        currentWeapon = p.Weapons.Current
        p.Weapons(gun).Ammo = ammo
        ' When the current weapon value is 0, that weapon is first given through
        ' GIVE_DELAYED_WEAPON_TO_CHAR with 0 ammo, then selected.
        If currentWeapon = 0 Then
            GTA.Native.Function.Call("GIVE_DELAYED_WEAPON_TO_CHAR", p, currentWeapon, 0, 1)
            p.Weapons(currentWeapon).Select()
        Else
            p.Weapons(currentWeapon).Select()
        End If
    End Sub
#End Region
#Region "getStreetPos"
    Public Shared Function getStreetPos(ByVal pos As Vector3, Optional ByVal maxDist As Double = 50) As Vector3
        Dim closerPos As Vector3 = World.GetNextPositionOnStreet(pos)
        ' When the nearest street node is farther than maxDist (default 50), the result comes from
        ' getGroundPos, starting one unit above pos.
        If closerPos.DistanceTo(pos) > maxDist Then
            Return getGroundPos(pos + Vector3.WorldUp, False)
        Else
            Return closerPos
        End If
    End Function
#End Region
#Region "getPavementPos"
    Public Shared Function getPavementPos(ByVal pos As Vector3, Optional ByVal maxDist As Double = 50) As Vector3
        Dim closerPos As Vector3 = World.GetNextPositionOnPavement(pos)
        ' Same fallback as getStreetPos, but based on the nearest pavement node.
        If closerPos.DistanceTo(pos) > maxDist Then
            Return getGroundPos(pos + Vector3.WorldUp, False)
        Else
            Return closerPos
        End If
    End Function
#End Region
#Region "waitEx"
    ''' <summary>
    ''' Polls the clock and yields in 5 ms slices, so the real wait rounds up to the next slice.
    ''' Zero or negative returns at once, and Short caps the wait at 32767 ms.
    ''' </summary>
    Public Shared Sub waitEx(ByVal time As Short)
        Dim t As DateTime = Now
        Do While Now.Subtract(t).TotalMilliseconds < time
            Game.WaitInCurrentScript(5)
        Loop
    End Sub
#End Region
#Region "attachBlipToCoord"
    Public Function attachBlipToCoord(ByVal pos As Vector3) As Blip
        ' The native writes the new blip handle into this pointer. The Return relies on the
        ' scripting API converting the Pointer to a Blip.
        Dim p As Native.Pointer = New Native.Pointer(GetType(Blip))
        GTA.Native.Function.Call("ADD_BLIP_FOR_COORD", pos.X, pos.Y, pos.Z, p)
        Return p
    End Function
#End Region
#Region "StringToVector3"
    Public Shared Function StringToVector3(ByVal s As String, ByVal vDefault As Vector3) As Vector3
        Dim vRetrieve As Vector3 = vDefault
        Dim pOld As Short
        Dim p As Short

        ' Lowercasing accepts "X:", and the appended space gives the last component an end marker.
        ' For "x:1 y:2 z:3 ", x gives pOld 0 and p 3, so Substring(2, 2) is "1 ", trimmed to "1".
        s = s.ToLower + " "
        pOld = s.IndexOf("x:")
        p = s.IndexOf(" ", pOld + 1)
        ' A missing tag keeps the default component. Text after the tag is converted to Single
        ' implicitly, so non-numeric text, or a space right after the colon (which leaves an empty
        ' string), throws here.
        If pOld > -1 AndAlso pOld < p Then
            vRetrieve.X = (s.Substring(pOld + 2, p - pOld - 1).Trim)
        End If

        pOld = s.IndexOf("y:")
        p = s.IndexOf(" ", pOld + 1)
        If pOld > -1 AndAlso pOld < p Then
            vRetrieve.Y = (s.Substring(pOld + 2, p - pOld - 1).Trim)
        End If

        pOld = s.IndexOf("z:")
        p = s.IndexOf(" ", pOld + 1)
        If pOld > -1 AndAlso pOld < p Then
            vRetrieve.Z = (s.Substring(pOld + 2, p - pOld - 1).Trim)
        End If

        Return vRetrieve
    End Function
#End Region
#Region "warpCharToVeh"
    Public Shared Function warpCharToVeh(ByVal p As Ped, ByVal v As Vehicle, Optional ByVal timeOut As Short = 100) As Boolean
        Try
            ' Negative health fails at once. Exceptions anywhere below also end in False.
            If p.Health < 0 Then Return False

            ' Success is checked only against the vehicle, not the seat. A ped already sitting in
            ' v in any seat returns True without a warp.
            If p.CurrentVehicle = v AndAlso p.isSittingInVehicle Then Return True
            p.Task.ClearAllImmediately()
            p.Task.WarpIntoVehicle(v, VehicleSeat.Driver)
            ' The task-based warp gets timeOut ms. Only if that did not seat the ped in v is the
            ' direct native warp tried, with another timeOut wait.
            waitEx(timeOut)
            If p.CurrentVehicle <> v OrElse Not p.isSittingInVehicle Then
                GTA.Native.Function.Call("WARP_CHAR_INTO_CAR", p, v)
                waitEx(timeOut)
            End If
            Return (p.CurrentVehicle = v AndAlso p.isSittingInVehicle)
        Catch
        End Try

        Return False
    End Function
#End Region
#Region "getCreationPos"
    Public Shared Function getCreationPos(Optional ByVal dist As Double = 15) As Vector3
        ' Subtracting the direction puts the point dist units behind the camera. A camera at
        ' (0,0,10) facing (0,1,0) with dist 15 gives (0,-15,10) before the ground lookup.
        ' Collisions are then loaded there.
        Dim ground As Vector3 = getGroundPos(Game.CurrentCamera.Position - Game.CurrentCamera.Direction * CSng(dist), False)
        World.TriggerCollisionsAt(ground)
        Return ground
    End Function
#End Region
#Region "getObjectHealth"
    Public Shared Function getObjectHealth(ByVal o As GTA.Object) As Single
        If objectHealthPointer Is Nothing Then
            objectHealthPointer = New Native.Pointer(GetType(Single))
        End If
        objectHealthPointer.SetValue(0)
        GTA.Native.Function.Call("GET_OBJECT_HEALTH", o, objectHealthPointer)
        ' The raw value is divided by 1,000,000: a reading of 500,000,000 returns 500.
        Return objectHealthPointer.Value / 1000000
    End Function
#End Region
#Region "getObjectMass"
    Public Shared Function getObjectMass(ByVal o As GTA.Object) As Single
        If objectHealthPointer Is Nothing Then
            objectHealthPointer = New Native.Pointer(GetType(Single))
        End If
        objectHealthPointer.SetValue(0)
        GTA.Native.Function.Call("GET_OBJECT_MASS", o, objectHealthPointer)
        ' Returned as read, with no scaling, unlike getObjectHealth.
        Return objectHealthPointer.Value
    End Function
#End Region
#Region "Lerp"
    Public Shared Function Lerp(ByVal actual As Double, ByVal desired As Double, ByVal coef As Double, Optional ByVal percCoef As Double = 0) As Double
        ' With percCoef 0, actual moves a fixed coef step toward desired, clamped so it never
        ' overshoots. From 0 toward 10 with coef 3 gives 3; from 9 it gives 10.
        If percCoef = 0 Then
            If actual < desired Then
                actual += coef
                If actual > desired Then
                    actual = desired
                End If
            ElseIf actual > desired Then
                actual -= coef
                If actual < desired Then
                    actual = desired
                End If
            End If
        Else
            ' Otherwise actual moves a fraction of the remaining gap. From 0 toward 10 with
            ' percCoef 0.25 gives 2.5, then 4.375. With a fraction below 1 it approaches but never
            ' reaches desired; equal values stay unchanged.
            If actual < desired Then
                actual += (desired - actual) * percCoef
                If actual > desired Then
                    actual = desired
                End If
            Else
                actual -= (actual - desired) * percCoef
                If actual < desired Then
                    actual = desired
                End If
            End If
        End If
        Return actual
    End Function
#End Region
#Region "drawGameCrosshair"
    Public Sub drawGameCrosshair(ByVal pos2D As Vector2, ByVal sizeMulti As Double, ByVal drawColor As Color)
        If aimTexture > 0 Then
            ' pos2D is in pixels and is divided by the real resolution to get the 0..1 screen
            ' coordinates DRAW_SPRITE expects.
            GTA.Native.Function.Call("DRAW_SPRITE", aimTexture, pos2D.X / Game.Resolution.Width, pos2D.Y / (Game.Resolution.Height), (0.015 * sizeMulti), (0.015 * screenCoef * sizeMulti), 0, CInt(drawColor.R), CInt(drawColor.G), CInt(drawColor.B), CInt(drawColor.A))
        Else
            ' The fallback draws four black bars 10 * sizeMulti from the centre. Slightly smaller
            ' white bars are drawn afterwards on top, which leaves a black outline; swapping the
            ' order would hide the white.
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
#End Region
#Region "setObjectHealth"
    Public Shared Sub setObjectHealth(ByVal o As GTA.Object, ByVal health As Single)
        GTA.Native.Function.Call("SET_OBJECT_HEALTH", o, health)
    End Sub
#End Region
#Region "setObjectMass"
    Public Shared Sub setObjectMass(ByVal o As GTA.Object, ByVal mass As Double, Optional ByVal center As Vector3 = Nothing)
        ' When center is omitted it is the zero vector, so all three center components are passed
        ' as 0.
        GTA.Native.Function.Call("SET_OBJECT_PHYSICS_PARAMS", o, mass, -100.0, center.X, center.Y, center.Z, 0, 0, 0, 0, 0)
    End Sub
#End Region
#Region "correctFileName"
    ''' <summary>
    ''' Strips characters not allowed in Windows file names.
    ''' </summary>
    Public Shared Function correctFileName(ByVal sname As String) As String
        ' Example: "a/b:c?.txt" becomes "abc.txt". Characters are removed, not replaced, so
        ' different inputs can map to the same name.
        Dim s As String = sname
        s = s.Replace("/", "")
        s = s.Replace("\", "")
        s = s.Replace(":", "")
        s = s.Replace(">", "")
        s = s.Replace("<", "")
        s = s.Replace("*", "")
        s = s.Replace("|", "")
        s = s.Replace("?", "")
        s = s.Replace("""", "")
        Return s
    End Function
#End Region
#Region "saveResourceToDisk"
    Public Shared Sub saveResourceToDisk(ByVal resourceName As String, ByVal fileName As String)
        ' Writes only when the file is absent, so an existing file is never refreshed from the
        ' embedded resource.
        If Not System.IO.File.Exists(fileName) Then

            Using fs As System.IO.FileStream = New System.IO.FileStream(fileName, System.IO.FileMode.OpenOrCreate), rs As System.IO.Stream = My.Resources.Resources.ResourceManager.GetStream(resourceName)
                rs.CopyTo(fs)
            End Using
        End If
    End Sub
#End Region
End Class
