Imports GTA

''' <summary>
''' Integration tests for the grind editor and the board attack, each driven through a fresh
''' GameFolder by scripted keys and ticks.
''' </summary>
Public Class SkateEditorTests

    ''' <summary>The grind editor's find mode, from the main menu.</summary>
    Private Shared Sub FindMode(ByVal g As GameFolder)
        ' The menu is opened by the console command, and three Down presses reach the fourth item.
        ' The 5 ticks after Enter let the mode draw before a caller reads a frame.
        g.Run("tick 40", "console SkateIV", "key Down", "key Down", "key Down", "key Enter", "tick 5")
    End Sub

    <Fact>
    Public Sub NewRailWithTwoPointsIsSavedAndReadBackAfterARestart()
        ' Load is used without Started, so no ini is written first and FindMode's own 40 ticks are
        ' the only wait.
        Using g As New GameFolder(Part)
            g.Load(Part)
            FindMode(g)
            ' N begins a new rail and the left click puts its first point where the player stands.
            g.Run("key N", "key LButton", "tick 2")
            Assert.Contains("Point added...", Texts(g))
            ' A second click without moving lands on the same spot, so it is refused as too close.
            g.Run("key LButton")
            Assert.Contains("Point can't be added, is close to another point...", Texts(g))
            ' Walking forward 40 and then 20 ticks adds two spaced points. Walking back 20 ticks
            ' brings the player onto the last one, which the right click then removes.
            g.Run("hold W", "tick 40", "release W", "key LButton", "hold W", "tick 20", "release W", "key LButton", "hold S", "tick 20", "release S", "key RButton")
            Assert.Contains("Point removed...", Texts(g))
            g.Run("key Enter")
            ' Enter saves the rail, and exactly one STAND_*_grind.ini file must result.
            Dim files = Directory.GetFiles(IO.Path.Combine(g.Path, "scripts", "Skate IV"), "STAND_*_grind.ini")
            Assert.Single(files)
            Dim ini As String = File.ReadAllText(files(0))
            Assert.Contains("[point_1]", ini)
            Assert.DoesNotContain("[point_2]", ini)
            Assert.Contains("Grind edit mode", Texts(g))
            ' a new rail left with no point is not listed: no error in edit or find mode
            Assert.DoesNotContain(g.Run("key N", "tick 110", "key Enter", "tick 2"), Function(l) l.Contains("Exception"))
            ' A rail with a single point is refused on Enter, and the file count below stays at
            ' one.
            g.Run("key N", "key LButton", "key Enter")
            Assert.Contains("You need to add at least two grind points for each grind location...", Texts(g))
            Assert.Single(Directory.GetFiles(IO.Path.Combine(g.Path, "scripts", "Skate IV"), "*_grind.ini"))

            ' a restart: the script is created anew in the same folder
            g.Restart(Part)
            ' After the restart, the saved rail is read back from its file, and exactly one
            ' StuntJump blip line is listed.
            FindMode(g)
            Assert.Single(Host.List().Where(Function(l) l.Contains("blip StuntJump")))
            g.Run("tick 2")
            Assert.Contains("Press E to edit this grind location...", Texts(g))
            g.Run("key E")
            Assert.Contains("Grind edit mode.", Texts(g))
            Assert.Contains("Edit grind", Texts(g))

            ' the edited rail is saved again in its own file, without the removed point
            Dim removed As String = ini.Split(ChrW(10)).First(Function(l) l.StartsWith("pos="))
            ' The right click drops the point under the player, which the check below expects to
            ' be the first pos= line of the earlier file. A new point is added 80 ticks further
            ' on, and Enter saves.
            g.Run("tick 2", "key RButton", "hold W", "tick 80", "release W", "key LButton", "key Enter")
            ' The wider pattern counts any grind file, so Single shows the edit replaced the old
            ' file rather than adding one beside it.
            files = Directory.GetFiles(IO.Path.Combine(g.Path, "scripts", "Skate IV"), "*_grind.ini")
            Assert.Single(files)
            Assert.DoesNotContain(removed.Trim(), File.ReadAllText(files(0)))
        End Using
    End Sub

    <Fact>
    Public Sub BoardAttackHurtsPedsRaisesWantedAndSmashesWindows()
        Using g As New GameFolder(Part)
            g.Load(Part)
            ' Holding K with one Down is the same sequence ActionMenu(g, 1) uses to put the board
            ' in the player's hand.
            g.Run("tick 40", "hold K", "tick 5", "hold Down", "tick 3", "release Down", "tick 2", "release K", "tick 60")
            ' All three are spawned just ahead of the player, within reach of the swing.
            g.Run("spawn ped m_y_ped 0 1.3 0", "spawn ped m_y_cop 0.5 1.3 0", "spawn vehicle banshee 1.5 1 0")
            g.Run("hold LButton", "tick 100", "release LButton")
            ' Skip(1) drops the first ped, taken here as the player, so peds(0) is the m_y_ped
            ' spawned first.
            Dim peds = World.GetAllPeds().Skip(1).ToList()
            Assert.True(peds(0).Health < 100, "the ped in front is hit")
            Assert.True(Game.LocalPlayer.WantedLevel >= 2, "hitting a cop raises the wanted level")
            Assert.Contains("windows smashed", Host.List().Single(Function(l) l.Contains("banshee")))
        End Using
    End Sub

End Class
