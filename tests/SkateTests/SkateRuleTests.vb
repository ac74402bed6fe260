Imports System.Reflection
Imports GTA

''' <summary>
''' Tests for the trick-choice rules and for how rail points are resampled.
''' </summary>
Public Class SkateRuleTests

    <Theory>
    <InlineData("D W", "360 Kickflip")>
    <InlineData("A S", "Varial Heelflip")>
    <InlineData("W W", "Hardflip")>
    <InlineData("S", "Shuv-it")>
    Public Sub DirectionClicksChooseTheFlipTrick(ByVal keys As String, ByVal trick As String)
        Using g As GameFolder = Riding()
            ' Each direction is a separate key press before the flip key, and the order counts: "D
            ' W" and "W W" give different tricks.
            For Each k In keys.Split(" "c)
                g.Run("key " & k)
            Next
            ' The flip key reads the direction clicks made just before it, and the name is shown
            ' because Riding turns trick names on.
            g.Run("hold NumPad4", "tick 2", "release NumPad4")
            Assert.Contains(trick, Texts(g))
        End Using
    End Sub

    <Fact>
    Public Sub ClicksAreForgottenAfter600ms()
        Using g As GameFolder = Riding()
            ' The 75 ticks between the click and the flip key go past the window named by the
            ' test, so only the plain Flip name is shown.
            g.Run("key A", "tick 75", "hold NumPad4", "tick 2", "release NumPad4")
            Assert.Contains("Flip", Texts(g))
        End Using
    End Sub

    Private Shared Function Resampled(ByVal ParamArray points() As Vector3) As List(Of Vector3)
        ' TGrindLocation is private to SkateIV, so it is reached by reflection. Its fields are
        ' looked up as public instance members.
        Dim t As Type = GetType(SkateIV).GetNestedType("TGrindLocation", BindingFlags.NonPublic)
        Dim rail As Object = Activator.CreateInstance(t)
        Dim original = DirectCast(t.GetField("positionsListOriginal").GetValue(rail), List(Of Vector3))
        original.AddRange(points)
        ' initialize resamples positionsListOriginal into positionsListAux. The rail is then
        ' looked for in the shared grindPointsList, and Nothing is returned when it was not added.
        t.GetMethod("initialize").Invoke(rail, Nothing)
        Dim list = DirectCast(GetType(SkateIV).GetField("grindPointsList", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IList)
        If Not list.Contains(rail) Then Return Nothing
        Return DirectCast(t.GetField("positionsListAux").GetValue(rail), List(Of Vector3))
    End Function

    <Fact>
    Public Sub RailsAreResampledToOneUnitStepsAndNeedTwoPoints()
        ' From 0 to 3 gives four points one unit apart. From 0 to 2.5 gives 0, 1, 2 and then the
        ' end point 2.5, so the last point is kept even when the step is short.
        Assert.Equal({New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(2, 0, 0), New Vector3(3, 0, 0)}, Resampled(New Vector3(0, 0, 0), New Vector3(3, 0, 0)))
        Assert.Equal({New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(2, 0, 0), New Vector3(2.5, 0, 0)}, Resampled(New Vector3(0, 0, 0), New Vector3(2.5, 0, 0)))
        Assert.Equal(5, Resampled(New Vector3(0, 0, 0), New Vector3(2, 0, 0), New Vector3(2, 2, 0)).Count)
        ' A single point is never added to the list, so the helper returns Nothing.
        Assert.Null(Resampled(New Vector3(1, 1, 1)))
    End Sub

End Class
