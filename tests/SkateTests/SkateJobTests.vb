Imports GTA

''' <summary>
''' Tests for what loading writes to the game folder and for the basic riding physics.
''' </summary>
Public Class SkateJobTests

    <Fact>
    Public Sub StartLoadsSettingsSoundsAndPrintsTheBanner()
        ' Started is called with no ini, so the settings checked below are the defaults the script
        ' writes itself.
        Using g As GameFolder = Started()
            Assert.Contains("SkateIV mod Beta 2.1 by Marco", Host.Output)
            Dim ini As String = g.ReadFile("scripts/SkateIV.ini")
            Assert.Contains("hkToggleSkate=K", ini)
            Assert.Contains("hkFlipTrick=NumPad4", ini)
            ' Each sound is checked as a .wav file in the Skate IV folder.
            For Each wav In {"ollie", "land", "slide_board", "slide_5050"}
                Assert.True(File.Exists(IO.Path.Combine(g.Path, "scripts", "Skate IV", wav & ".wav")), wav)
            Next
            ' Loading also adds a skate_1 entry to the clothes props definition file.
            Assert.Contains("skate_1, null", g.ReadFile("pc/data/maps/props/commercial/clothes.ide"))
        End Using
    End Sub

    <Fact>
    Public Sub RidingKickBrakeTurnOllieAndLanding()
        Using g As GameFolder = Started()
            Ride(g)
            Dim player As Ped = Game.LocalPlayer.Character
            Assert.True(player.isAttachedSomewhere)
            ' Y is the forward axis here: one tap of W followed by 30 ticks must push the board
            ' over half a unit.
            Dim y0 As Single = Board().Position.Y
            g.Run("key W", "tick 30")
            Assert.True(Board().Position.Y - y0 > 0.5, "the kick moves the board forward")
            ' Speed after the kick is the baseline, and 20 ticks of braking must bring it below
            ' half.
            Dim fast As Single = Board().Velocity.Length()
            g.Run("hold S", "tick 20", "release S")
            Assert.True(Board().Velocity.Length() < fast * 0.5, "braking slows the board")
            Dim h As Single = Board().Heading
            g.Run("hold A", "tick 20", "release A")
            ' headingDiff compares the two headings, so a turn of more than 5 degrees passes.
            Assert.True(SomeNativeCalls.headingDiff(Board().Heading, h) > 5, "A turns the board left")
            g.Run("hold Space", "tick 20", "release Space", "tick 20")
            Assert.True(Board().Position.Z > 0.5, "the ollie lifts the board")
            ' 200 ticks are enough for the ollie to come down, and the ground is at Z = 0.
            g.Run("tick 200")
            Assert.Equal(0, Board().Position.Z)
            Assert.True(player.isAttachedSomewhere, "landed on the board")
        End Using
    End Sub

    <Fact>
    Public Sub RidingIntoAPedKnocksItOverAndAHeldGrabCrashesOnLanding()
        Using g As GameFolder = Started()
            Ride(g)
            ' Two kicks 120 ticks apart build speed before a ped is put 6 units ahead on the same
            ' X.
            g.Run("key W", "tick 120", "key W")
            Dim y As Single = Board().Position.Y
            g.Run("spawn ped m_y_ped 0 " & CStr(y + 6) & " 0")
            Dim ped As Ped = World.GetAllPeds().Last()
            ' TickUntil stops early once the ped falls, but never fails on its own, so the next
            ' line makes the check.
            TickUntil(g, Function() ped.isRagdoll, 300)
            Assert.True(ped.isRagdoll, "the ped is knocked over")
            ' The grab key is held for 300 ticks, well past the landing, so the player is still
            ' grabbing on touchdown.
            g.Run("hold Space", "tick 10", "release Space", "tick 10", "hold NumPad6", "tick 300", "release NumPad6")
            Assert.False(Game.LocalPlayer.Character.isAttachedSomewhere, "landing a grab that is still held is a crash")
            Assert.True(Game.LocalPlayer.Character.isRagdoll)
        End Using
    End Sub

End Class
