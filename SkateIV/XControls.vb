' Wraps the game's native controller calls for the script: each update reads both analogue sticks
' into four native pointers, scales them by per-stick multipliers from the settings file and flips
' the right stick's Y axis when the game's look-inverted option is on. Every read goes through
' usingController, so nothing is read when control_enabled is false or no controller is in use.
' PacketNumber ties the parts together: the constructor sets it to 1, each button query increments
' it and wraps it to 0 after 9999, and stick data is only read while it is above 0. Callers should
' run UpdateAnalogueSticksData each tick before reading leftSitck and rightStick.
Imports GTA
Imports GTA.Native

#Region "Stick_buttons"
Public Class XControls
    Private leftSitck_x As GTA.Native.Pointer
    Private leftSitck_y As GTA.Native.Pointer
    Private rightStick_x As GTA.Native.Pointer
    Private rightStick_y As GTA.Native.Pointer
    Public leftSitck As GTA.Vector2
    Public rightStick As GTA.Vector2
    ''' <summary>
    ''' These codes are passed straight to the native button queries; they are public fields, so
    ''' they can be remapped at run time.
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
    Public PacketNumber As Integer = 0
    Private leftStickSensibilityMultiplier As Double = 1
    Private rightStickSensibilityMultiplier As Double = 1
    Private timerUpdateLookInverted As Date = Now
    ''' <summary>
    ''' Either 1 or −1, multiplied into the right stick's Y; refreshed at most once a second.
    ''' </summary>
    Private rightStickYAxisCoef As Short = 1

    Public Function getButtonName(button As Short) As String
        ' The first matching check wins, so if two remapped codes are set equal, the earlier name
        ' is returned; a code that matches nothing gives "None".
        If button = BUTTON_A Then Return "A"
        If button = BUTTON_B Then Return "B"
        If button = BUTTON_X Then Return "X"
        If button = BUTTON_Y Then Return "Y"
        If button = BUTTON_BACK Then Return "Back"
        If button = BUTTON_START Then Return "Start"
        If button = BUTTON_DPAD_DOWN Then Return "Down"
        If button = BUTTON_DPAD_LEFT Then Return "Left"
        If button = BUTTON_DPAD_RIGHT Then Return "Right"
        If button = BUTTON_DPAD_UP Then Return "Up"
        If button = BUTTON_TRIGGER_LEFT Then Return "Left trigger"
        If button = BUTTON_TRIGGER_RIGHT Then Return "Right trigger"
        If button = BUTTON_BUMPER_LEFT Then Return "Left bumper"
        If button = BUTTON_BUMPER_RIGHT Then Return "Right bumper"
        If button = BUTTON_STICK_LEFT Then Return "Left stick"
        If button = BUTTON_STICK_RIGHT Then Return "Right stick"
        Return "None"
    End Function


    Public Sub New()
        leftSitck_x = New GTA.Native.Pointer(GetType(Integer))
        leftSitck_y = New GTA.Native.Pointer(GetType(Integer))
        rightStick_x = New GTA.Native.Pointer(GetType(Integer))
        rightStick_y = New GTA.Native.Pointer(GetType(Integer))

        ' Zeroed so that a read made before the first native call gives 0.
        leftSitck_x.SetValue(0)
        leftSitck_y.SetValue(0)
        rightStick_x.SetValue(0)
        rightStick_y.SetValue(0)

        Dim iniConf = New CustomIniFile("")
        ' Each multiplier passes its current value of 1 as the default, so that value is used when
        ' the setting is absent.
        leftStickSensibilityMultiplier = iniConf.settingsGetDouble("leftStickSensibilityMultiplier", "xbox_buttons", leftStickSensibilityMultiplier, True)
        rightStickSensibilityMultiplier = iniConf.settingsGetDouble("rightStickSensibilityMultiplier", "xbox_buttons", rightStickSensibilityMultiplier, True)
        ' Must be above 0, or UpdateAnalogueSticksData reads nothing.
        PacketNumber = 1

    End Sub


    Function usingController() As Boolean
        usingController = control_enabled AndAlso GTA.Native.Function.Call(Of Boolean)("IS_USING_CONTROLLER")

    End Function


    ''' <summary>
    ''' Update analogue sticks data. Stick number (control_number) is based on order of connections, 0 = leftmost user.
    ''' </summary>
    ''' <param name="control_number">Stick number. 0 default for first connected user.</param>
    ''' <remarks></remarks>
    Sub UpdateAnalogueSticksData(Optional control_number As Short = 0)

        If usingController() AndAlso PacketNumber > 0 Then

            ' The native call writes raw stick values into the four pointers, which are read back
            ' and scaled just below.
            GTA.Native.Function.Call("GET_POSITION_OF_ANALOGUE_STICKS", control_number, leftSitck_x, leftSitck_y, rightStick_x, rightStick_y)


            leftSitck.X = leftSitck_x.Value * leftStickSensibilityMultiplier
            leftSitck.Y = leftSitck_y.Value * leftStickSensibilityMultiplier
            rightStick.X = rightStick_x.Value * rightStickSensibilityMultiplier
            ' Example: a raw value of 50 with multiplier 1.5 and look inverted gives 50 × 1.5 × −1
            ' = −75.
            rightStick.Y = rightStick_y.Value * rightStickSensibilityMultiplier * rightStickYAxisCoef


            'check every sec whether look inverted has been turned on or not
            If (Now.Subtract(timerUpdateLookInverted).TotalMilliseconds > 1000) Then
                ' The timer starts at construction, so the first inversion check happens about a
                ' second later; until then the coefficient stays 1.
                timerUpdateLookInverted = Now
                If GTA.Native.Function.Call(Of Boolean)("IS_LOOK_INVERTED") Then
                    rightStickYAxisCoef = -1
                Else
                    rightStickYAxisCoef = 1
                End If
            End If

        End If
    End Sub

    Public Function isButtonDown(button As Short, Optional control_number As Short = 0) As Boolean
        If usingController() Then
            PacketNumber += 1
            ' After the wrap, PacketNumber stays 0 until the next button query, and stick updates
            ' are skipped during that gap.
            If PacketNumber > 9999 Then PacketNumber = 0
            Return GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_PRESSED", control_number, button)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns an Object that boxes the Boolean.
    ''' </summary>
    Public Function isButtonJustPressed(button As Short, Optional control_number As Short = 0)
        If usingController() Then
            PacketNumber += 1
            If PacketNumber > 9999 Then PacketNumber = 0
            Return GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", control_number, button)
        End If
        Return False
    End Function

End Class

#End Region
