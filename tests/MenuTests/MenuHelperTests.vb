Imports System.Windows.Forms
Imports GTA

''' <summary>The helpers that only the menu part carries, and the classes both parts compile from one file.</summary>
Public Class MenuHelperTests

    <Fact>
    Public Sub SettingsIniWritesMissingKeysOnceAndKeepsStoredValues()
        Using g As New GameFolder(Part)
            ' This ini is the menu's own file in scripts, read back below. With True, a missing
            ' key is written once, and a later default "b" still returns the stored "a". With
            ' False, the default is returned but not written.
            Dim ini As New CustomIniFile("")
            Assert.Equal("a", ini.settingsGetString("s", "general", "a", True))
            Assert.Equal("a", ini.settingsGetString("s", "general", "b", True))
            Assert.Equal("x", ini.settingsGetString("t", "general", "x", False))
            Assert.Equal("", ini.ReadINI("t", "general", ""))
            ini.WriteINI("i", "numbers", "12")
            ini.WriteINI("d", "numbers", "2.5")
            ini.WriteINI("bad", "numbers", "zz")
            ' "zz" can't be parsed, so the default 7 is returned.
            Assert.Equal(12, ini.settingsGetInt32("i", "numbers", 0, True))
            Assert.Equal(7, ini.settingsGetInt32("bad", "numbers", 7, True))
            Assert.Equal(2.5, ini.settingsGetDouble("d", "numbers", 0, True))
            ' Key names are parsed into Keys values: the default K at first, then F7 once it is
            ' stored.
            Assert.Equal(Keys.K, ini.settingsGetKey("k", "hotkeys", Keys.K, True))
            ini.WriteINI("k", "hotkeys", "F7")
            Assert.Equal(Keys.F7, ini.settingsGetKey("k", "hotkeys", Keys.K, True))
            Dim text As String = g.ReadFile("scripts/PelriRiaScriptsMenu.ini")
            ' Key s was asked for twice but written only once.
            Assert.Equal(1, text.Split(ChrW(10)).Count(Function(l) l.StartsWith("s=")))
            Assert.Contains("[numbers]", text)
        End Using
    End Sub

    <Fact>
    Public Sub FileHashesAndTheScriptsHashFile()
        Using g As New GameFolder(Part)
            File.WriteAllBytes(IO.Path.Combine(g.Path, "a.bin"), {1, 2, 3})
            ' The hash is uppercase hex. getMyHash hashes the part's own dll and writes "name:
            ' hash" into scripts/Mods.HashList.
            Assert.Equal("5289DF737DF57326FCDD22597AFB1FAC", SomeNativeCalls.getFileHash(IO.Path.Combine(g.Path, "a.bin")))
            Dim myHash As String = SomeNativeCalls.getMyHash()
            Assert.Equal(SomeNativeCalls.getFileHash(Part.Location), myHash)
            Assert.Equal("PelriRiaScriptsMenu.net: " & myHash, g.ReadFile("scripts/Mods.HashList/PelriRiaScriptsMenu.net.dll_hash.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub MinigunShootsOnlyAfterItsWait()
        Using g As New GameFolder(Part)
            Dim gun As New SomeNativeCalls.TMinigun()
            ' With no obj set, shoot returns False. Once a 200 ms wait has passed, a shot fires,
            ' an immediate second one fails, and after another wait one fires again.
            Assert.False(gun.shoot(New Vector3(0, 10, 0)))
            gun.obj = World.CreateObject("cj_minigun", Vector3.Zero)
            gun.timeWaitShootAgain = 200
            Threading.Thread.Sleep(250)
            Assert.True(gun.shoot(New Vector3(0, 10, 0)))
            Assert.False(gun.shoot(New Vector3(0, 10, 0)))
            Threading.Thread.Sleep(250)
            Assert.True(gun.shoot(New Vector3(0, 10, 0)))
        End Using
    End Sub

    <Fact>
    Public Sub RocketFliesAndExplodesOnTheGround()
        Using g As New GameFolder(Part)
            g.Run("spawn vehicle rhino 0 0 0")
            Dim r As New SomeNativeCalls.TRocket()
            r.carToAttach = World.GetAllVehicles()(0)
            r.Rocket = World.CreateObject(r.sRocketModel, Vector3.Zero)
            r.attachOffset = New Vector3(0, 0, 2)
            ' The rocket sits at the offset above the rhino. A second shoot while it flies returns
            ' False. tick returns True on impact, and the loop caps the flight at 200 ticks.
            r.attach()
            Assert.True(r.shoot(Vector3.Normalize(New Vector3(0, 10, -2))))
            Assert.False(r.shoot(New Vector3(0, 1, 0)))
            Dim exploded As Boolean = False
            For i As Integer = 1 To 200
                g.Run("tick 1")
                If r.tick() Then exploded = True : Exit For
            Next
            Assert.True(exploded)
            Assert.Contains(Host.Output, Function(l) l.StartsWith("[explosion] Rocket"))
            ' The aim points downward, so the rocket comes down near ground level.
            Assert.True(r.explosionPos.Z < 0.5, "it exploded where it hit the ground")
        End Using
    End Sub

    <Fact>
    Public Sub CarColorsByNameAndWantedIncreaseInFractions()
        Using g As New GameFolder(Part)
            Dim n As New SomeNativeCalls()
            ' Colour names must match the enum exactly. "taxiyellow" gives the fallback Black.
            Assert.Equal(ColorIndex.TaxiYellow, n.strToCarColor("TaxiYellow", ColorIndex.Black))
            Assert.Equal(ColorIndex.Black, n.strToCarColor("taxiyellow", ColorIndex.Black))
            ' Two halves added at once still leave level 0. After more than a second, one more
            ' quarter yields level 1.
            n.increaseWanted(0.5)
            n.increaseWanted(0.5)
            Assert.Equal(0, n.getWantedLevel())
            Threading.Thread.Sleep(1050)
            n.increaseWanted(0.25)
            Assert.Equal(1, n.getWantedLevel())
        End Using
    End Sub

    <Fact>
    Public Sub ScreenshotIsSavedAsJpeg()
        Using g As New GameFolder(Part)
            Dim path As String = IO.Path.Combine(g.Path, "shot.jpg")
            Assert.True(SomeNativeCalls.TakeScreenShot(False, path))
            Dim b = File.ReadAllBytes(path)
            ' JPEG data begins with the bytes FF D8.
            Assert.Equal({&HFF, &HD8}, b.Take(2).Select(Function(x) CInt(x)))
        End Using
    End Sub

    <Fact>
    Public Sub DebugListKeepsTheNewest20()
        Using g As New GameFolder(Part)
            Dim n As New SomeNativeCalls()
            For i As Integer = 1 To 25
                SomeNativeCalls.debugListAdd("line " & i)
            Next
            n.tick()
            Dim f = g.Run("frame")
            Assert.Equal(20, f.Count)
            Assert.Equal("line 6", f(0))
            Assert.Equal("line 25", f(19))
        End Using
    End Sub

End Class
