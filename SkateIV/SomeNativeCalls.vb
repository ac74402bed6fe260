' Helpers for a GTA IV script that wrap native game calls through the scripting library's
' Native.Function and Pointer types, read settings from an ini file, and map controller buttons to
' game keys. The constructor computes screen-scale coefficients against a 1680x1050 reference
' size, then loads resolution, mouse-sensitivity and crosshair settings and creates the controller
' reader. tick repeats the scale calculation at most every two seconds and then calls debugMsgTick
' on every call. Many helpers are Shared and use Shared state such as the scale coefficients, the
' controller object and one value buffer. Each new instance rewrites that state for all callers.
Imports GTA
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.Media

Imports System.Collections.Generic
Imports System.Math

Partial Public Class SomeNativeCalls

    'to be able to play mp3 scrambled files
    Public Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer


    ''' <summary>
    ''' Single value buffer shared by getObjectHealth and getObjectMass, created on first use; each
    ''' call overwrites what the previous one left, so read it only right after the native call that
    ''' filled it.
    ''' </summary>
    Private Shared objectHealthPointer As GTA.Native.Pointer = Nothing
    Private Shared tmpLogFile As StreamWriter = Nothing
    Private Shared lastLogFile As String = ""
    Private Shared tmpMouseXPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Integer))
    Private Shared tmpMouseYPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Integer))
    ''' <summary>
    ''' Sensitivity multipliers default to 1.0; the constructor replaces them with the
    ''' hotkeys-section values, passing these defaults as the fallback.
    ''' </summary>
    Private Shared mouse_X_Sensib As Double = 1.0
    Private Shared mouse_Y_Sensib As Double = 1.0
    Private Shared idleSoundIDList As List(Of Integer) = New List(Of Integer)
    Private Shared NIBSoundAliasList As List(Of String) = New List(Of String)
    Private Shared groundPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Single))
    Private targetHUDRotation As Double = 0.0
    ''' <summary>
    ''' startDebugTimer appends timestamps here; reportDebugTimers prints the elapsed milliseconds
    ''' for each one and empties the list.
    ''' </summary>
    Private debugTimers As List(Of DateTime) = New List(Of DateTime)

    ''' <summary>
    ''' Cache used by isGameKeyDown: vehicle state and control scheme are re-read from the game at
    ''' most once per 100 ms.
    ''' </summary>
    Private timeCheckPlayerVehicle As DateTime = Now
    Private playerInVehicle As Boolean = False
    Private usingStandardControls As Boolean = True
    ''' <summary>
    ''' Throttle for tick, which re-reads the resolution only after more than 2000 ms have passed.
    ''' </summary>
    Private timeWaitTickAgain As DateTime = Now
    Private Shared sMainIniFile As String = ""
    Private Shared scriptName As String = ""
    Private Shared drawTextWithEffect As TDrawTextWithEffect = New TDrawTextWithEffect()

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
    ''' <summary>
    ''' Set to -1 by the constructor when the game reports inverted look; otherwise stays 1, so it
    ''' works as a sign multiplier.
    ''' </summary>
    Public mouseYCoef As Short = 1

    ''' <summary>
    ''' Shared, but assigned in every constructor call, so each new instance replaces the controller
    ''' reader used by all of them.
    ''' </summary>
    Private Shared myXBoxControl As XControls

    'crosshair
    Private sTxdCrosshair As String
    Private sTextureCrosshair As String
    Private aimTexture As Integer
    ''' <summary>
    ''' Aspect ratio of the real game resolution, e.g. 1920/1080 ≈ 1.778; it ignores the custom
    ''' resolution setting.
    ''' </summary>
    Private screenCoef As Double = 1.0

    Private tmpMouseWheelPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Integer))
    Public mouseWheelState As TMouseWheelState

    Public Enum TMouseWheelState
        wheelUp
        wheelDown
        clicked
        wheelUpDown
        wheelDownDown
        released
        scrollUp
        scrollDown
        none
    End Enum

    Public radarPos As Vector3
    Public radarSize As Vector2

    Private gameCam As Camera = Nothing
    Private gameViewPortID As Integer = 0
    Private bGetGameViewPortID As Boolean = True
    Private X_3dTo2d_Pointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Single))
    Private Y_3dTo2d_Pointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Single))
    Private isCoordVisibleSecondMethod As Boolean = False

    Public scaredPedsList As List(Of GTA.Ped) = New List(Of GTA.Ped)
    Public timeWaitScarePedsAgain As DateTime = Now

    Public scaredPedsAuxList As List(Of GTA.Ped) = New List(Of GTA.Ped)
    Public timeWaitScarePedsAuxAgain As DateTime = Now

    Public mainSettings As CustomIniFile = Nothing
    Public bUseCustomRes As Boolean = False
    Public custom_height As Short
    Public custom_width As Short
    ''' <summary>
    ''' Scale factors from the 1680x1050 reference, e.g. a 1920x1080 screen gives 1920/1680 ≈ 1.143
    ''' and 1080/1050 ≈ 1.029.
    ''' </summary>
    Private Shared width_Coef As Double
    Private Shared height_Coef As Double

    Public enPasW As String = ""
    Public enSalW As String = ""

    Partial Public Class TWeaponsCfg
        Public gunHash As Integer
        Public ammoHash As Integer
        Public isDroppedCol As Boolean
        Public limit As Integer
        Public deleteOnLimitHit As Boolean
    End Class

    Public weaponsConfig As List(Of TWeaponsCfg) = New List(Of TWeaponsCfg)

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
    Public forcedWantedLevel As Double = 0.0
    Private timeCheckForcedWantedLevel As DateTime = Now

    ''' <summary>
    ''' Order matters: the coefficients start from the real resolution, getMainIniFile runs before
    ''' the settings reader is built from sMainIniFile, and only then can the custom resolution
    ''' override the coefficients.
    ''' </summary>
    Public Sub New()
        width_Coef = Game.Resolution.Width / 1680
        height_Coef = Game.Resolution.Height / 1050

        getMainIniFile()

        mainSettings = New CustomIniFile(sMainIniFile)

        ' Only the exact text "1" enables the custom resolution; any other value leaves it off.
        bUseCustomRes = mainSettings.settingsGetString("bUseCustomResolution", "general", "0", True) = "1"
        custom_height = mainSettings.settingsGetInt32("custom_height", "general", Game.Resolution.Height, True)
        custom_width = mainSettings.settingsGetInt32("custom_width", "general", Game.Resolution.Width, True)

        ' With custom resolution off, custom_width and custom_height mirror the real resolution,
        ' so readers of these fields get a usable size in both modes.
        If Not bUseCustomRes Then
            custom_width = Game.Resolution.Width
            custom_height = Game.Resolution.Height
        End If

        ' Example: a custom 1280x720 gives width_Coef 1280/1680 ≈ 0.762 and height_Coef 720/1050 ≈
        ' 0.686.
        If bUseCustomRes Then
            width_Coef = custom_width / 1680
            height_Coef = custom_height / 1050
        End If

        If GTA.Native.Function.Call(Of Boolean)("IS_LOOK_INVERTED") Then
            mouseYCoef = -1
        End If

        mouse_X_Sensib = mainSettings.settingsGetDouble("mouse_X_Sensib", "hotkeys", mouse_X_Sensib, True)
        mouse_Y_Sensib = mainSettings.settingsGetDouble("mouse_y_Sensib", "hotkeys", mouse_Y_Sensib, True)

        myXBoxControl = New XControls()

        sTxdCrosshair = mainSettings.settingsGetString("sTxdCrosshair", "general", "darts", True)
        sTextureCrosshair = mainSettings.settingsGetString("sTextureCrosshair", "general", "target", True)

        screenCoef = Game.Resolution.Width / Game.Resolution.Height

        ' aimTexture stays 0 when LOAD_TXD returns a handle of 0 or less, and becomes -1 only when
        ' a native call throws, so callers can see either value for an unusable crosshair.
        Try
            Dim txdRes = GTA.Native.Function.Call(Of Integer)("LOAD_TXD", sTxdCrosshair)
            If txdRes > 0 Then
                aimTexture = GTA.Native.Function.Call(Of Integer)("GET_TEXTURE", txdRes, sTextureCrosshair)
            End If
        Catch
            aimTexture = -1
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole file, removes every line equal to the normalized input, inserts the input
    ''' right after the first "objs" line, and writes the file back only if the line count changed.
    ''' If the line already sits there once, removal and insertion cancel out and nothing is
    ''' written. If no "objs" line exists, existing copies are still removed and the file is
    ''' rewritten without them. Returns False on every path, including success.
    ''' </summary>
    Public Shared Function insertLineIntoClothesIDE(line As String)


        Try
            Dim attributes As FileAttributes = File.GetAttributes(".\pc\data\maps\props\commercial\clothes.ide")
            ' The attributes just read are replaced by Normal, which clears read-only so the later
            ' write can succeed.
            attributes = FileAttributes.Normal

            File.SetAttributes(".\pc\data\maps\props\commercial\clothes.ide", attributes)

            Dim fSR As New StreamReader(".\pc\data\maps\props\commercial\clothes.ide")
            Dim initialList As List(Of String) = New List(Of String)

            Dim newList As List(Of String) = New List(Of String)

            ' The comparison and the inserted text both use this lowercased, trimmed form, so the
            ' file receives the lowercase version.
            line = line.ToLower().Trim()

            While Not fSR.EndOfStream
                initialList.Add(fSR.ReadLine())
            End While
            fSR.Close()
            fSR.Dispose()

            ' newList keeps the original line count; it is only used to detect whether anything
            ' changed.
            newList.AddRange(initialList)

            Dim i As Integer

            ' Walking backwards lets RemoveAt drop duplicates without shifting indexes that have
            ' not been checked yet.
            For i = initialList.Count - 1 To 0 Step -1
                If initialList(i).ToLower().Trim() = line Then
                    initialList.RemoveAt(i)
                End If
            Next

            For i = 0 To initialList.Count - 1 Step 1
                If initialList(i).ToLower().Trim() = "objs" Then
                    initialList.Insert(i + 1, line)
                    Exit For
                End If
            Next

            If newList.Count <> initialList.Count Then
                Dim fSW As New StreamWriter(".\pc\data\maps\props\commercial\clothes.ide")
                Dim sLine As String

                For Each sLine In initialList
                    fSW.WriteLine(sLine)
                Next
                fSW.Close()
                fSW.Dispose()

                debugMsg("Objects data inserted in clothes.ide, restart the game...", 10000, True, True, "")
            End If

        Catch ex As Exception

            debugMsg("Error inserting obj data into clothes.ide: " & ex.Message, 5000, True, True, "")

        End Try
        Return False
    End Function

    Partial Class TDrawTextWithEffect
        Public Text As String = ""
        Public startColorEff As System.Drawing.Color
        Public cyclesLeft As Integer
    End Class

    ''' <summary>
    ''' The road position wins whenever it is within maxDist, even if the pavement is closer: with
    ''' maxDist 10, road 8 away and pavement 2 away, the road is returned. If both are maxDist or
    ''' more away, the input position is returned unchanged.
    ''' </summary>
    Public Shared Function getCloserStreetPavPos(pos As Vector3, maxDist As Double) As Vector3

        Dim roadPos As Vector3 = World.GetNextPositionOnStreet(pos)
        Dim pavPos As Vector3 = World.GetNextPositionOnPavement(pos)
        Dim roadDist As Double = roadPos.DistanceTo(pos)
        Dim pavDist As Double = pavPos.DistanceTo(pos)

        If roadDist < maxDist Then
            Return roadPos
        ElseIf pavDist < maxDist Then
            Return pavPos
        Else
            Return pos
        End If

    End Function
    ''' <summary>
    ''' Damage is applied only when it leaves health at zero or above: health 30 with amount 40 does
    ''' nothing. A ped in a vehicle is first flagged to die in the car and gets 1 as the third
    ''' argument instead of type; any exception is swallowed.
    ''' </summary>
    Public Shared Sub damageChar(p As GTA.Ped, amount As Integer, Optional type As Short = 2)

        Try
            If p.Health - amount >= 0 Then
                If p.CurrentVehicle IsNot Nothing Then
                    GTA.Native.Function.Call("SET_CHAR_FORCE_DIE_IN_CAR", p, 1)
                    GTA.Native.Function.Call("damage_char", p, amount, 1)
                Else
                    GTA.Native.Function.Call("damage_char", p, amount, CInt(type))
                End If
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' The bitmap is written to sFile and read back as bytes, so sFile is overwritten and left on
    ''' disk.
    ''' </summary>
    Shared Sub loadTexture(res As Bitmap, ByRef tex As Texture, sFile As String)
        res.Save(sFile)
        tex = New Texture(File.ReadAllBytes(sFile))

    End Sub

    Public Sub startDebugTimer()
        debugTimers.Add(Now)
    End Sub
    ''' <summary>
    ''' Each label comes from IndexOf, so timers holding an identical DateTime all report the first
    ''' matching index; elapsed time is measured up to the moment of reporting.
    ''' </summary>
    Public Sub reportDebugTimers()
        Dim txt As String = ""
        Dim md As DateTime
        For Each md In debugTimers
            txt = txt & " " & debugTimers.IndexOf(md) & ":" & Now.Subtract(md).TotalMilliseconds
        Next
        debugTimers.Clear()
        debugMsg(txt, 25000, True, True, "")

    End Sub

    ''' <summary>
    ''' Without a controller, the call defers to the game's own key state. With one, the buttons
    ''' depend on whether the player is in a vehicle and on the control scheme. Keys not mapped
    ''' below return False. The return type is implicitly Object.
    ''' </summary>
    Public Function isGameKeyDown(key As GameKey)

        If Not myXBoxControl.usingController() Then
            Return (Game.isGameKeyPressed(key))
        End If

        ' The vehicle and control-scheme natives run at most every 100 ms, so the mapping can lag
        ' a vehicle entry or exit by up to that long.
        If Now.Subtract(timeCheckPlayerVehicle).TotalMilliseconds > 100 Then
            timeCheckPlayerVehicle = Now()
            playerInVehicle = Game.LocalPlayer.Character.CurrentVehicle IsNot Nothing
            usingStandardControls = GTA.Native.Function.Call(Of Boolean)("USING_STANDARD_CONTROLS")
        End If


        ' In a vehicle, Aim and Attack both map to the left bumper, so both read as pressed
        ' together.
        If key = GameKey.Aim Then
            If playerInVehicle Then
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_LEFT, 0))
            ElseIf usingStandardControls Then
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_LEFT, 0))
            Else
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_RIGHT, 0))
            End If
        ElseIf key = GameKey.Attack Then
            If playerInVehicle Then
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_LEFT, 0))
            ElseIf usingStandardControls Then
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_RIGHT, 0))
            Else
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_BUMPER_LEFT, 0) OrElse myXBoxControl.isButtonDown(myXBoxControl.BUTTON_B, 0))
            End If
        ElseIf key = 1091 Then
            'forwards
            If playerInVehicle Then
                If usingStandardControls Then
                    Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_LEFT, 0))
                Else
                    Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_X, 0))
                End If
            Else
                ' Stick data is refreshed before leftSitck is read; any positive Y counts as
                ' pressed, with no dead zone applied here.
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return (myXBoxControl.leftSitck.Y > 0)
            End If
        ElseIf key = 1090 Then
            'backwards
            If playerInVehicle Then
                If usingStandardControls Then
                    Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_TRIGGER_RIGHT, 0))
                Else
                    Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_A, 0))
                End If
            Else
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return (myXBoxControl.leftSitck.Y < 0)
            End If
        ElseIf key = 1092 Then
            'left
            myXBoxControl.UpdateAnalogueSticksData(0)
            Return (myXBoxControl.leftSitck.X < 0)
        ElseIf key = 1093 Then
            'right
            myXBoxControl.UpdateAnalogueSticksData(0)
            Return (myXBoxControl.leftSitck.X > 0)
        ElseIf key = GameKey.Sprint Then
            If playerInVehicle Then
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return (myXBoxControl.leftSitck.Y < 0)
            Else
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_A, 0))
            End If
        ElseIf key = GameKey.Crouch Then
            If playerInVehicle Then
                myXBoxControl.UpdateAnalogueSticksData(0)
                Return (myXBoxControl.leftSitck.Y > 0)
            Else
                Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_STICK_LEFT, 0))
            End If

        ElseIf key = GameKey.EnterCar Then
            Return (myXBoxControl.isButtonDown(myXBoxControl.BUTTON_Y, 0))
        End If

        Return (False)

    End Function


    ''' <summary>
    ''' Called repeatedly; the resolution is re-read so the coefficients follow changes, and the
    ''' debug display is updated on every call.
    ''' </summary>
    Public Sub tick()
        If Now.Subtract(timeWaitTickAgain).TotalMilliseconds > 2000 Then
            timeWaitTickAgain = Now()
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

        debugMsgTick()

    End Sub


    ''' <summary>
    ''' Sets the gun's ammo and then reselects the weapon that was current, so the player's
    ''' selection is restored after the ammo change. When the current id is 0, that weapon is first
    ''' given back with zero ammo through GIVE_DELAYED_WEAPON_TO_CHAR before it is selected.
    ''' </summary>
    Public Sub addGunAmmoButDontChange(p As Ped, gun As Weapon, ammo As Integer)


        Dim selectedWeapon As Integer = p.Weapons.Current

        p.Weapons.Item(gun).Ammo = ammo
        If selectedWeapon = 0 Then
            GTA.Native.Function.Call("GIVE_DELAYED_WEAPON_TO_CHAR", p, selectedWeapon, 0, 1)

            p.Weapons.Item(selectedWeapon).Select()
        Else
            p.Weapons.Item(selectedWeapon).Select()
        End If
    End Sub

    ''' <summary>
    ''' True only when IS_CHAR_ARMED is false for each of the seven arguments 2 to 8 and the bat,
    ''' knife, pool cue and weapon 24 each have ammo below 1. AndAlso stops at the first check that
    ''' shows a weapon.
    ''' </summary>
    Public Shared Function isPedUnarmed(p As Ped) As Boolean
        If Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", p, 2) _
        AndAlso Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", p, 3) _
        AndAlso Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", p, 7) _
        AndAlso Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", p, 5) _
        AndAlso Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", p, 4) _
        AndAlso Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", p, 6) _
        AndAlso Not GTA.Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", p, 8) AndAlso p.Weapons.BaseballBat.Ammo < 1 AndAlso p.Weapons.Knife.Ammo < 1 AndAlso p.Weapons(Weapon.Melee_PoolCue).Ammo < 1 AndAlso p.Weapons(CType(24, Weapon)).Ammo < 1 Then Return (True)

        Return (False)

    End Function

    ''' <summary>
    ''' Falls back to the ground under a point one unit above pos when the street is strictly
    ''' farther than maxDist; with the default 50, a street 60 away is rejected and one exactly 50
    ''' away is kept.
    ''' </summary>
    Public Shared Function getStreetPos(pos As Vector3, Optional maxDist As Double = 50.0) As Vector3
        Dim res As Vector3 = World.GetNextPositionOnStreet(pos)
        If res.DistanceTo(pos) > maxDist Then
            res = getGroundPos(pos + Vector3.WorldUp, False)
        End If
        Return (res)
    End Function

    ''' <summary>
    ''' Same rule as getStreetPos, using the nearest pavement position instead.
    ''' </summary>
    Public Shared Function getPavementPos(pos As Vector3, Optional maxDist As Double = 50.0) As Vector3
        Dim res As Vector3 = World.GetNextPositionOnPavement(pos)
        If res.DistanceTo(pos) > maxDist Then
            res = getGroundPos(pos + Vector3.WorldUp, False)
        End If
        Return (res)
    End Function

    ''' <summary>
    ''' Yields to the game in 5 ms steps until time has passed, so the real wait can run slightly
    ''' past it; zero or a negative value returns at once, and Short caps the wait at 32767 ms.
    ''' </summary>
    Public Shared Sub waitEx(time As Short)

        Dim dtaux = Now()
        While Now.Subtract(dtaux).TotalMilliseconds < time
            Game.WaitInCurrentScript(5)
        End While
    End Sub

    ''' <summary>
    ''' The native writes the new blip into blipPointer, which is then returned as the function's
    ''' Blip result.
    ''' </summary>
    Public Function attachBlipToCoord(pos As Vector3) As Blip
        Dim blipPointer As GTA.Native.Pointer = New GTA.Native.Pointer(GetType(Blip))
        GTA.Native.Function.Call("ADD_BLIP_FOR_COORD", pos.X, pos.Y, pos.Z, blipPointer)
        Return blipPointer


    End Function


    ''' <summary>
    ''' Parses text such as "X:1.5 Y:2 Z:3" in any case. A trailing space is added so the last value
    ''' has a terminator. For "x:1.5 y:2 z:3 ", "x:" is at 0 and the next space at 5, so
    ''' Substring(2, 4) is "1.5 ", which trims to 1.5. A missing tag keeps that axis from vDefault.
    ''' The value must directly follow the colon: in "x: 1" the terminator is the space right after
    ''' it, the substring trims to empty, and CSng throws.
    ''' </summary>
    Public Shared Function StringToVector3(s As String, vDefault As Vector3) As Vector3

        s = s.ToLower & " "

        Dim res As Vector3 = vDefault
        Dim iIni As Short = s.IndexOf("x:")
        Dim iEnd As Short = s.IndexOf(" ", iIni + 1)

        If iIni > -1 AndAlso iIni < iEnd Then
            res.X = CSng(s.Substring(iIni + 2, iEnd - iIni - 1).Trim())
        End If

        iIni = s.IndexOf("y:")
        iEnd = s.IndexOf(" ", iIni + 1)

        If iIni > -1 AndAlso iIni < iEnd Then
            res.Y = CSng(s.Substring(iIni + 2, iEnd - iIni - 1).Trim())
        End If

        iIni = s.IndexOf("z:")
        iEnd = s.IndexOf(" ", iIni + 1)

        If iIni > -1 AndAlso iIni < iEnd Then
            res.Z = CSng(s.Substring(iIni + 2, iEnd - iIni - 1).Trim())
        End If

        Return (res)

    End Function


    ''' <summary>
    ''' Returns False for negative health, or True at once if the ped already sits in v. Otherwise
    ''' the ped's tasks are cleared, a task warp into the driver seat is tried, and after timeOut ms
    ''' WARP_CHAR_INTO_CAR is tried if needed. The total wait can reach twice timeOut, and any
    ''' exception returns False.
    ''' </summary>
    Public Shared Function warpCharToVeh(p As Ped, v As Vehicle, Optional timeOut As Short = 100) As Boolean

        Try


            If p.Health < 0 Then
                Return (False)
            End If

            If p.CurrentVehicle = v AndAlso p.isSittingInVehicle() Then
                Return (True)
            End If


            p.Task.ClearAllImmediately()
            p.Task.WarpIntoVehicle(v, VehicleSeat.Driver)
            waitEx(timeOut)


            If p.CurrentVehicle <> v OrElse Not p.isSittingInVehicle() Then

                GTA.Native.Function.Call("WARP_CHAR_INTO_CAR", p, v)
                waitEx(timeOut)
            End If

            Return (p.CurrentVehicle = v AndAlso p.isSittingInVehicle())

        Catch
        End Try

        Return (False)
    End Function

    ''' <summary>
    ''' Takes the ground point dist units opposite the camera's view direction (15 by default), then
    ''' triggers collisions there before returning it.
    ''' </summary>
    Public Shared Function getCreationPos(Optional dist As Double = 15.0) As Vector3
        Dim res As Vector3 = getGroundPos(Game.CurrentCamera.Position - Game.CurrentCamera.Direction * dist, False)
        World.TriggerCollisionsAt(res)
        Return (res)

    End Function

    ''' <summary>
    ''' The buffer is reset to 0 so a native that writes nothing yields 0. The raw value is divided
    ''' by 1,000,000, so a raw 2,000,000 returns 2.0.
    ''' </summary>
    Public Shared Function getObjectHealth(o As GTA.Object) As Single

        If objectHealthPointer Is Nothing Then objectHealthPointer = New GTA.Native.Pointer(GetType(Single))

        objectHealthPointer.SetValue(0)

        GTA.Native.Function.Call("GET_OBJECT_HEALTH", o, objectHealthPointer)

        Return CSng(objectHealthPointer.Value / 1000000)

    End Function

    ''' <summary>
    ''' Uses the same shared buffer as getObjectHealth but returns the raw value without scaling.
    ''' </summary>
    Public Shared Function getObjectMass(o As GTA.Object) As Single

        If objectHealthPointer Is Nothing Then objectHealthPointer = New GTA.Native.Pointer(GetType(Single))


        objectHealthPointer.SetValue(0)

        GTA.Native.Function.Call("GET_OBJECT_MASS", o, objectHealthPointer)

        Return (objectHealthPointer.Value)

    End Function

    ''' <summary>
    ''' Moves actual toward desired and never past it. If percCoef is nonzero, it moves that
    ''' fraction of the remaining gap: 0 toward 10 with 0.25 gives 2.5. Otherwise it moves a fixed
    ''' step coef: 9 toward 10 with step 2 gives 11, clamped to 10. Equal values come back
    ''' unchanged.
    ''' </summary>
    Public Shared Function Lerp(actual As Double, desired As Double, coef As Double, Optional percCoef As Double = 0.0) As Double

        If percCoef <> 0 Then
            If actual < desired Then
                actual = actual + ((desired - actual) * percCoef)
                If actual > desired Then
                    actual = desired
                End If
            Else
                actual = actual - ((actual - desired) * percCoef)
                If actual < desired Then
                    actual = desired
                End If
            End If
        ElseIf actual < desired Then
            actual = actual + coef
            If actual > desired Then
                actual = desired
            End If
        ElseIf actual > desired Then
            actual = actual - coef
            If actual < desired Then
                actual = desired
            End If
        End If

        Return (actual)
    End Function


End Class
