' Stand-in for the game's script hook (ScriptHookDotNet): the Script base class that the hook
' creates for each script, its events, script commands and settings file. Not the real host.
Imports System.IO
Imports System.Windows.Forms

Namespace GTA

    Public Delegate Sub ScriptCommandDelegate(ByVal sender As Script, ByVal Parameter As ObjectCollection)

    Public MustInherit Class Script
        Public Property Interval As Integer = 0
        Public Property GUID As Guid = Guid.NewGuid()
        Friend lastTick As Double = -1
        Private ReadOnly commands As New Dictionary(Of String, ScriptCommandDelegate)(StringComparer.OrdinalIgnoreCase)
        Private mySettings As SettingsFile

        Public Event Tick As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event ConsoleCommand As ConsoleEventHandler
        Public Event PerFrameDrawing As GraphicsEventHandler

        Protected Sub New()
            Host.scripts.Add(Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Me.GetType().Name
            End Get
        End Property

        ''' <summary>scripts\name.ini, name being the assembly's less its ".net".</summary>
        Public ReadOnly Property Settings As SettingsFile
            Get
                If mySettings Is Nothing Then
                    Dim n As String = Me.GetType().Assembly.GetName().Name
                    If n.ToLower().EndsWith(".net") Then n = n.Substring(0, n.Length - 4)
                    mySettings = New SettingsFile(Path.Combine("scripts", n & ".ini"))
                End If
                Return mySettings
            End Get
        End Property

        Public ReadOnly Property Player As Player
            Get
                Return Game.LocalPlayer
            End Get
        End Property

        ''' <summary>Nothing does not exist, nor does a deleted world thing; anything else does.</summary>
        Public Function Exists(ByVal o As System.Object) As Boolean
            If o Is Nothing Then Return False
            If TypeOf o Is HandleObject Then Return DirectCast(o, HandleObject).Exists()
            Return True
        End Function

        Public Function isKeyPressed(ByVal k As Keys) As Boolean
            Return Game.isKeyPressed(k)
        End Function

        Public Sub Wait(ByVal ms As Integer)
            Host.Pause(ms)
        End Sub

        Public Sub BindScriptCommand(ByVal command As String, ByVal handler As ScriptCommandDelegate)
            commands(command) = handler
        End Sub

        ''' <summary>Queued: the host delivers it when the sender waits or the event has reached every script.</summary>
        Public Sub SendScriptCommand(ByVal target As Guid, ByVal command As String, ByVal ParamArray args() As System.Object)
            Host.queued.Enqueue(Sub()
                                    For Each s As Script In Host.scripts.ToArray()
                                        Dim h As ScriptCommandDelegate = Nothing
                                        If s.GUID = target AndAlso s.commands.TryGetValue(command, h) Then
                                            Host.Guard(s, Sub() h(Me, New ObjectCollection(args)))
                                        End If
                                    Next
                                End Sub)
        End Sub
        Public Sub SendScriptCommand(ByVal target As String, ByVal command As String, ByVal ParamArray args() As System.Object)
            SendScriptCommand(New Guid(target), command, args)
        End Sub
        Public Sub SendScriptCommand(ByVal target As Script, ByVal command As String, ByVal ParamArray args() As System.Object)
            SendScriptCommand(target.GUID, command, args)
        End Sub

        Friend Sub DoTick()
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub
        Friend Sub DoKeyDown(ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub
        Friend Sub DoKeyUp(ByVal e As KeyEventArgs)
            RaiseEvent KeyUp(Me, e)
        End Sub
        Friend Sub DoConsole(ByVal e As ConsoleEventArgs)
            RaiseEvent ConsoleCommand(Me, e)
        End Sub
        Friend Sub DoDraw(ByVal e As GraphicsEventArgs)
            RaiseEvent PerFrameDrawing(Me, e)
        End Sub
    End Class

    Public Delegate Sub KeyEventHandler(ByVal sender As System.Object, ByVal e As KeyEventArgs)
    Public Delegate Sub ConsoleEventHandler(ByVal sender As System.Object, ByVal e As ConsoleEventArgs)
    Public Delegate Sub GraphicsEventHandler(ByVal sender As System.Object, ByVal e As GraphicsEventArgs)

    Public Class KeyEventArgs
        Inherits EventArgs
        Public ReadOnly Property Key As Keys
        Public Sub New(ByVal k As Keys)
            Key = k
        End Sub
        Public ReadOnly Property Shift As Boolean
            Get
                Return Game.isKeyPressed(Keys.ShiftKey)
            End Get
        End Property
        Public ReadOnly Property Control As Boolean
            Get
                Return Game.isKeyPressed(Keys.ControlKey)
            End Get
        End Property
    End Class

    Public Class ConsoleEventArgs
        Inherits EventArgs
        Public ReadOnly Property Command As String
        Public ReadOnly Property Parameter As List(Of String)
        Public Sub New(ByVal command As String, ByVal args As IEnumerable(Of String))
            Me.Command = command
            Parameter = New List(Of String)(args)
        End Sub
        Public ReadOnly Property ParameterCount As Integer
            Get
                Return Parameter.Count
            End Get
        End Property
    End Class

    Public Class GraphicsEventArgs
        Inherits EventArgs
        Public ReadOnly Property Graphics As Graphics
        Public Sub New(ByVal g As Graphics)
            Graphics = g
        End Sub
    End Class

    Public Class ObjectCollection
        Private ReadOnly items As List(Of System.Object)
        Public Sub New(ByVal values() As System.Object)
            items = New List(Of System.Object)(If(values, New System.Object() {}))
        End Sub
        Default Public ReadOnly Property Item(ByVal i As Integer) As System.Object
            Get
                Return items(i)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
    End Class

    ''' <summary>The script's ini. Save merges its values into the file as it is then, so keys that
    ''' other code wrote to the same file stay.</summary>
    Public Class SettingsFile
        Private ReadOnly file As String
        Private ReadOnly changes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal path As String)
            file = path
        End Sub

        Public Function GetValueString(ByVal key As String, ByVal section As String, ByVal def As String) As String
            Dim v As String = Nothing
            If changes.TryGetValue(section & "/" & key, v) Then Return v
            v = Ini.Read(file, section, key)
            Return If(v, def)
        End Function

        Public Sub SetValue(ByVal key As String, ByVal section As String, ByVal value As System.Object)
            changes(section & "/" & key) = CStr(value)
        End Sub

        Public Sub Save()
            For Each kv In changes
                Dim i As Integer = kv.Key.IndexOf("/"c)
                Ini.Write(file, kv.Key.Substring(0, i), kv.Key.Substring(i + 1), kv.Value)
            Next
            changes.Clear()
        End Sub
    End Class

    ''' <summary>Plain [section] key=value files, names matched without case.</summary>
    Friend Module Ini
        Function Read(ByVal file As String, ByVal section As String, ByVal key As String) As String
            If Not IO.File.Exists(file) Then Return Nothing
            Dim cur As String = ""
            For Each line As String In IO.File.ReadAllLines(file)
                Dim t As String = line.Trim()
                If t.StartsWith("[") AndAlso t.EndsWith("]") Then
                    cur = t.Substring(1, t.Length - 2)
                ElseIf t.Contains("=") AndAlso String.Equals(cur, section, StringComparison.OrdinalIgnoreCase) AndAlso
                       String.Equals(t.Substring(0, t.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                    Return t.Substring(t.IndexOf("="c) + 1)
                End If
            Next
            Return Nothing
        End Function

        Sub Write(ByVal file As String, ByVal section As String, ByVal key As String, ByVal value As String)
            Dim lines As New List(Of String)
            If IO.File.Exists(file) Then lines.AddRange(IO.File.ReadAllLines(file))
            Dim cur As String = Nothing, sectionEnd As Integer = -1
            For i As Integer = 0 To lines.Count - 1
                Dim t As String = lines(i).Trim()
                If t.StartsWith("[") AndAlso t.EndsWith("]") Then
                    cur = t.Substring(1, t.Length - 2)
                ElseIf String.Equals(cur, section, StringComparison.OrdinalIgnoreCase) Then
                    If t.Contains("=") AndAlso String.Equals(t.Substring(0, t.IndexOf("="c)).Trim(), key, StringComparison.OrdinalIgnoreCase) Then
                        lines(i) = key & "=" & value
                        IO.File.WriteAllLines(file, lines)
                        Return
                    End If
                End If
                If String.Equals(cur, section, StringComparison.OrdinalIgnoreCase) AndAlso t <> "" Then sectionEnd = i
            Next
            If sectionEnd < 0 Then
                lines.Add("[" & section & "]")
                sectionEnd = lines.Count - 1
            End If
            lines.Insert(sectionEnd + 1, key & "=" & value)
            IO.File.WriteAllLines(file, lines)
        End Sub
    End Module

End Namespace
