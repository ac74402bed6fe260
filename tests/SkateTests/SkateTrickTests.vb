Imports GTA

Public Class SkateTrickTests

    <Fact>
    Public Sub FlipTrickByKeyCombinationShowsItsName()
        Using g As GameFolder = Riding()
            g.Run("key A", "hold NumPad4", "tick 3", "release NumPad4")
            Assert.Contains("Heelflip", Texts(g))
            Assert.True(Board().Position.Z > 0.1, "the flip pops the board")
            g.Run("tick 300")
            Assert.True(Game.LocalPlayer.Character.isAttachedSomewhere, "a finished flip lands")
        End Using
    End Sub

    <Fact>
    Public Sub GrabTrickInTheAirLandsWhenLetGo()
        Using g As GameFolder = Riding()
            g.Run("hold Space", "tick 30", "release Space", "tick 75", "hold NumPad6", "tick 10", "release NumPad6")
            Assert.Contains("Indy", Texts(g))
            g.Run("tick 300")
            Assert.True(Game.LocalPlayer.Character.isAttachedSomewhere, "the grab was let go before landing")
        End Using
    End Sub

    <Fact>
    Public Sub GrindOnASpawnedBench()
        Using g As GameFolder = Riding()
            g.Run("key W", "tick 20")
            Dim yb As Single = Board().Position.Y + 8
            g.Run("spawn object cj_bench 0 " & CStr(yb) & " 0", "tick 120", "hold NumPad7")
            TickUntil(g, Function() Board().Position.Y > yb - 1.6, 400)
            g.Run("hold Space", "tick 1", "release Space")
            TickUntil(g, Function() Math.Abs(Board().Position.X) > 0.3, 100)
            g.Run("release NumPad7")
            Assert.True(Math.Abs(Board().Position.X) > 0.3, "the board slides along the bench")
            Assert.Contains(Texts(g), Function(l) l.EndsWith("50-50"))
        End Using
    End Sub

End Class
