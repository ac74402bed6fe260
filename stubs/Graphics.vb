' Stand-in for the game's script hook (ScriptHookDotNet): drawing. Not a renderer: every text drawn
' in a frame is collected, and the host prints it, one a line.
Imports System.Drawing

Namespace GTA

    Public Class Graphics
        ''' <summary>Texts that text natives drew in the last tick: the game shows them in the next frame.</summary>
        Friend Shared tickTexts As New List(Of String)
        Friend Shared frameTexts As New List(Of String)
        Friend Shared inFrame As Boolean

        Friend Shared Sub Drawn(ByVal text As String)
            If inFrame Then frameTexts.Add(text) Else tickTexts.Add(text)
        End Sub

        Public Sub DrawText(ByVal text As String, ByVal x As Single, ByVal y As Single, ByVal c As Color, ByVal f As Font)
            frameTexts.Add(text)
        End Sub
        Public Sub DrawText(ByVal text As String, ByVal rect As RectangleF, ByVal align As TextAlignment, ByVal c As Color, ByVal f As Font)
            frameTexts.Add(text)
        End Sub
        Public Sub DrawRectangle(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal c As Color)
        End Sub
    End Class

    Public Class Font
        Public Property Height As Single
        Public Property Scaling As FontScaling
        Public Property Color As Color = Color.White
        Public Property Effect As FontEffect
        Public Property EffectColor As Color
        Public Sub New(ByVal height As Single, ByVal scaling As FontScaling)
            Me.Height = height
            Me.Scaling = scaling
        End Sub
    End Class

    ''' <summary>A picture for DrawSprite; the stand-in checks that the bytes are an image.</summary>
    Public Class Texture
        Public ReadOnly Property Width As Integer
        Public ReadOnly Property Height As Integer
        Public Sub New(ByVal data() As Byte)
            Using ms As New IO.MemoryStream(data), img As Image = Image.FromStream(ms)
                Width = img.Width
                Height = img.Height
            End Using
        End Sub
    End Class

End Namespace
