' Stand-in for the game and its script hook: a console host. Not the real game. It loads
' scripts\*.net.dll from its working folder, creates every public class that inherits GTA.Script,
' and reads commands, one a line, from standard input (see README).
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

Namespace GTA

    Public NotInheritable Class Host
        Friend Shared scripts As New List(Of Script)

        ''' <summary>The scripts created, in order.</summary>
        Public Shared Function LoadedScripts() As List(Of Script)
            Return New List(Of Script)(scripts)
        End Function
        ''' <summary>Everything printed, for tests to read.</summary>
        Public Shared ReadOnly Output As New List(Of String)
        ''' <summary>Script commands sent and not yet delivered.</summary>
        Friend Shared ReadOnly queued As New Queue(Of Action)

        Public Shared Sub Main(ByVal args() As String)
            Start()
            For Each f As String In Directory.GetFiles("scripts", "*.net.dll")
                LoadScripts(Assembly.LoadFrom(f))
            Next
            Dim line As String = Console.ReadLine()
            While line IsNot Nothing
                If line.Trim().ToLower() = "quit" Then Exit While
                Execute(line)
                line = Console.ReadLine()
            End While
        End Sub

        ''' <summary>A new world with no scripts.</summary>
        Public Shared Sub Start()
            scripts.Clear()
            queued.Clear()
            Output.Clear()
            Graphics.tickTexts.Clear()
            Game.pressed.Clear()
            World.Reset()
        End Sub

        ''' <summary>Creates each public Script class of the assembly, as the hook does.</summary>
        Public Shared Sub LoadScripts(ByVal asm As Assembly)
            For Each t As Type In asm.GetTypes()
                If t.IsPublic AndAlso Not t.IsAbstract AndAlso GetType(Script).IsAssignableFrom(t) Then
                    Try
                        Activator.CreateInstance(t)
                    Catch ex As TargetInvocationException
                        Out(t.Name & ": error in constructor: " & ex.InnerException.ToString())
                    End Try
                End If
            Next
        End Sub

        Public Shared Sub Out(ByVal text As String)
            Output.Add(text)
            Console.WriteLine(text)
        End Sub

        ''' <summary>Runs a script's handler; an exception is printed with the script's name.</summary>
        Friend Shared Sub Guard(ByVal s As Script, ByVal a As Action)
            Try
                a()
            Catch ex As Exception
                Out(s.Name & ": " & ex.GetType().Name & ": " & ex.Message)
                If Environment.GetEnvironmentVariable("HOST_TRACE") IsNot Nothing Then Out(ex.StackTrace)
            End Try
        End Sub

        ''' <summary>Runs every queued script command, and those that they send.</summary>
        Friend Shared Sub Deliver()
            While queued.Count > 0
                queued.Dequeue()()
            End While
        End Sub

        ''' <summary>A script's Wait: the commands sent are delivered, real time goes by and the world
        ''' moves, other scripts wait.</summary>
        Public Shared Sub Pause(ByVal ms As Integer)
            Deliver()
            Dim until As Double = World.Clock + ms / 1000.0
            Do
                Threading.Thread.Sleep(System.Math.Max(0, System.Math.Min(10, CInt((until - World.Clock) * 1000))))
                World.Step()
            Loop While World.Clock < until
        End Sub

        Private Shared Function ParseKey(ByVal s As String) As Keys
            Return CType([Enum].Parse(GetType(Keys), s, True), Keys)
        End Function

        Private Shared Sub ForEachScript(ByVal a As Action(Of Script))
            For Each s As Script In scripts.ToArray()
                Guard(s, Sub() a(s))
            Next
            Deliver()
        End Sub

        ''' <summary>One host command, as typed on standard input.</summary>
        Public Shared Sub Execute(ByVal line As String)
            Dim w() As String = line.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If w.Length = 0 Then Return
            Try
                Select Case w(0).ToLower()
                    Case "key"
                        Dim k As Keys = ParseKey(w(1))
                        Game.pressed.Add(k)
                        ForEachScript(Sub(s) s.DoKeyDown(New KeyEventArgs(k)))
                        Game.pressed.Remove(k)
                        ForEachScript(Sub(s) s.DoKeyUp(New KeyEventArgs(k)))
                    Case "hold"
                        Dim k As Keys = ParseKey(w(1))
                        Game.pressed.Add(k)
                        ForEachScript(Sub(s) s.DoKeyDown(New KeyEventArgs(k)))
                    Case "release"
                        Dim k As Keys = ParseKey(w(1))
                        Game.pressed.Remove(k)
                        ForEachScript(Sub(s) s.DoKeyUp(New KeyEventArgs(k)))
                    Case "console"
                        Dim e As New ConsoleEventArgs(w(1), w.Skip(2))
                        ForEachScript(Sub(s) s.DoConsole(e))
                    Case "tick"
                        Tick(If(w.Length > 1, CInt(w(1)), 1))
                    Case "frame"
                        For Each t As String In Frame()
                            Out(t)
                        Next
                    Case "spawn"
                        Dim p As New Vector3(CSng(w(3)), CSng(w(4)), CSng(w(5)))
                        Select Case w(1).ToLower()
                            Case "ped"
                                ' the stand-in's one rule for ped kinds: a model named ..cop.. is a cop
                                Dim ped As Ped = World.CreatePed(w(2), p + New Vector3(0, 0, 0.9F))
                                If w(2).ToLower().Contains("cop") Then ped.PedType = PedType.Cop
                            Case "vehicle" : World.CreateVehicle(w(2), p)
                            Case Else : World.CreateObject(w(2), p)
                        End Select
                        World.Remember(w(2))
                    Case "list"
                        For Each t As String In List()
                            Out(t)
                        Next
                    Case Else
                        Out("unknown command: " & w(0))
                End Select
            Catch ex As Exception
                Out("host: " & ex.Message)
            End Try
        End Sub

        ''' <summary>n ticks of 10 ms: the world moves and each script whose Interval has gone by ticks.</summary>
        Public Shared Sub Tick(ByVal n As Integer)
            For i As Integer = 1 To n
                Threading.Thread.Sleep(10)
                World.Step()
                Graphics.tickTexts.Clear()
                For Each s As Script In scripts.ToArray()
                    If s.lastTick < 0 OrElse (World.Clock - s.lastTick) * 1000 >= s.Interval Then
                        s.lastTick = World.Clock
                        Guard(s, AddressOf s.DoTick)
                    End If
                Next
                Deliver()
            Next
        End Sub

        ''' <summary>One PerFrameDrawing; returns every text drawn in it.</summary>
        Public Shared Function Frame() As List(Of String)
            Graphics.frameTexts.Clear()
            Graphics.inFrame = True
            Dim e As New GraphicsEventArgs(New Graphics())
            ForEachScript(Sub(s) s.DoDraw(e))
            Graphics.inFrame = False
            Return Graphics.tickTexts.Concat(Graphics.frameTexts).ToList()
        End Function

        ''' <summary>Every entity, pickup and blip, with model, position, health and what it is attached to.</summary>
        Public Shared Function List() As List(Of String)
            Dim r As New List(Of String)
            For Each e As HandleObject In World.entities
                Dim s As String = "#" & e.Handle & " " & e.ToString() & " at " & e.Position.ToString() & " health " & e.Health
                If e Is World.player.Character Then s &= " (player" & If(World.player.wanted > 0, ", wanted " & World.player.wanted, "") & ")"
                If e.attachedTo IsNot Nothing Then s &= " attached to " & e.AttachChain()
                If Not e.Visible Then s &= " (hidden)"
                If TypeOf e Is Vehicle AndAlso DirectCast(e, Vehicle).windowsSmashed.Count > 0 Then s &= " windows smashed " & String.Join(",", DirectCast(e, Vehicle).windowsSmashed.Distinct())
                If TypeOf e Is Ped AndAlso DirectCast(e, Ped).isRagdoll Then s &= " (ragdoll)"
                r.Add(s)
            Next
            Return r
        End Function
    End Class

End Namespace
