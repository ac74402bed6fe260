Imports System.Reflection
Imports GTA

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A new game folder in the temp folder (scripts\ with the part's dll, and a Scripts link to it),
''' made the working folder, with a new world in the stand-in host.
''' </summary>
Public Class GameFolder
    Implements IDisposable

    Public ReadOnly Path As String
    Private ReadOnly previous As String

    Public Sub New(ByVal part As Assembly)
        Path = IO.Path.Combine(IO.Path.GetTempPath(), "game-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(IO.Path.Combine(Path, "scripts"))
        Diagnostics.Process.Start("ln", "-s scripts """ & IO.Path.Combine(Path, "Scripts") & """").WaitForExit()
        Dim ide As String = IO.Path.Combine(Path, "pc", "data", "maps", "props", "commercial")
        Directory.CreateDirectory(ide)
        File.WriteAllText(IO.Path.Combine(ide, "clothes.ide"), "objs" & vbLf & "end" & vbLf)
        File.Copy(part.Location, IO.Path.Combine(Path, "scripts", IO.Path.GetFileName(part.Location)))
        previous = Environment.CurrentDirectory
        Environment.CurrentDirectory = Path
        Host.Start()
        ResetShared(part)
    End Sub

    ''' <summary>The game loads scripts anew each start: the part's Shared fields go back to their
    ''' first values (cleared, then the type initializers run again).</summary>
    Private Shared Sub ResetShared(ByVal part As Assembly)
        For Each t As Type In part.GetTypes()
            If t.ContainsGenericParameters Then Continue For
            For Each f As FieldInfo In t.GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                If Not f.IsLiteral Then f.SetValue(Nothing, If(f.FieldType.IsValueType, Activator.CreateInstance(f.FieldType), Nothing))
            Next
        Next
        For Each t As Type In part.GetTypes()
            If t.TypeInitializer IsNot Nothing AndAlso Not t.ContainsGenericParameters Then t.TypeInitializer.Invoke(Nothing, Nothing)
        Next
    End Sub

    ''' <summary>The game started again in the same folder, with the part's scripts.</summary>
    Public Sub Restart(ByVal part As Assembly)
        Host.Start()
        ResetShared(part)
        Load(part)
    End Sub

    ''' <summary>Creates the assembly's scripts as the host does.</summary>
    Public Sub Load(ByVal part As Assembly)
        Host.LoadScripts(part)
    End Sub

    ''' <summary>Runs host commands and returns what they printed.</summary>
    Public Function Run(ByVal ParamArray commands() As String) As List(Of String)
        Dim first As Integer = Host.Output.Count
        For Each c As String In commands
            Host.Execute(c)
        Next
        Return Host.Output.Skip(first).ToList()
    End Function

    Public Function ReadFile(ByVal relative As String) As String
        Return File.ReadAllText(IO.Path.Combine(Path, relative))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = previous
        Try
            Directory.Delete(Path, True)
        Catch
        End Try
    End Sub
End Class
