''' <summary>What the menu tests share: the part and its script started in a new game folder.</summary>
Public Module Menu

    Public ReadOnly Part As Reflection.Assembly = GetType(PelriRiaScriptsMenu).Assembly

    ''' <summary>The menu script created as the host does, with the given ini written first.</summary>
    Public Function Started(Optional ByVal ini As String = Nothing) As GameFolder
        Dim g As New GameFolder(Part)
        If ini IsNot Nothing Then File.WriteAllText(IO.Path.Combine(g.Path, "scripts", "PelriRiaScriptsMenu.ini"), ini)
        g.Load(Part)
        Return g
    End Function

End Module
