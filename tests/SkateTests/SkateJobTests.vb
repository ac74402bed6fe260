Imports GTA

Public Class SkateJobTests

    Private Shared ReadOnly Part As Reflection.Assembly = GetType(SkateIV).Assembly

    ''' <summary>A started skate script in a new game folder.</summary>
    Private Shared Function Started() As GameFolder
        Dim g As New GameFolder(Part)
        g.Load(Part)
        g.Run("tick 40")
        Return g
    End Function

    Private Shared Function Board() As GTA.Object
        Return World.GetAllObjects().First(Function(o) o.Model.ToString().StartsWith("skate_") AndAlso Not o.isAttachedSomewhere)
    End Function

    <Fact>
    Public Sub StartLoadsSettingsSoundsAndPrintsTheBanner()
        Using g As GameFolder = Started()
            Assert.Contains("SkateIV mod Beta 2.1 by Marco", Host.Output)
            Dim ini As String = g.ReadFile("scripts/SkateIV.ini")
            Assert.Contains("hkToggleSkate=K", ini)
            Assert.Contains("hkFlipTrick=NumPad4", ini)
            For Each wav In {"ollie", "land", "slide_board", "slide_5050"}
                Assert.True(File.Exists(IO.Path.Combine(g.Path, "scripts", "Skate IV", wav & ".wav")), wav)
            Next
            Assert.Contains("skate_1, null", g.ReadFile("pc/data/maps/props/commercial/clothes.ide"))
        End Using
    End Sub

    <Fact>
    Public Sub RidingKickMovesTheBoardAndAnOllieLiftsItAndLands()
        Using g As GameFolder = Started()
            g.Run("hold K", "tick 20", "release K", "tick 50")
            Dim player As Ped = Game.LocalPlayer.Character
            Assert.True(player.isAttachedSomewhere)
            Dim y0 As Single = Board().Position.Y
            g.Run("key W", "tick 30")
            Assert.True(Board().Position.Y - y0 > 0.5, "the kick moves the board forward")
            g.Run("hold Space", "tick 20", "release Space", "tick 20")
            Assert.True(Board().Position.Z > 0.5, "the ollie lifts the board")
            g.Run("tick 200")
            Assert.Equal(0, Board().Position.Z)
            Assert.True(player.isAttachedSomewhere, "landed on the board")
        End Using
    End Sub

End Class
