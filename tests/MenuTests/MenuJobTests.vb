Imports GTA

Public Class MenuJobTests

    Private Shared ReadOnly Part As Reflection.Assembly = GetType(PelriRiaScriptsMenu).Assembly

    <Fact>
    Public Sub StartWritesHashFileAndDefaultsAndBuildsBothMenus()
        Using g As New GameFolder(Part)
            g.Load(Part)
            Dim hashes = Directory.GetFiles(IO.Path.Combine(g.Path, "scripts", "Mods.HashList"))
            Assert.Single(hashes)
            Assert.StartsWith("PelriRiaScriptsMenu.net: ", File.ReadAllText(hashes(0)))
            Dim ini As String = g.ReadFile("scripts/PelriRiaScriptsMenu.ini")
            Assert.Contains("show_menu=Insert", ini)
            Assert.Contains("console_command=jmenu", ini)
            Assert.Contains("bEquipGun=0", ini)
            Assert.Equal({"PelriRia Mods menu v1.3", "> Modding news, updates and W.I.P."}, g.Run("key Insert", "frame"))
            Assert.Contains("Gun pickup", g.Run("key Insert", "console gunz", "frame"))
        End Using
    End Sub

    <Fact>
    Public Sub ConfiguredKeyShowsAndHidesTheMenu()
        Using g As New GameFolder(Part)
            File.WriteAllText(IO.Path.Combine(g.Path, "scripts", "PelriRiaScriptsMenu.ini"), "[general]" & vbLf & "show_menu=F5" & vbLf)
            g.Load(Part)
            Assert.Empty(g.Run("key Insert", "frame"))
            Assert.Contains("PelriRia Mods menu v1.3", g.Run("key F5", "frame"))
            Assert.Empty(g.Run("key F5", "frame"))
        End Using
    End Sub

End Class
