' Reads controller input through game natives: button states by numeric code, and analogue stick
' positions scaled by sensitivity multipliers from an INI file. Every query returns nothing useful
' unless control_enabled is set and the game reports a controller in use. Button queries advance
' PacketNumber. Stick updates require PacketNumber above zero, so the order of these calls decides
' whether sticks refresh.
Imports GTA
Imports GTA.Native

Public Class XControls

    ''' <summary>
    ''' Out-parameters filled by GET_POSITION_OF_ANALOGUE_STICKS; their values are scaled into
    ''' leftSitck and rightStick.
    ''' </summary>
    Private leftSitck_x As New Pointer(GetType(Integer))
    Private leftSitck_y As New Pointer(GetType(Integer))
    Private rightStick_x As New Pointer(GetType(Integer))
    Private rightStick_y As New Pointer(GetType(Integer))

    Public leftSitck As Vector2
    Public rightStick As Vector2

    ''' <summary>
    ''' Button codes are public and writable; getButtonName and the queries compare against whatever
    ''' values they currently hold.
    ''' </summary>
    Public BUTTON_BACK As Short = 13
    Public BUTTON_START As Short = 12
    Public BUTTON_X As Short = 14
    Public BUTTON_Y As Short = 15
    Public BUTTON_A As Short = 16
    Public BUTTON_B As Short = 17

    Public BUTTON_DPAD_UP As Short = 8
    Public BUTTON_DPAD_DOWN As Short = 9
    Public BUTTON_DPAD_LEFT As Short = 10
    Public BUTTON_DPAD_RIGHT As Short = 11


    Public BUTTON_TRIGGER_LEFT As Short = 5
    Public BUTTON_TRIGGER_RIGHT As Short = 7


    Public BUTTON_BUMPER_LEFT As Short = 4
    Public BUTTON_BUMPER_RIGHT As Short = 6

    Public BUTTON_STICK_LEFT As Short = 18
    Public BUTTON_STICK_RIGHT As Short = 19

    Public control_enabled As Boolean = True

    ''' <summary>
    ''' Incremented by each button query and wrapped to 0 after 9999. For example, at 9999 the next
    ''' query sets it to 0, and stick updates are skipped until another query raises it to 1.
    ''' </summary>
    Public PacketNumber As Integer = 0

    Private leftStickSensibilityMultiplier As Double = 1.0
    Private rightStickSensibilityMultiplier As Double = 1.0

    ''' <summary>
    ''' Reverse lookup by the current field values; the first match in this chain wins, and an
    ''' unknown code gives "None".
    ''' </summary>
    Function getButtonName(ByVal button As Short) As String
        If button = Me.BUTTON_A Then
            Return "A"
        ElseIf button = Me.BUTTON_B Then
            Return "B"
        ElseIf button = Me.BUTTON_X Then
            Return "X"
        ElseIf button = Me.BUTTON_Y Then
            Return "Y"
        ElseIf button = Me.BUTTON_BACK Then
            Return "Back"
        ElseIf button = Me.BUTTON_START Then
            Return "Start"
        ElseIf button = Me.BUTTON_DPAD_DOWN Then
            Return "Down"
        ElseIf button = Me.BUTTON_DPAD_LEFT Then
            Return "Left"
        ElseIf button = Me.BUTTON_DPAD_RIGHT Then
            Return "Right"
        ElseIf button = Me.BUTTON_DPAD_UP Then
            Return "Up"
        ElseIf button = Me.BUTTON_TRIGGER_LEFT Then
            Return "Left trigger"
        ElseIf button = Me.BUTTON_TRIGGER_RIGHT Then
            Return "Right trigger"
        ElseIf button = Me.BUTTON_BUMPER_LEFT Then
            Return "Left bumper"
        ElseIf button = Me.BUTTON_BUMPER_RIGHT Then
            Return "Right bumper"
        ElseIf button = Me.BUTTON_STICK_LEFT Then
            Return "Left stick"
        ElseIf button = Me.BUTTON_STICK_RIGHT Then
            Return "Right stick"
        Else
            Return "None"
        End If
    End Function

    Public Sub New()
        Me.leftSitck_x.SetValue(0)
        Me.leftSitck_y.SetValue(0)
        Me.rightStick_x.SetValue(0)
        Me.rightStick_y.SetValue(0)

        Dim myIni As New CustomIniFile("")

        ' Both multipliers default to 1.0 when the "xbox_buttons" section lacks them.
        Me.leftStickSensibilityMultiplier = myIni.settingsGetDouble("leftStickSensibilityMultiplier", "xbox_buttons", Me.leftStickSensibilityMultiplier, True)
        Me.rightStickSensibilityMultiplier = myIni.settingsGetDouble("rightStickSensibilityMultiplier", "xbox_buttons", Me.rightStickSensibilityMultiplier, True)

        ' Starts above zero so stick updates work before any button query.
        Me.PacketNumber = 1
    End Sub

    Public Function usingController() As Boolean
        If Me.control_enabled = False Then
            Return False
        ElseIf Not [Function].Call(Of Boolean)("IS_USING_CONTROLLER") Then
            Return False
        Else
            Return True
        End If
    End Function

    Private timerUpdateLookInverted As DateTime = Now()
    Private rightStickYAxisCoef As Short = 1
    ''' <summary>
    ''' Each raw value is multiplied by its side's multiplier. For example, a raw 64 with multiplier
    ''' 1.5 gives 96, and right Y is also multiplied by -1 when look is inverted.
    ''' </summary>
    Public Sub UpdateAnalogueSticksData(Optional ByVal control_number As Short = 0)
        If Me.usingController AndAlso Me.PacketNumber > 0 Then

            [Function].Call("GET_POSITION_OF_ANALOGUE_STICKS", CInt(control_number), Me.leftSitck_x, Me.leftSitck_y, Me.rightStick_x, Me.rightStick_y)

            Me.leftSitck.X = Me.leftSitck_x.Value * Me.leftStickSensibilityMultiplier
            Me.leftSitck.Y = Me.leftSitck_y.Value * Me.leftStickSensibilityMultiplier
            Me.rightStick.X = Me.rightStick_x.Value * Me.rightStickSensibilityMultiplier
            Me.rightStick.Y = Me.rightStick_y.Value * Me.rightStickSensibilityMultiplier * rightStickYAxisCoef

            'update look invert configs
            If Now.Subtract(timerUpdateLookInverted).TotalMilliseconds > 1000 Then
                timerUpdateLookInverted = Now()
                If [Function].Call(Of Boolean)("IS_LOOK_INVERTED") Then
                    rightStickYAxisCoef = -1
                Else
                    rightStickYAxisCoef = 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False without querying when no controller is in use; otherwise it advances
    ''' PacketNumber and asks the game.
    ''' </summary>
    Public Function isButtonDown(ByVal button As Short, Optional ByVal control_number As Short = 0) As Boolean
        If Me.usingController() Then
            Me.PacketNumber += 1
            If Me.PacketNumber > 9999 Then Me.PacketNumber = 0
            Return [Function].Call(Of Boolean)("IS_BUTTON_PRESSED", CInt(control_number), CInt(button))
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same gate and counter as isButtonDown, but queries a press that has just happened rather
    ''' than a held button.
    ''' </summary>
    Public Function isButtonJustPressed(ByVal button As Short, Optional ByVal control_number As Short = 0)
        If Me.usingController() Then
            Me.PacketNumber += 1
            If Me.PacketNumber > 9999 Then Me.PacketNumber = 0
            Return [Function].Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", CInt(control_number), CInt(button))
        Else
            Return False
        End If
    End Function
End Class
