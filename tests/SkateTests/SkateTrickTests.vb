Imports GTA

''' <summary>
''' Tests for flips, grabs and grinds done while riding with trick names shown.
''' </summary>
Public Class SkateTrickTests

    <Fact>
    Public Sub FlipTrickByKeyCombinationShowsItsName()
        Using g As GameFolder = Riding()
            ' Space is still held when A and NumPad4 are pressed, so the flip starts during the
            ' ollie charge.
            g.Run("hold Space", "tick 10", "key A", "hold NumPad4", "tick 5", "release NumPad4", "release Space")
            Assert.Contains("Heelflip", Texts(g))
            Assert.True(Board().Position.Z > 0.1, "the flip pops the board")
            Dim skate As New AnimationSet("skateiv")
            ' The board's and the ped's animation times are compared, so the board animation must
            ' be at least 80% as far along.
            Dim boardTime As Double = New SomeNativeCalls().getObjAnimCurrentTime(Board(), skate, "flip_heelflip")
            Assert.True(boardTime > 0.8 * Game.LocalPlayer.Character.Animation.GetCurrentAnimationTime(skate, "ped_flip_heelflip"), "the board flips at the trick's speed")
            Dim top As Single = 0
            ' The highest Z is tracked over 150 ticks, because the board passes its peak before
            ' the check.
            For i As Integer = 1 To 150
                g.Run("tick 1")
                top = Math.Max(top, Board().Position.Z)
            Next
            Assert.True(top < 7, "the charged ollie is dropped once the flip has popped the board")
            g.Run("tick 300")
            Assert.True(Game.LocalPlayer.Character.isAttachedSomewhere, "a finished flip lands")
        End Using
    End Sub

    <Fact>
    Public Sub GrabTrickInTheAirLandsWhenLetGo()
        Using g As GameFolder = Riding()
            ' The ollie is released and 75 ticks pass, so the grab key is pressed in the air and
            ' let go well before landing.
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
            ' The bench is put 8 units ahead on the board's forward line, with the grind key held
            ' from 120 ticks on.
            Dim yb As Single = Board().Position.Y + 8
            g.Run("spawn object cj_bench 0 " & CStr(yb) & " 0", "tick 120", "hold NumPad7")
            ' Space is pressed only once the board is within 1.6 units of the bench's Y, waiting
            ' at most 400 ticks.
            TickUntil(g, Function() Board().Position.Y > yb - 1.6, 400)
            g.Run("hold Space", "tick 1", "release Space")
            ' Sideways movement over 0.3 units on X shows the board sliding along the bench.
            TickUntil(g, Function() Math.Abs(Board().Position.X) > 0.3, 100)
            g.Run("release NumPad7")
            Assert.True(Math.Abs(Board().Position.X) > 0.3, "the board slides along the bench")
            Assert.Contains(Texts(g), Function(l) l.EndsWith("50-50"))
        End Using
    End Sub

End Class
