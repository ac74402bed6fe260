Imports GTA

''' <summary>
''' Tests for the console main menu, the hold-K action menu, deck choice, the trick list and the
''' multiplayer refusal.
''' </summary>
Public Class SkateMenuTests

    ''' <summary>Holds the toggle key, moves down n items, lets go.</summary>
    Private Shared Sub ActionMenu(ByVal g As GameFolder, ByVal down As Integer)
        ' Each Down is held 3 ticks and then left for 10, so every step registers. Letting go of K
        ' picks the highlighted item. For example, down = 2 chooses the third item.
        g.Run("hold K", "tick 5")
        For i As Integer = 1 To down
            g.Run("hold Down", "tick 3", "release Down", "tick 10")
        Next
        g.Run("release K", "tick 20")
    End Sub

    Private Shared Function Line(ByVal g As GameFolder, ByVal start As String) As String
        ' The leading "> " marks the selected line, so it is stripped only for matching. The
        ' returned line keeps it, and Nothing is returned when no line matches.
        Return g.Run("frame").FirstOrDefault(Function(l) l.TrimStart(">"c, " "c).StartsWith(start))
    End Function

    <Fact>
    Public Sub MainMenuOpensClosesAndSavesToggles()
        Using g As GameFolder = Started()
            ' The menu is opened and closed by script commands sent to the script's own GUID,
            ' without any keys.
            Dim s As Script = Host.LoadedScripts().First()
            Assert.Empty(g.Run("frame"))
            s.SendScriptCommand(s.GUID, "menu")
            Assert.Contains("Skate IV", g.Run("tick 1", "frame"))
            s.SendScriptCommand(s.GUID, "closemenu")
            Assert.Empty(g.Run("tick 1", "frame"))
            Assert.Contains("SkateIV - Show Skate IV menu", g.Run("console ?"))
            ' Four Downs and Enter open the fifth item. Two more Downs and Enter then change the
            ' toggles checked below.
            g.Run("tick 20", "console SkateIV", "key Down", "key Down", "key Down", "key Down", "key Enter", "key Down", "key Down", "key Enter")
            Assert.Equal("Photo mode: True", Line(g, "Photo mode:"))
            Assert.Equal("> Show trick names: True", Line(g, "Show trick names"))
            ' The toggles are written to SkateIV.ini straight away, with no separate save step.
            Dim ini As String = g.ReadFile("scripts/SkateIV.ini")
            Assert.Contains("photoMode=1", ini)
            Assert.Contains("photoModeG=0", ini)
            Assert.Contains("bShowTrickNames=1", ini)
            ' Holding Right for 4 ticks steps the coefficient up to 0.2, and that value is saved
            ' at once too.
            g.Run("key Down", "hold Right", "tick 4", "release Right")
            Assert.Equal("> Camera left side coef: 0.2", Line(g, "Camera left side coef"))
            Assert.Contains("camLeftSideCoef=0.2", g.ReadFile("scripts/SkateIV.ini"))
            ' A single Back closes the whole menu, leaving nothing drawn.
            g.Run("key Back")
            Assert.Empty(g.Run("frame"))
            ' Eleven Ups are followed by eleven Downs, and Enter on the item reached leaves the
            ' frame empty.
            g.Run("console SkateIV", "key Up", "key Up", "key Up", "key Up", "key Up", "key Up", "key Up", "key Up", "key Up")
            g.Run("key Up", "key Up", "key Down", "key Down", "key Down", "key Down", "key Down", "key Down", "key Down", "key Down", "key Down", "key Down", "key Down", "key Enter")
            Assert.Empty(g.Run("frame"))
        End Using
    End Sub

    <Fact>
    Public Sub ActionMenuGrabsHidesAndCancels()
        Using g As GameFolder = Started()
            ' With three Downs, no skate_1 object exists afterwards.
            ActionMenu(g, 3)
            Assert.Empty(World.GetAllObjects().Where(Function(o) o.Model.ToString() = "skate_1"))
            ActionMenu(g, 1)
            Dim board = World.GetAllObjects().Single(Function(o) o.Model.ToString() = "skate_1")
            ' One Down creates a single board, and the host lists it attached to the player ped.
            Assert.Contains("ped player", Host.List().Single(Function(l) l.Contains("skate_1")))
            g.Run("tick 60")
            ActionMenu(g, 2)
            ' The board reference taken earlier is checked, so hiding must delete that object, not
            ' just detach it.
            Assert.False(board.Exists(), "hide: the board is gone")
            Assert.Empty(World.GetAllObjects().Where(Function(o) o.Model.ToString() = "skate_1"))
        End Using
    End Sub

    <Fact>
    Public Sub DeckSelectionSavesTheModelAndRebuildsTheBoard()
        Using g As GameFolder = Started()
            ' One Down and Enter open the deck picker, which shows a skate_1 preview object.
            g.Run("console SkateIV", "key Down", "key Enter", "tick 5")
            Assert.Contains("Select your skateboard", g.Run("frame"))
            Assert.Single(World.GetAllObjects().Where(Function(o) o.Model.ToString() = "skate_1"))
            ' Two Downs replace the preview with a skate_3 object.
            g.Run("key Down", "key Down", "tick 5")
            Assert.Single(World.GetAllObjects().Where(Function(o) o.Model.ToString() = "skate_3"))
            g.Run("key Enter", "tick 20")
            Assert.Contains("sSkateModel=skate_3", g.ReadFile("scripts/SkateIV.ini"))
            ' Enter saves the model, and the player is then listed with skate_3 on the board.
            Assert.Contains("on #", Host.List().Single(Function(l) l.Contains("(player)")))
            Assert.Contains("skate_3", Host.List().Single(Function(l) l.Contains("(player)")))
        End Using
    End Sub

    <Fact>
    Public Sub TrickListShowsEveryTrickWithItsKeys()
        Using g As GameFolder = Started()
            ' The keys and the frame are read in one Run call, so f(0) is the first text line, the
            ' list title.
            Dim f = g.Run("console SkateIV", "key Down", "key Down", "key Enter", "frame")
            Assert.Equal("Tricks list", f(0))
            Assert.Contains("Heelflip: mLeft + NumPad4", f)
            Assert.Contains("Crooked: mForward + NumPad7", f)
            ' Heelflip also occurs inside other trick names, so only the Inward Heelflip entry is
            ' checked for being listed once.
            Assert.Single(f.Where(Function(l) l.Contains("Inward Heelflip")))
            Assert.Empty(g.Run("key Back", "key Back", "frame"))
        End Using
    End Sub

    <Fact>
    Public Sub NetworkSessionRefusesTheMod()
        Using g As New GameFolder(Part)
            ' The flag is set before Load, so the script sees a network session when it starts.
            Game.NetworkSession = True
            g.Load(Part)
            Dim out = g.Run("tick 40", "frame", "console ?")
            Assert.Contains("SkateIV.net: You can't use this script in multiplayer because this is considered cheating.", out)
            Assert.DoesNotContain("SkateIV - Show Skate IV menu", out)
        End Using
    End Sub

End Class
