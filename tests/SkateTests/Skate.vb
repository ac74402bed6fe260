Imports GTA

''' <summary>What the skate tests share: the script started in a new game folder, riding, the board.</summary>
Public Module Skate

    Public ReadOnly Part As Reflection.Assembly = GetType(SkateIV).Assembly

    ''' <summary>A started skate script (loadMod has run) in a new game folder.</summary>
    Public Function Started(Optional ByVal ini As String = Nothing) As GameFolder
        Dim g As New GameFolder(Part)
        If ini IsNot Nothing Then File.WriteAllText(IO.Path.Combine(g.Path, "scripts", "SkateIV.ini"), ini)
        g.Load(Part)
        g.Run("tick 40")
        Return g
    End Function

    ''' <summary>Gets on the board through the skate action menu's first item.</summary>
    Public Sub Ride(ByVal g As GameFolder)
        g.Run("hold K", "tick 20", "release K", "tick 50")
    End Sub

    ''' <summary>Started with trick names on, riding.</summary>
    Public Function Riding() As GameFolder
        Dim g As GameFolder = Started("[general]" & vbLf & "bShowTrickNames=1" & vbLf)
        Ride(g)
        Return g
    End Function

    ''' <summary>The board on the ground or in the air (not the one in the player's hand).</summary>
    Public Function Board() As GTA.Object
        Return World.GetAllObjects().First(Function(o) o.Model.ToString().StartsWith("skate_") AndAlso Not o.isAttachedSomewhere)
    End Function

    Public Sub TickUntil(ByVal g As GameFolder, ByVal condition As Func(Of Boolean), ByVal maxTicks As Integer)
        For i As Integer = 1 To maxTicks
            If condition() Then Exit Sub
            g.Run("tick 1")
        Next
    End Sub

    ''' <summary>The texts of one frame, trimmed.</summary>
    Public Function Texts(ByVal g As GameFolder) As List(Of String)
        Return g.Run("frame").Select(Function(l) l.Trim()).ToList()
    End Function

End Module
