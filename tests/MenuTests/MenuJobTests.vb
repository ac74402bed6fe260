Imports GTA

Public Class MenuJobTests

    <Fact>
    Public Sub StartWritesHashFileAndDefaultsAndBuildsBothMenus()
        ' Loading writes one hash file and the ini defaults. Insert opens the main menu, while
        ' "console gunz" opens the gun menu.
        Using g As GameFolder = Started()
            Dim hashes = Directory.GetFiles(IO.Path.Combine(g.Path, "scripts", "Mods.HashList"))
            Assert.Single(hashes)
            Assert.StartsWith("PelriRiaScriptsMenu.net: ", File.ReadAllText(hashes(0)))
            Dim ini As String = g.ReadFile("scripts/PelriRiaScriptsMenu.ini")
            Assert.Contains("show_menu=Insert", ini)
            Assert.Contains("console_command=jmenu", ini)
            Assert.Contains("bEquipGun=0", ini)
            Assert.Equal({"PelriRia Mods menu v1.3", "> Modding news, updates and W.I.P."}, g.Run("key Insert", "frame"))
            Assert.Contains("Gun pickup", g.Run("key Insert", "console gunz", "frame"))
        End Using
    End Sub

    <Fact>
    Public Sub ConfiguredKeyShowsAndHidesTheMenu()
        ' show_menu=F5 replaces Insert, and pressing F5 again hides the menu.
        Using g As GameFolder = Started("[general]" & vbLf & "show_menu=F5" & vbLf)
            Assert.Empty(g.Run("key Insert", "frame"))
            Assert.Contains("PelriRia Mods menu v1.3", g.Run("key F5", "frame"))
            Assert.Empty(g.Run("key F5", "frame"))
        End Using
    End Sub

End Class

''' <summary>Another mod as the menu sees it: registers with "add" and records the commands it gets.</summary>
Public Class FakeMod
    Inherits Script
    ''' <summary>
    ''' Holds the commands in the order they arrive.
    ''' </summary>
    Public ReadOnly Received As New List(Of String)

    Public Sub New()
        ' A fixed GUID lets the menu address this mod. "add" sends the mod's GUID and its display
        ' name to the menu script's GUID.
        GUID = New Guid("11111111-2222-3333-4444-555555555555")
        BindScriptCommand("added", Sub(s, p) Received.Add("added"))
        BindScriptCommand("menu", Sub(s, p) Received.Add("menu"))
        BindScriptCommand("closemenu", Sub(s, p) Received.Add("closemenu"))
        SendScriptCommand("54934b85-ffff-ffff-ffff-1051db2f6b29", "add", GUID.ToString(), "Fake mod", "")
    End Sub
End Class

Public Class MenuCommandTests

    <Fact>
    Public Sub AddListsTheModAnswersAddedAndEnterSendsMenu()
        Using g As GameFolder = Started()
            Dim m As New FakeMod()
            ' After one tick the menu has answered "added". Opening the menu sends "closemenu",
            ' and Down then Enter on the mod closes the menu and sends "menu".
            g.Run("tick 1")
            Assert.Equal({"added"}, m.Received)
            Assert.Contains("Fake mod", g.Run("key Insert", "frame"))
            Assert.Equal({"added", "closemenu"}, m.Received)
            Assert.Empty(g.Run("key Down", "key Enter", "frame").Where(Function(l) l.Contains("PelriRia")))
            Assert.Equal("menu", m.Received.Last())
        End Using
    End Sub

    <Fact>
    Public Sub NewsEntryAsksFirstOpensOnSecondEnterAndMovingDisarms()
        Using g As GameFolder = Started()
            ' The first Enter on the news entry only asks for confirmation. Moving the selection,
            ' or reopening the menu, disarms it, and only a second Enter in a row opens the
            ' browser and closes the menu.
            Dim first = g.Run("key Insert", "key Enter")
            Assert.Contains("[screen] This action will minimize the game and open the web browser. Proceed?", first)
            Dim disarmed = g.Run("key Down", "key Up", "key Enter")
            Assert.DoesNotContain("[screen] Opening web browser...", disarmed)
            Assert.Contains("[screen] This action will minimize the game and open the web browser. Proceed?", disarmed)
            Dim reopened = g.Run("key Insert", "console jmenu", "key Enter")
            Assert.DoesNotContain("[screen] Opening web browser...", reopened)
            Assert.Contains("[screen] Opening web browser...", g.Run("key Enter"))
            Assert.Empty(g.Run("frame"))
        End Using
    End Sub

    <Fact>
    Public Sub HelpAndTheConfiguredConsoleCommandInAnyCase()
        ' The help lists the configured command, the old jmenu no longer opens the menu, and
        ' matching ignores case.
        Using g As GameFolder = Started("[general]" & vbLf & "console_command=mods" & vbLf)
            Assert.Contains("mods - Show PelriRia scripts menu", g.Run("console ?"))
            Assert.Empty(g.Run("console jmenu", "frame"))
            Assert.Contains("PelriRia Mods menu v1.3", g.Run("console MoDs", "frame"))
        End Using
    End Sub

    <Fact>
    Public Sub TeleportWithNoneOneTwoAndThreeNumbers()
        Using g As GameFolder = Started()
            ' With no numbers, tel prints the position, and with one it is rejected. Two numbers
            ' give Z 1, and three set Z as given.
            Assert.Equal({"Current player pos: X:0 Y:0 Z:0.9"}, g.Run("console tel"))
            Assert.Equal({"Wrong teleport params, at least X and Y must be determined."}, g.Run("console tel 5"))
            Assert.Equal({"Current player pos: X:10 Y:20 Z:1"}, g.Run("console tel 10 20", "console tel"))
            Assert.Equal({"Current player pos: X:1 Y:2 Z:3"}, g.Run("console tel 1 2 3", "console tel"))
        End Using
    End Sub

    <Fact>
    Public Sub LoadenvAndNlnReleaseEveryEntityButThePlayer()
        Using g As GameFolder = Started()
            ' loadenv prints each message to the screen and the console. nln handles all three
            ' spawned entities and leaves the player where it was.
            Assert.Equal({"[screen] loading environment...", "loading environment...", "[screen] Done!", "Done!"}, g.Run("console loadenv"))
            Dim out = g.Run("spawn ped m_y_cop 3 3 0", "spawn vehicle banshee 5 5 0", "spawn object cj_bench 2 2 0", "console nln")
            Assert.Contains("3 entities handled...", out)
            Assert.Equal(New Vector3(0, 0, 0.9F), Game.LocalPlayer.Character.Position)
        End Using
    End Sub

    <Fact>
    Public Sub GunzToggleIsSavedAndPickupsAppearAtTheFeetOrAhead()
        Using g As GameFolder = Started()
            ' Enter toggles the gun option to True and saves bEquipGun=1. The keys below spawn a
            ' pickup at the feet (Y 0.7, Z 0.4), toggle back to 0, then spawn one ahead (Y 2).
            g.Run("console gunz", "key Enter")
            Assert.Contains("> Spawn gun on player foot: True", g.Run("frame"))
            Assert.Contains("bEquipGun=1", g.ReadFile("scripts/PelriRiaScriptsMenu.ini"))
            g.Run("key Down", "key Enter", "key Up", "key Enter", "key Down", "key Enter")
            Assert.Contains("bEquipGun=0", g.ReadFile("scripts/PelriRiaScriptsMenu.ini"))
            Dim pickups = Host.List().Where(Function(l) l.Contains("pickup")).ToList()
            Assert.Equal(2, pickups.Count)
            Assert.Contains("pickup Handgun_Glock ammo 1000 at X:0 Y:0.7 Z:0.4", pickups(0))
            Assert.Contains("pickup Handgun_Glock ammo 1000 at X:0 Y:2 Z:0", pickups(1))
        End Using
    End Sub

End Class
