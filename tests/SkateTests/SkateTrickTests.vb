Imports GTA

Public Class SkateTrickTests

    Private Shared ReadOnly Part As Reflection.Assembly = GetType(SkateIV).Assembly

    ''' <summary>Started with trick names on, riding.</summary>
    Private Shared Function Riding() As GameFolder
        Dim g As New GameFolder(Part)
        File.WriteAllText(IO.Path.Combine(g.Path, "scripts", "SkateIV.ini"), "[general]" & vbLf & "bShowTrickNames=1" & vbLf)
        g.Load(Part)
        g.Run("tick 40", "hold K", "tick 20", "release K", "tick 50")
        Return g
    End Function

    Private Shared Function Board() As GTA.Object
        Return World.GetAllObjects().First(Function(o) o.Model.ToString().StartsWith("skate_") AndAlso Not o.isAttachedSomewhere)
    End Function

    Private Shared Sub TickUntil(ByVal g As GameFolder, ByVal condition As Func(Of Boolean), ByVal maxTicks As Integer)
        For i As Integer = 1 To maxTicks
            If condition() Then Exit Sub
            g.Run("tick 1")
        Next
    End Sub

    <Fact>
    Public Sub FlipTrickByKeyCombinationShowsItsName()
        Using g As GameFolder = Riding()
            g.Run("key A", "hold NumPad4", "tick 3", "release NumPad4")
            Assert.Contains("Heelflip", g.Run("frame").Select(Function(l) l.Trim()))
            Assert.True(Board().Position.Z > 0.1, "the flip pops the board")
            g.Run("tick 300")
            Assert.True(Game.LocalPlayer.Character.isAttachedSomewhere, "a finished flip lands")
        End Using
    End Sub

    <Fact>
    Public Sub GrabTrickInTheAirLandsWhenLetGo()
        Using g As GameFolder = Riding()
            g.Run("hold Space", "tick 30", "release Space", "tick 75", "hold NumPad6", "tick 10", "release NumPad6")
            Assert.Contains("Indy", g.Run("frame").Select(Function(l) l.Trim()))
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
            Assert.Contains(g.Run("frame").Select(Function(l) l.Trim()), Function(l) l.EndsWith("50-50"))
        End Using
    End Sub

End Class
