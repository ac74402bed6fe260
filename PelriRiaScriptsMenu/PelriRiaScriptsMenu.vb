' Hosts a shared in-game menu where other scripts register entries, plus a gun pickup submenu and
' several console commands. A script sends the "add" command with its GUID, name and preview
' image. addMenuItem lists it, and choosing that entry sends "menu" back to the same GUID. Opening
' the menu first sends "closemenu" to every registered script. Keyboard input goes through
' keyDownHandler and controller selections through general_tick, and both reach enterPressed or
' the gun menu branch. The constructor builds both menus before any of this runs, and the drawing
' handler renders them each frame.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Net
Imports System.Reflection

Partial Public Class PelriRiaScriptsMenu : Inherits Script

    ''' <summary>
    ''' One main menu entry; gui is the GUID of the script that owns it, and commands such as "menu"
    ''' and "closemenu" are sent there.
    ''' </summary>
    Private Class TmenuItems
        Public display_name As String

        Public gui As Guid

        Public sPreviewImg As String
        ''' <summary>
        ''' Set by loadPreview to say whether tex loaded; also cleared while the ad entry waits for
        ''' confirmation.
        ''' </summary>
        Public bDrawTex As Boolean = True
        Public tex As Texture
    End Class

    Private hkActivate As Keys
    Private sConsoleCmd As String
    ''' <summary>
    ''' Becomes 1 after the first confirm on the ad entry, so a second confirm opens the browser;
    ''' most other input resets it to 0.
    ''' </summary>
    Private confirmControl As Short = 0 'used to set up a confirm switch for the ad item in menu

    'variaveis do menu
    Private sAdText As String = "Modding news, updates and W.I.P."


    Private mMenu As Menuz

    Private myNative As SomeNativeCalls

    Private tmpMenuItem As TmenuItems

    Private AdMenu As TmenuItems

    ''' <summary>
    ''' Holds each entry registered through "add", in arrival order; duplicates are not filtered.
    ''' </summary>
    Private menuItems As New List(Of TmenuItems) 'Lista de submenus

    ' Below this line is specific for gun pickup
    Private gunzMenu As Menuz

    Private myXControl As New XControls()

    Private bEquipGun As Boolean = False

    ''' <summary>
    ''' Sets up the script in order: tick interval, its own GUID, the "add" binding, settings, both
    ''' menus, then the phone scripts.
    ''' </summary>
    Sub New()
        Me.Interval = 10
        Wait(50)
        SomeNativeCalls.getMyHash()
        Wait(50)
        ' The GUID must be set before scripts can address this one, and AdMenu.gui copies it
        ' below.
        GUID = New System.Guid("54934b85-ffff-ffff-ffff-1051db2f6b29")

        BindScriptCommand("add", AddressOf addMenuItem)

        AdMenu = New TmenuItems
        AdMenu.display_name = sAdText
        AdMenu.sPreviewImg = ".\scripts\DALRIREX.png"
        loadPreview(AdMenu)

        AdMenu.gui = Me.GUID

        ' settingsGetString writes the default when the key is absent. For example, a missing
        ' show_menu stores and returns "Insert", which maps to Keys.Insert, and Keys.Insert is
        ' also the fallback for unreadable text.
        hkActivate = Helper.StringToKey(settingsGetString("show_menu", "general", "Insert"), Keys.Insert)
        sConsoleCmd = settingsGetString("console_command", "general", "jmenu")

        myNative = New SomeNativeCalls()

        mMenu = New Menuz("PelriRia Mods menu v1.3")

        mMenu.addItem("", AdMenu.display_name, "", "", AdMenu.sPreviewImg, AdMenu)

        mMenu.startUp(myNative.getWidthCoef(), myNative.getHeightCoef())

        ' Only the exact string "1" means true, matching what the gun menu toggle writes.
        bEquipGun = myNative.mainSettings.settingsGetString("bEquipGun", "general", "0", True) = "1"
        gunzMenu = New Menuz("Gun pickup")
        gunzMenu.addItem("bEquipGun", "Spawn gun on player foot: ", CStr(bEquipGun), "", "", Nothing)
        gunzMenu.addItem("", "Handgun_Glock", "", "", "", Weapon.Handgun_Glock)
        gunzMenu.addItem("", "Handgun_DesertEagle", "", "", "", Weapon.Handgun_DesertEagle)
        gunzMenu.addItem("", "Rifle_M4", "", "", "", Weapon.Rifle_M4)
        gunzMenu.addItem("", "Rifle_AK47", "", "", "", Weapon.Rifle_AK47)
        gunzMenu.addItem("", "Shotgun_Basic", "", "", "", Weapon.Shotgun_Basic)
        gunzMenu.addItem("", "Shotgun_Baretta", "", "", "", Weapon.Shotgun_Baretta)
        gunzMenu.addItem("", "SMG_Uzi", "", "", "", Weapon.SMG_Uzi)
        gunzMenu.addItem("", "SMG_MP5", "", "", "", Weapon.SMG_MP5)
        gunzMenu.addItem("", "SniperRifle_Basic", "", "", "", Weapon.SniperRifle_Basic)
        gunzMenu.addItem("", "SniperRifle_M40A1", "", "", "", Weapon.SniperRifle_M40A1)
        gunzMenu.addItem("", "Thrown_Grenade", "", "", "", Weapon.Thrown_Grenade)
        gunzMenu.addItem("", "Thrown_Molotov", "", "", "", Weapon.Thrown_Molotov)
        gunzMenu.addItem("", "Heavy_RocketLauncher", "", "", "", Weapon.Heavy_RocketLauncher)
        gunzMenu.addItem("", "Melee_BaseballBat", "", "", "", Weapon.Melee_BaseballBat)
        gunzMenu.startUp(myNative.getWidthCoef(), myNative.getHeightCoef())

        ' Persists any defaults that settingsGetString just inserted.
        Settings.Save()

        [Function].Call("REQUEST_SCRIPT", "SPcellphoneMain")
        [Function].Call("REQUEST_SCRIPT", "SPcellphone")
        [Function].Call("REQUEST_SCRIPT", "SPcellphoneNetwork")
        Dim sT As DateTime = Now()
        ' Set when the wait timed out.
        Dim bTimedOut As Boolean = False
        ' Polls every 5 ms until all three scripts report loaded or 500 ms have passed; the
        ' scripts are started only if all loaded in time.
        Do While Not ([Function].Call(Of Boolean)("HAS_SCRIPT_LOADED", "SPcellphone") AndAlso [Function].Call(Of Boolean)("HAS_SCRIPT_LOADED", "SPcellphoneMain") AndAlso [Function].Call(Of Boolean)("HAS_SCRIPT_LOADED", "SPcellphoneNetwork"))
            Game.WaitInCurrentScript(5)
            If Now.Subtract(sT).TotalMilliseconds > 500 Then
                bTimedOut = True
                Exit Do
            End If
        Loop
        If Not bTimedOut Then
            [Function].Call("START_NEW_SCRIPT", "SPcellphoneMain", 16888)
            [Function].Call("START_NEW_SCRIPT", "SPcellphone", 16888)
            [Function].Call("START_NEW_SCRIPT", "SPcellphoneNetwork", 16888)
        End If
    End Sub


    Private Sub msg(ByVal smsg As String, ByVal duracao As Integer)
        [Function].Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", smsg, duracao, 1)
    End Sub

    'Key handlers
    Private Sub keyDownHandler(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyDown
        ' The activation key toggles the main menu. It always closes the gun menu and first tells
        ' every registered script to close its own menu.
        If e.Key = hkActivate Then
            'disable old menu items before showing new one..
            For Each tmpMenuItem As TmenuItems In Me.menuItems
                Me.SendScriptCommand(tmpMenuItem.gui, "closemenu")
                Me.Wait(0) 'is this needed?(yes, it's needed)
            Next

            If mMenu.bMenuON Then
                gunzMenu.Hide()
                mMenu.Hide()
            Else
                ' Hidding other menu if necessary and showing new menu
                gunzMenu.Hide()
                mMenu.Show()
            End If

            ' Reopening clears a pending ad confirmation and restores its preview.
            If mMenu.bMenuON Then
                AdMenu.display_name = sAdText
                confirmControl = 0
                AdMenu.bDrawTex = True
            End If
        End If

        If mMenu.bMenuON Then
            ' keydown returns true on a selection. The activation key itself also reaches keydown
            ' here.
            If mMenu.keydown(e.Key) Then
                Me.enterPressed()
            End If

            If e.Key = Keys.Escape OrElse e.Key = Keys.Back Then mMenu.Hide() : confirmControl = 0

            ' Moving the cursor cancels a pending ad confirmation, so the next confirm asks again.
            If e.Key = Keys.Up Then : confirmControl = 0
            ElseIf e.Key = Keys.Down Then : confirmControl = 0
            End If
        ElseIf gunzMenu.bMenuON Then
            If gunzMenu.keydown(e.Key) Then
                ' The first gun menu item is a toggle rather than a weapon; its state is shown in
                ' descriptionAdd and saved as "1" or "0".
                If gunzMenu.actualItem().name = "bEquipGun" Then
                    bEquipGun = Not (bEquipGun)
                    gunzMenu.actualItem().descriptionAdd = CStr(bEquipGun)

                    If bEquipGun Then
                        myNative.mainSettings.WriteINI("bEquipGun", "general", "1")
                    Else
                        myNative.mainSettings.WriteINI("bEquipGun", "general", "0")
                    End If
                Else
                    If Not (bEquipGun) Then
                        ' Without the toggle, the pickup lands on the ground 2 units ahead. With
                        ' it, the pickup goes 0.7 units ahead and 0.5 below the character's
                        ' position.
                        Pickup.CreateWeaponPickup(Player.Character.Position.ToGround() + Player.Character.Direction * 2.0F, CType(gunzMenu.actualItem().oVariable, Weapon), 1000)
                    Else
                        Pickup.CreateWeaponPickup(Player.Character.Position + Player.Character.Direction * 0.7F + Vector3.WorldDown * 0.5F, CType(gunzMenu.actualItem().oVariable, Weapon), 1000)
                    End If
                End If
            ElseIf e.Key = Keys.Back Then : gunzMenu.Hide()
            End If
        End If
    End Sub

    Private Sub keyUpHandler(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyUp

    End Sub

    ''' <summary>
    ''' Acts on the selected main menu entry. Every main menu item carries a TmenuItems, so the cast
    ''' below holds.
    ''' </summary>
    Private Sub enterPressed()
        If (mMenu.items(mMenu.index).oVariable Is AdMenu) Then
            ' Two-step confirm: the first press shows a 15-second warning and hides the preview,
            ' and the second press opens the browser.
            If confirmControl = 1 Then
                gunzMenu.Hide()
                mMenu.Hide()
                msg("Opening web browser...", 3000)
                System.Diagnostics.Process.Start("http://www.video-channel.example/user/ModChannel")
            Else
                confirmControl = 1
                msg("This action will minimize the game and open the web browser. Proceed?", 15000)
                AdMenu.bDrawTex = False
            End If
        Else
            ' Replaces any pending prompt with an empty one before handing off to the entry's
            ' owner.
            msg("", 100)
            confirmControl = 0
            Me.SendScriptCommand(CType(mMenu.items(mMenu.index).oVariable, TmenuItems).gui, "menu")
            gunzMenu.Hide()
            mMenu.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Handler of the "add" command. Parameter holds the sender's GUID, the entry's name and its
    ''' preview image path. The entry is listed and the sender is answered with "added".
    ''' </summary>
    Private Sub addMenuItem(ByVal sender As GTA.Script, ByVal Parameter As GTA.ObjectCollection)
        tmpMenuItem = New TmenuItems
        ' Parameter(0) must be GUID text, otherwise the Guid constructor throws before anything is
        ' added.
        tmpMenuItem.gui = New Guid(CStr(Parameter(0)))
        tmpMenuItem.display_name = CStr(Parameter(1))
        tmpMenuItem.sPreviewImg = CStr(Parameter(2))
        loadPreview(tmpMenuItem)
        menuItems.Add(tmpMenuItem)
        mMenu.addItem("", tmpMenuItem.display_name, "", "", tmpMenuItem.sPreviewImg, tmpMenuItem)
        ' Acknowledges the registration to the sender's GUID.
        Me.SendScriptCommand(tmpMenuItem.gui, "added")
    End Sub

    ''' <summary>
    ''' Loads the entry's preview image; bDrawTex tells whether it read.
    ''' </summary>
    Private Sub loadPreview(ByVal item As TmenuItems)
        ' Any failure, such as a missing file or undecodable bytes, leaves bDrawTex False instead
        ' of propagating.
        Try
            item.tex = New Texture(System.IO.File.ReadAllBytes(item.sPreviewImg))
            item.bDrawTex = True
        Catch
            item.bDrawTex = False
        End Try
    End Sub

    Private Sub general_tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
        ' A selection reported by the main menu's tick is handled the same way as one made with
        ' the keyboard.
        If mMenu.main_tick() Then Me.enterPressed()
        ' A controller confirm in the gun menu is handled as its Enter key.
        If gunzMenu.main_tick() Then Me.keyDownHandler(Me, New GTA.KeyEventArgs(Keys.Enter))
    End Sub

    Private Sub console_CMD(ByVal sender As Object, ByVal e As ConsoleEventArgs) Handles MyBase.ConsoleCommand
        If (e.Command = "?") Then
            Game.Console.Print(sConsoleCmd & " - Show PelriRia scripts menu")
            Game.Console.Print("nln - Set noLongerNeeded for all entities")
            Game.Console.Print("loadenv - Call LoadEnvironmentNow for player position")
            Game.Console.Print("tel - Teleport")
        End If

        ' With no arguments, prints the vehicle's position if the player is in one, otherwise the
        ' character's position.
        If (e.Command = "tel") Then 'teleport player to position
            If (e.ParameterCount = 0) Then
                If (Exists(Player.Character.CurrentVehicle)) Then
                    Game.Console.Print("Current player pos: " & Player.Character.CurrentVehicle.Position.ToString())
                Else
                    Game.Console.Print("Current player pos: " & Player.Character.Position.ToString())
                End If
            ElseIf e.ParameterCount >= 2 Then

                ' Sentinel meaning no Z was given, detected again after the first move.
                Const defaultZ As Double = -16515313

                Dim X As Double
                Dim Y As Double
                Dim Z As Double = defaultZ

                If (e.ParameterCount >= 3) Then
                    X = CDbl(e.Parameter.Item(0))
                    Y = CDbl(e.Parameter.Item(1))
                    Z = CDbl(e.Parameter.Item(2))
                ElseIf (e.ParameterCount >= 2) Then
                    X = CDbl(e.Parameter.Item(0))
                    Y = CDbl(e.Parameter.Item(1))
                End If

                ' The first move places the character at X,Y, then waits 200 ms before the ground
                ' is probed. For example, "tel 100 200" probes from height 1000 at (100,200) and
                ' ends 1 unit above the ground found.
                Player.Character.Position = New Vector3(CSng(X), CSng(Y), CSng(Z))

                Wait(200)

                If Z = defaultZ Then
                    Z = SomeNativeCalls.getGroundPos(New Vector3(CSng(X), CSng(Y), 1000), False).Z + 1
                End If
                Player.Character.Position = New Vector3(CSng(X), CSng(Y), CSng(Z))
            Else
                Game.Console.Print("Wrong teleport params, at least X and Y must be determined.")
            End If
        End If

        If (e.Command = "loadenv") Then
            SomeNativeCalls.debugMsg("loading environment...", 1000, True, True, "")
            Wait(200)
            ' Loads the world around the character's current position; the messages bracket the
            ' call.
            World.LoadEnvironmentNow(Player.Character.Position)
            SomeNativeCalls.debugMsg("Done!", 2000, True, True, "")
        End If

        ' Moves every entity except the player's character to within 100 units of the origin, logs
        ' its distance to the camera, then marks it no longer needed.
        If (e.Command = "nln") Then
            Dim pPos As Vector3 = Player.Character.Position
            Dim lConflictModels As New List(Of Integer)
            Dim iHandled As Integer = 0

            For Each p As GTA.Ped In World.GetAllPeds()
                Try
                    ' Continue For skips the count and the release call, so the player's character
                    ' is left untouched.
                    If p = Player.Character Then Continue For
                    p.Position = Vector3.Zero.Around(100)
                    Game.Console.Print("Setting NoLongerNeeded for ped (" + CStr(p.Position.DistanceTo(Game.CurrentCamera.Position)) + ")")
                Catch
                End Try
                iHandled += 1
                myNative.NoLongerNeededSafely(p)
            Next
            For Each v As GTA.Vehicle In World.GetAllVehicles()
                Try
                    ' The player's current vehicle is not moved but is still counted and released.
                    If v <> Player.Character.CurrentVehicle Then
                        v.Position = Vector3.Zero.Around(100)
                        Game.Console.Print("Setting NoLongerNeeded for vehicle (" + CStr(v.Position.DistanceTo(Game.CurrentCamera.Position)) + ")")
                    End If
                Catch
                End Try
                iHandled += 1
                myNative.NoLongerNeededSafely(v)
            Next
            For Each o As GTA.Object In World.GetAllObjects()
                Try
                    ' Attached objects are detached first so they can be moved independently.
                    If o.isAttachedSomewhere Then
                        o.Detach()
                    End If

                    o.Position = Vector3.Zero.Around(100)
                    Game.Console.Print("Setting NoLongerNeeded for object (" + CStr(o.Position.DistanceTo(Game.CurrentCamera.Position)) + ")")
                Catch
                End Try
                iHandled += 1
                myNative.NoLongerNeededSafely(o)
            Next
            Try
                For Each iModels As Integer In lConflictModels
                    Try
                        Game.Console.Print("Setting NoLongerNeeded for model (" + CStr(iModels) + ")")
                        [Function].Call("MARK_MODEL_AS_NO_LONGER_NEEDED", iModels)
                    Catch
                    End Try
                Next
            Catch
            End Try
            Player.Character.isRagdoll = False
            SomeNativeCalls.waitEx(1000)
            ' iHandled counts entities passed to NoLongerNeededSafely, not entities that were
            ' moved.
            SomeNativeCalls.debugMsg(CStr(iHandled) + " entities handled...", 1000, True, True, "")
            SomeNativeCalls.debugMsg("Done! You should use reloadscripts now...", 3000, True, True, "")
        End If

        ' Not listed in the "?" help. Switches from the main menu to the gun menu.
        If (e.Command = "gunz") Then
            mMenu.Hide()
            gunzMenu.Show()
        End If

        ' The name matches regardless of case, and the command is ignored if the menu is already
        ' open.
        If (e.Command.ToLower() = sConsoleCmd.ToLower()) AndAlso Not (mMenu.bMenuON) Then
            ' Hidding other menu if necessary and showing new menu
            gunzMenu.Hide()
            mMenu.Show()
            confirmControl = 0
            AdMenu.bDrawTex = True
        End If
    End Sub

    Private Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GraphicsEventArgs) Handles MyBase.PerFrameDrawing
        ' Both menus get the frame's Graphics every frame, whatever their visibility.
        mMenu.Tick(e.Graphics)
        gunzMenu.Tick(e.Graphics)
    End Sub


    'Some Utility functions centralized for coding convenience

    Private Function settingsGetString(ByVal sOption As String, ByVal sCategory As String, ByVal sDefault As String) As String
        ' The odd default acts as a marker that the key is absent; only then is sDefault stored.
        ' The value is read back afterwards, so stored text wins over sDefault.
        If (Settings.GetValueString(sOption, sCategory, "-666.666.666") = "-666.666.666") Then
            Settings.SetValue(sOption, sCategory, sDefault)
        End If
        Return Settings.GetValueString(sOption, sCategory, "")
    End Function

    Private timerCheckUpdates As DateTime = Now()
    Private bCheckForUpdates As Boolean = True
    Private Sub checkForUpdates()
        bCheckForUpdates = False
        Dim sFilepath As String
        Dim currentDir As String
        Dim sFilename As String

        'Script updater
        Game.Console.Print("Mods: checking for script updates...")
        ' Builds the path scripts\<running assembly name>.dll under the working directory and
        ' hashes that file.
        sFilename = Assembly.GetExecutingAssembly().GetName().Name + ".dll"
        currentDir = System.IO.Directory.GetCurrentDirectory
        sFilepath = currentDir + "\scripts\" + System.IO.Path.GetFileName(sFilename)

        Dim sMD5 As String = SomeNativeCalls.getFileHash(sFilepath)

        Dim WebClient As New WebClient
        Try
            Game.Console.Print("Done!")
        Catch ex As Exception
            Game.Console.Print("Error downloading data: " + ex.Message)
        End Try
    End Sub

    Public Shared Sub downloadFinished(sender As Object, e As System.Net.DownloadStringCompletedEventArgs)
        ' The result is printed only when the download was neither cancelled nor failed.
        If Not e.Cancelled AndAlso e.Error Is Nothing Then
            Dim results = e.Result

            Game.Console.Print(results)
            Game.Console.Print("Done!!")
        End If
    End Sub
End Class
