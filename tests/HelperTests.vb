Imports System.Reflection
Imports GTA

''' <summary>
''' The helper library (SomeNativeCalls, XControls) as each part carries it: this file is compiled
''' into both test projects, so each runs it against its own part's copy.
''' </summary>
Public Class HelperTests

    ''' <summary>
    ''' The assembly holding SomeNativeCalls. Each GameFolder made from it copies it into scripts
    ''' and resets its Shared fields, so every test starts from the fields' first values.
    ''' </summary>
    Private Shared ReadOnly Part As Assembly = GetType(SomeNativeCalls).Assembly

    ''' <summary>Draws a message's frames, as a script does in PerFrameDrawing.</summary>
    Public Class MessageDrawer
        Inherits Script
        ''' <summary>
        ''' Tick runs once per PerFrameDrawing event, so a Display call can be checked frame by
        ''' frame through the host's "frame" command.
        ''' </summary>
        Public ReadOnly Message As New SomeNativeCalls.TDisplayMsg()
        Public Sub New()
            AddHandler PerFrameDrawing, Sub(s, e) Message.Tick(e)
        End Sub
    End Class

    ''' <summary>
    ''' Each call gives a new temp folder with the host started. Tests wrap it in Using so that
    ''' Dispose restores the working folder and deletes the folder.
    ''' </summary>
    Private Shared Function Started() As GameFolder
        Return New GameFolder(Part)
    End Function

    ''' <summary>
    ''' Gives the list that LoadWeaponCfg fills, so the assertions can read its entries.
    ''' </summary>
    Private Shared Function Weapons(ByVal n As SomeNativeCalls) As List(Of SomeNativeCalls.TWeaponsCfg)
        Return n.weaponsConfig
    End Function

    <Fact>
    Public Sub WeaponInfoFromTheGameFileOrTheEmbeddedCopy()
        Using g As GameFolder = Started()
            Dim n As New SomeNativeCalls()
            ' The folder has no common\data\weaponinfo.xml yet. The loader therefore uses its
            ' embedded copy, writes it to scripts\tmpweaponinfo.xml, and that copy yields one
            ' weapon, w_glock.
            n.LoadWeaponCfg()
            Assert.Equal({"w_glock"}, Weapons(n).Select(Function(w) w.sModel))
            Assert.True(File.Exists(IO.Path.Combine(g.Path, "scripts", "tmpweaponinfo.xml")))

            ' Once this game file exists, a new loader reads it instead. BROKEN has no slot and is
            ' left out, so only PISTOL and GRENADE remain, in file order.
            Directory.CreateDirectory(IO.Path.Combine(g.Path, "common", "data"))
            File.WriteAllText(IO.Path.Combine(g.Path, "common", "data", "weaponinfo.xml"),
                "<weaponinfo><weapon type=""PISTOL""><data slot=""HANDGUN"" timebetweenshots=""300"" /><assets model=""w_glock"" /><anim group=""gun@handgun"" /></weapon>" &
                "<weapon type=""BROKEN""><data timebetweenshots=""100"" /></weapon>" &
                "<weapon type=""GRENADE""><data slot=""THROWN"" /><assets model=""w_grenade"" /></weapon></weaponinfo>")
            Dim n2 As New SomeNativeCalls()
            n2.LoadWeaponCfg()
            Assert.Equal({"PISTOL", "GRENADE"}, Weapons(n2).Select(Function(w) w.name))
            ' GRENADE has no timebetweenshots attribute, so its timeShots comes out as 1000, while
            ' PISTOL keeps the file's 300.
            Assert.Equal({300.0, 1000.0}, Weapons(n2).Select(Function(w) w.timeShots))
            Assert.Equal("gun@handgun", Weapons(n2)(0).animSet)

            Dim player As Ped = Game.LocalPlayer.Character
            ' getPedWeaponConfig matches the ped's current weapon against the loaded entries.
            ' Unarmed has no entry, so it returns Nothing.
            player.Weapons(Weapon.Thrown_Grenade).Select()
            Assert.Equal("GRENADE", n2.getPedWeaponConfig(player).name)
            player.Weapons.Unarmed.Select()
            Assert.Null(n2.getPedWeaponConfig(player))
        End Using
    End Sub

    <Fact>
    Public Sub SoundPlayersStopAtTheMissingAudioDevice()
        Using g As GameFolder = Started()
            Dim n As New SomeNativeCalls()
            ' A path to a file that doesn't exist makes the constructor throw.
            Assert.ThrowsAny(Of Exception)(Function() New SomeNativeCalls.NIBSoundPlayer(".\Scripts\none.wav", "a1"))
            ' Writes the embedded "land" sound to disk so the player below has a real file to
            ' open.
            SomeNativeCalls.saveResourceToDisk("land", ".\Scripts\land.wav")
            ' With no audio device, the player still keeps its alias and reports a length of 0
            ' instead of throwing.
            Dim free As New SomeNativeCalls.NIBSoundPlayer(".\Scripts\land.wav", "a1")
            Assert.Equal("a1", free.sAlias)
            Assert.Equal(0, free.getLength())
            ' Making a player writes defaults into an ini named after the assembly with ".net"
            ' removed, including bUseNaudio2=0 and NAudioVolume=1.5.
            Dim ini As String = g.ReadFile("scripts/" & Part.GetName().Name.Replace(".net", "") & ".ini")
            Assert.Contains("bUseNaudio2=0", ini)
            Assert.Contains("NAudioVolume=1.5", ini)
            ' NIBSoundAliasList is private and Shared. Once "taken" is in it, a new player asking
            ' for that alias gets a Nothing sAlias, so aliases stay unique.
            Dim aliases = DirectCast(GetType(SomeNativeCalls).GetField("NIBSoundAliasList", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), List(Of String))
            aliases.Add("taken")
            Assert.Null(New SomeNativeCalls.NIBSoundPlayer(".\Scripts\land.wav", "taken").sAlias)
            ' With bUseNaudio2 set to 1, the next player takes the NAudio path. That path logs
            ' "Error loading NAudio player" to the host output rather than throwing.
            n.mainSettings.WriteINI("bUseNaudio2", "general", "1")
            Dim nPlayer As New SomeNativeCalls.NIBSoundPlayer(".\Scripts\land.wav", "a2")
            Assert.Contains("Error loading NAudio player", Host.Output)
        End Using
    End Sub

    <Fact>
    Public Sub SoundIdsAreReusedOldestFirst()
        Using g As GameFolder = Started()
            ' With no idle ids stored, each call hands out a new id.
            Dim a As Integer = SomeNativeCalls.getSoundID()
            Dim b As Integer = SomeNativeCalls.getSoundID()
            Assert.NotEqual(a, b)
            ' The stores are b, a, b, and the gets return b, then a, then a fresh id. So the queue
            ' is oldest first, and a second store of an id already waiting is dropped.
            SomeNativeCalls.storeIdleSoundID(b)
            SomeNativeCalls.storeIdleSoundID(a)
            SomeNativeCalls.storeIdleSoundID(b)
            Assert.Equal(b, CInt(SomeNativeCalls.getSoundID()))
            Assert.Equal(a, CInt(SomeNativeCalls.getSoundID()))
            Assert.NotEqual(b, CInt(SomeNativeCalls.getSoundID()))
        End Using
    End Sub

    <Fact>
    Public Sub ObjectsAndVehiclesAreReusedFromThePools()
        Using g As GameFolder = Started()
            Dim o As GTA.Object = Nothing
            ' createObject fills the ByRef variable. hideObject with False only makes the object
            ' invisible and keeps it in the pool for reuse.
            SomeNativeCalls.createObject(o, "cj_box", New Vector3(1, 2, 0))
            Dim first As GTA.Object = o
            SomeNativeCalls.hideObject(o, False)
            Assert.False(first.Visible)
            Dim o2 As GTA.Object = Nothing
            ' The same model asked for again takes the hidden object from the pool, moves it and
            ' shows it again.
            SomeNativeCalls.createObject(o2, "cj_box", New Vector3(5, 5, 0))
            Assert.Same(first, o2)
            Assert.True(o2.Visible)
            ' hideObject with True also clears the caller's variable. The object is gone after the
            ' next tick.
            SomeNativeCalls.hideObject(o2, True)
            Assert.Null(o2)
            g.Run("tick 1")
            Assert.False(first.Exists())

            g.Run("spawn vehicle banshee 3 3 0")
            Dim parked As Vehicle = World.GetAllVehicles()(0)
            Dim v As Vehicle = Nothing
            ' With True, the banshee already in the world is handed out. With False, a new vehicle
            ' is made. A later True call also gets a new one, because the parked car was already
            ' taken.
            Assert.Same(parked, SomeNativeCalls.createVehicle(v, "banshee", Vector3.Zero, True))
            Dim v2 As Vehicle = Nothing
            Assert.NotSame(parked, SomeNativeCalls.createVehicle(v2, "banshee", Vector3.Zero, False))
            Dim v3 As Vehicle = Nothing
            Assert.NotSame(parked, SomeNativeCalls.createVehicle(v3, "banshee", Vector3.Zero, True))
        End Using
    End Sub

    <Fact>
    Public Sub FakeExplosionHurtsPedsAndVehiclesInRange()
        Using g As GameFolder = Started()
            ' GetAllPeds index 0 is the player, so index 1 is the ped 2 units from the blast and
            ' index 2 the one 30 units away, outside the radius of 10.
            g.Run("spawn ped m_y_ped 2 0 0", "spawn ped m_y_ped 30 0 0", "spawn vehicle banshee 0 3 0")
            Dim near As Ped = World.GetAllPeds()(1), far As Ped = World.GetAllPeds()(2)
            ' Peds in the passed list, here the player, are spared. The near ped loses health and
            ' ragdolls, and the vehicle in range is damaged with windows 0 to 4 smashed.
            SomeNativeCalls.AddFakeExplosion(New Vector3(0, 0, 0), 10, 1, "exp_fireball", "", New List(Of Ped) From {Game.LocalPlayer.Character})
            Assert.True(near.Health < 100 AndAlso near.isRagdoll)
            Assert.Equal(100, far.Health)
            Assert.Equal(100, Game.LocalPlayer.Character.Health)
            Assert.True(World.GetAllVehicles()(0).Health < 1000)
            Assert.Contains("windows smashed 0,1,2,3,4", Host.List().Single(Function(l) l.Contains("banshee")))
        End Using
    End Sub

    <Fact>
    Public Sub ScaringCopsRaisesTheWantedLevelOnceASecond()
        Using g As GameFolder = Started()
            Dim n As New SomeNativeCalls()
            g.Run("spawn ped m_y_cop 2 0 0")
            ' the stamp starts when the helper is made: the first call comes a second later
            n.timeWaitScarePedsAgain = Now.AddSeconds(-1.1)
            n.scarePeds(Vector3.Zero, 10, 1)
            Assert.Equal(1, n.getWantedLevel())
            n.scarePeds(Vector3.Zero, 10, 2)
            Assert.Equal(1, n.getWantedLevel())
            Threading.Thread.Sleep(1050)
            n.scarePeds(Vector3.Zero, 10, 2)
            Assert.Equal(2, n.getWantedLevel())
        End Using
    End Sub

    <Fact>
    Public Sub WantedLevelChangesWithAndWithoutDrop()
        Using g As GameFolder = Started()
            Dim n As New SomeNativeCalls()
            Assert.Equal(0, n.getWantedLevel())
            ' By default changeWantedLevel only raises the level, so asking for 1 at level 3 keeps
            ' 3. With False as the second argument, it may drop to 1.
            n.changeWantedLevel(3)
            Assert.Equal(3, n.getWantedLevel())
            n.changeWantedLevel(1)
            Assert.Equal(3, n.getWantedLevel())
            n.changeWantedLevel(1, False)
            Assert.Equal(1, n.getWantedLevel())
        End Using
    End Sub

    <Fact>
    Public Sub DamageThatWouldGoBelowZeroIsSkipped()
        Using g As GameFolder = Started()
            Dim p As Ped = Game.LocalPlayer.Character
            ' A hit that would take health below 0 is skipped entirely: 150 against 100 leaves
            ' 100, while 30 leaves 70.
            SomeNativeCalls.damageChar(p, 150)
            Assert.Equal(100, p.Health)
            SomeNativeCalls.damageChar(p, 30)
            Assert.Equal(70, p.Health)
        End Using
    End Sub

    <Fact>
    Public Sub TextAndNumberConversionsAndAngles()
        ' Reads the text Vector3.ToString writes, and a lone "x:7" with the other axes at 0.
        ' Unreadable text returns the given fallback.
        Assert.Equal(New Vector3(1.5, -2, 3), SomeNativeCalls.StringToVector3(New Vector3(1.5, -2, 3).ToString(), Vector3.Zero))
        Assert.Equal(New Vector3(7, 0, 0), SomeNativeCalls.StringToVector3("x:7", Vector3.Zero))
        Assert.Equal(New Vector3(1, 1, 1), SomeNativeCalls.StringToVector3("nothing", New Vector3(1, 1, 1)))
        Assert.Equal(42, SomeNativeCalls.stringToInt32("42", 0))
        ' "4.2" is not a whole number, so the fallback -1 comes back.
        Assert.Equal(-1, SomeNativeCalls.stringToInt32("4.2", -1))
        Assert.Equal(2.5, SomeNativeCalls.stringToDouble("2.5", 0))
        Assert.Equal(9.0, SomeNativeCalls.stringToDouble("x", 9))
        ' The result is the first heading minus the second, wrapped into the short way round.
        ' 350-10=340 becomes -20, -340 becomes 20, and 170-190 stays -20.
        Assert.Equal(-20.0, SomeNativeCalls.headingDiff(350, 10))
        Assert.Equal(20.0, SomeNativeCalls.headingDiff(10, 350))
        Assert.Equal(-20.0, SomeNativeCalls.headingDiff(170, 190))
        ' With 0.5 as a fourth argument, both directions give the midpoint 5. With three
        ' arguments, the first value moves toward the second by at most the third and stops there:
        ' 9 toward 10 by 3 gives 10.
        Assert.Equal(5.0, SomeNativeCalls.Lerp(10, 0, 1, 0.5))
        Assert.Equal(5.0, SomeNativeCalls.Lerp(0, 10, 1, 0.5))
        Assert.Equal(3.0, SomeNativeCalls.Lerp(0, 10, 3))
        Assert.Equal(10.0, SomeNativeCalls.Lerp(9, 10, 3))
        Assert.Equal(0.0, SomeNativeCalls.Lerp(1, 0, 3))
        ' True when the gap is within the tolerance, inclusive: 22 passes and 23 fails. Negative
        ' values work the same way.
        Assert.True(SomeNativeCalls.closeTo(112, 90, 22))
        Assert.False(SomeNativeCalls.closeTo(113, 90, 22))
        Assert.True(SomeNativeCalls.closeTo(-100, -90, 22))
        ' The characters / \ : < > * | ? are removed, while the space and the dot are kept.
        Assert.Equal("ab c.ini", SomeNativeCalls.correctFileName("a/b\:<>*|? c.ini"))
    End Sub

    <Fact>
    Public Sub ResourcesAndClothesIde()
        Using g As GameFolder = Started()
            SomeNativeCalls.saveResourceToDisk("ollie", ".\Scripts\ollie.wav")
            ' The ollie resource is written out as a RIFF file. A land.wav that already exists is
            ' left untouched.
            Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(IO.Path.Combine(g.Path, "scripts", "ollie.wav")), 0, 4))
            File.WriteAllText(IO.Path.Combine(g.Path, "scripts", "land.wav"), "mine")
            SomeNativeCalls.saveResourceToDisk("land", ".\Scripts\land.wav")
            Assert.Equal("mine", g.ReadFile("scripts/land.wav"))

            Dim ide As String = IO.Path.Combine(g.Path, "pc", "data", "maps", "props", "commercial", "clothes.ide")
            File.WriteAllText(ide, "# clothes" & vbLf & "objs" & vbLf & "skate_1, x" & vbLf & "other" & vbLf & "SKATE_1, X" & vbLf & "end" & vbLf)
            ' Later copies of a line already present are removed, regardless of case, and the
            ' first copy keeps its place.
            SomeNativeCalls.insertLineIntoClothesIDE("skate_1, x")
            Assert.Equal({"# clothes", "objs", "skate_1, x", "other", "end"}, File.ReadAllLines(ide))
            Dim stamp As New DateTime(2020, 1, 1, 0, 0, 0, DateTimeKind.Utc)
            ' With the line present exactly once, the file isn't rewritten, so its write time
            ' stays as set here.
            File.SetLastWriteTimeUtc(ide, stamp)
            SomeNativeCalls.insertLineIntoClothesIDE("skate_1, x")
            Assert.Equal(stamp, File.GetLastWriteTimeUtc(ide))
        End Using
    End Sub

    <Fact>
    Public Sub StoredValuesEncryptAndAWrongKeyGivesZero()
        Using g As GameFolder = Started()
            Dim n As New SomeNativeCalls()
            ' Encrypt and Decrypt use the instance's enPasW and enSalW. Decrypting with other
            ' values gives "0" instead of throwing.
            Dim secret As String = n.Encrypt("1234.5")
            Assert.NotEqual("1234.5", secret)
            Assert.Equal("1234.5", n.Decrypt(secret))
            Dim other As New SomeNativeCalls()
            other.enPasW = "different"
            other.enSalW = "key"
            Assert.Equal("0", other.Decrypt(secret))
        End Using
    End Sub

    <Fact>
    Public Sub GameKeysWithoutAController()
        Using g As GameFolder = Started()
            Dim n As New SomeNativeCalls()
            ' Game keys come from the keyboard: holding W makes MoveForward down. With no
            ' controller attached, isButtonDown returns False.
            Assert.False(n.isGameKeyDown(GameKey.MoveForward))
            g.Run("hold W")
            Assert.True(n.isGameKeyDown(GameKey.MoveForward))
            Assert.False(New XControls().isButtonDown(13))
        End Using
    End Sub

    <Fact>
    Public Sub ScreenMessageLastsItsTime()
        Using g As GameFolder = Started()
            Dim d As New MessageDrawer()
            ' The text is drawn, padded with four spaces, on each of the next three frames, and
            ' nothing is drawn after that.
            d.Message.Display("hello", 60)
            Assert.Equal({"hello    ", "hello    ", "hello    "}, {g.Run("frame")(0), g.Run("frame")(0), g.Run("frame")(0)})
            Assert.Empty(g.Run("frame"))
        End Using
    End Sub

End Class
