Imports GTA
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' The on-screen menu both scripts use: a title, a list of items with one selected, fixed
''' description lines and the selected item's own description lines.
''' </summary>
Public Class Menuz

    Public Class TMenuItem
        Public name As String
        Public text As String
        Public descriptionAdd As String
        Public previewImage As String
        Public oVariable As Object
        Public description_full As New List(Of String)
    End Class

    Public title As String
    Public items As New List(Of TMenuItem)
    Public index As Integer = 0
    Public bMenuON As Boolean = False
    Public description_fixed As New List(Of String)
    ''' <summary>Added to every drawing position; (0, 0) draws at the usual place.</summary>
    Public drawPosOffset As Vector2

    Private width_Coef As Double = 1
    Private height_Coef As Double = 1
    Private myXControl As XControls
    Private font As New GTA.Font(20.0F, FontScaling.Pixel)

    Public Sub New(ByVal sTitle As String)
        title = sTitle
    End Sub

    ''' <summary>description, when not empty, is the first line of description_full.</summary>
    Public Function addItem(ByVal name As String, ByVal text As String, ByVal descriptionAdd As String, ByVal description As String, ByVal previewImage As String, ByVal oVariable As Object) As TMenuItem
        Dim item As New TMenuItem
        item.name = name
        item.text = text
        item.descriptionAdd = descriptionAdd
        item.previewImage = previewImage
        item.oVariable = oVariable
        If description <> "" Then item.description_full.Add(description)
        items.Add(item)
        Return item
    End Function

    Public Sub startUp(ByVal widthCoef As Double, ByVal heightCoef As Double)
        width_Coef = widthCoef
        height_Coef = heightCoef
    End Sub

    Public Sub Show()
        bMenuON = True
    End Sub

    Public Sub Hide()
        bMenuON = False
    End Sub

    Public Function actualItem() As TMenuItem
        Return items(index)
    End Function

    Private Sub moveSelection(ByVal iStep As Integer)
        index = Math.Max(0, Math.Min(items.Count - 1, index + iStep))
    End Sub

    ''' <summary>Up and Down move the selection; True when Enter selects the current item.</summary>
    Public Function keydown(ByVal key As Keys) As Boolean
        If Not bMenuON Then Return False
        If key = Keys.Up Then moveSelection(-1)
        If key = Keys.Down Then moveSelection(1)
        Return key = Keys.Enter
    End Function

    ''' <summary>The controller's DPad moves the selection; True when A confirms. False with no controller.</summary>
    Public Function main_tick() As Boolean
        If Not bMenuON Then Return False
        If myXControl Is Nothing Then myXControl = New XControls()
        If Not myXControl.usingController() Then Return False
        If myXControl.isButtonJustPressed(myXControl.BUTTON_DPAD_UP) Then moveSelection(-1)
        If myXControl.isButtonJustPressed(myXControl.BUTTON_DPAD_DOWN) Then moveSelection(1)
        Return myXControl.isButtonJustPressed(myXControl.BUTTON_A)
    End Function

    Private Sub drawLine(ByVal g As GTA.Graphics, ByVal text As String, ByVal y As Double, ByVal c As Color)
        g.DrawText(text, CSng((100 + drawPosOffset.X) * width_Coef), CSng((y + drawPosOffset.Y) * height_Coef), c, font)
    End Sub

    ''' <summary>While shown: the title, the items (the selected one marked), the fixed lines and the
    ''' selected item's description.</summary>
    Public Sub Tick(ByVal g As GTA.Graphics)
        If Not bMenuON Then Exit Sub
        Dim y As Double = 100
        drawLine(g, title, y, Color.Orange)
        For i As Integer = 0 To items.Count - 1
            y += 30
            If i = index Then
                drawLine(g, "> " & items(i).text & items(i).descriptionAdd, y, Color.Yellow)
            Else
                drawLine(g, items(i).text & items(i).descriptionAdd, y, Color.White)
            End If
        Next
        y += 15
        For Each s As String In description_fixed
            y += 30
            drawLine(g, s, y, Color.LightGray)
        Next
        If index < items.Count Then
            For Each s As String In items(index).description_full
                y += 30
                drawLine(g, s, y, Color.LightGray)
            Next
        End If
    End Sub
End Class
