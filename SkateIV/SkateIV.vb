' Adds skateboarding to the game as a Script whose Tick handler, general_tick, first loads
' settings, menus, animations, sounds, rails and tricks once. After that, each tick it advances
' attacks, menus, the rail editor and every skater, and reads the player's riding controls.
' TSkateBoy owns one ped's board and hidden collision body: key and pad input only set its click
' counters, timers and flags, and its tick turns them into rolling, ollies, flips, grabs, grinds,
' turns, braking, landings and crashes. TGrindLocation rails come from *_grind.ini files in the
' mod folder or are rebuilt every second from nearby bench models, and grindTick steers the board
' along them. The Shared lists skatersList, grindPointsList, closeGrindPointsList and
' attackInProgressList, together with the Shared helpers created in loadMod, are the state the
' nested classes share with the script, so no nested code may run before loading. TAttack swings a
' carried board at nearby peds and vehicles.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports GTA

Public Class SkateIV
    Inherits Script

    ''' <summary>
    ''' Display name used for the mod folder path, the main menu title, the console help line and
    ''' the mod-menu registration, so renaming it also moves where rails and sounds are read and
    ''' written.
    ''' </summary>
    Private scriptDisplayName As String = "Skate IV"
    Private scriptCommandLine As String = "SkateIV"
    ''' <summary>
    ''' Parsed into the script's GUID by waitForModMenuResponse before registering with the mod
    ''' menu; a value New Guid cannot parse makes that call throw, and the error is reported through
    ''' debugMsg instead of registering.
    ''' </summary>
    Private sGUI As String = "f0003cc6-125d-49d9-aab8-ec5f9bedf1d3"
    ''' <summary>
    ''' Set once in loadMod from the session check; every event handler returns at once while it is
    ''' False, so the script stays inert in an unsupported session.
    ''' </summary>
    Private bModOK As Boolean = False
    ''' <summary>
    ''' Shared random source, seeded from the current millisecond in loadMod; it picks the
    ''' carried-board attack in randomizeAttack and the numeric part of new rail names in
    ''' saveEditGrind.
    ''' </summary>
    Private Shared TRandom As Random
    ''' <summary>
    ''' The helper instances here are Shared so the nested TSkateBoy and TAttack classes can reach
    ''' them without a script instance; loadMod creates them before any skater or attack exists, so
    ''' nested code must not run before loading finishes.
    ''' </summary>
    Private Shared myNative As SomeNativeCalls
    Private Shared OH As ObjectsHandler
    Private Shared myControl As XControls
    Private Shared DisplayMessage As SomeNativeCalls.TDisplayMsg

    ''' <summary>
    ''' Menus are built in loadMod. fakeKeyDown offers each key to at most one of them, checking the
    ''' deck, main, trick list, rail finder and rail editor menus in that order.
    ''' </summary>
    Private mMenu As Menuz
    Private mGrindEditMenu As Menuz
    Private mFindingGrindMenu As Menuz
    Private mTrickList As Menuz
    Private mSkateMenu As Menuz
    Private mDeckSelecion As Menuz

    ''' <summary>
    ''' Set True both after a full load and after a failed session check, so loadMod never runs
    ''' twice; bModOK then decides whether anything else runs.
    ''' </summary>
    Private bModLoaded As Boolean = False
    ''' <summary>
    ''' Stamped by the constructor; loadMod only proceeds once 300 ms have passed since this time.
    ''' </summary>
    Private timerLoadMod As Date
    ''' <summary>
    ''' Relative to the game's working directory. loadMod creates the folder if missing and extracts
    ''' the sound files here; rails are saved and loaded as *_grind.ini files in it.
    ''' </summary>
    Private modFolder As String = ".\Scripts\" & scriptDisplayName & "\"
    ''' <summary>
    ''' Distance of the follow camera behind the board; the mouse wheel changes it by 0.25 per notch
    ''' in camTick and each change is written to the settings.
    ''' </summary>
    Private camDistance As Double = 6
    ''' <summary>
    ''' Animation sets loaded in loadMod: the board and rider moves, and the two melee sets TAttack
    ''' plays when the board is swung.
    ''' </summary>
    Private Shared animSet As GTA.AnimationSet
    Private Shared animSetAttack_1 As GTA.AnimationSet
    Private Shared animSetAttack_2 As GTA.AnimationSet
    Private bAddedToModsList As Boolean = False
    ''' <summary>
    ''' toggleSkate and grabSkate stamp this so general_tick ignores the skate-menu key for 500 ms,
    ''' which keeps the same key press from reopening the menu right after an action.
    ''' </summary>
    Private timerIgnoreSkateMenu As Date = Now
    ''' <summary>
    ''' Limits skate-menu selection moves to one step per 100 ms while the menu is held open.
    ''' </summary>
    Private timerWaitChangeSkateMenuItem As Date = Now
    ''' <summary>
    ''' Keyboard bindings, read from the hotkeys section of the settings in loadMod with defaults W,
    ''' S, A, D, Space, NumPad4, NumPad6, NumPad7 and K.
    ''' </summary>
    Private hkFlipTrick As System.Windows.Forms.Keys
    Private hkGrabTrick As System.Windows.Forms.Keys
    Private hkGrindTrick As System.Windows.Forms.Keys
    Private hkChargeOllie As System.Windows.Forms.Keys
    Private hkForward As System.Windows.Forms.Keys
    Private hkBreak As System.Windows.Forms.Keys
    Private hkLeft As System.Windows.Forms.Keys
    Private hkRight As System.Windows.Forms.Keys
    Private hkToggleSkate As System.Windows.Forms.Keys

    ''' <summary>
    ''' Preview board floating in front of the camera while the deck menu is open; general_tick
    ''' deletes it whenever the highlighted deck changes and recreates it with the new model.
    ''' </summary>
    Private skateSelObject As GTA.Object = Nothing
    Private skateSelObjectActualModel As String = "skate_1"
    Private skateSelRotation As Vector3
    ''' <summary>
    ''' -1 never equals a menu index, so opening the deck menu always loads the preview model for
    ''' the highlighted item.
    ''' </summary>
    Private previousDeckIndex As Int16 = -1
    Private skateSelDistance As Double = 2
    ''' <summary>
    ''' Throttles preview creation to one attempt per second; code that wants it at once sets this
    ''' an hour in the past.
    ''' </summary>
    Private timerCreateSkateSelObject As Date = Now
    Private Shared soundOllie As SomeNativeCalls.NIBSoundPlayer
    Private Shared soundLand As SomeNativeCalls.NIBSoundPlayer
    ''' <summary>
    ''' Looping slide sounds for grinds; grindTick picks soundSlideBoard as soundSlideToUse when a
    ''' grind starts, and stopGrind stops whichever one is in use.
    ''' </summary>
    Private Shared soundSlideBoard As SomeNativeCalls.TSmoothSoundChange
    Private Shared soundSlide5050 As SomeNativeCalls.TSmoothSoundChange
    Private Shared soundSlideToUse As SomeNativeCalls.TSmoothSoundChange
    ''' <summary>
    ''' True only when all four sound files were extracted and their players created in loadMod;
    ''' while False the player's ollie falls back to a game sound and the landing sound is skipped.
    ''' </summary>
    Private Shared bSoundsOk As Boolean = False

    ''' <summary>
    ''' Edge flags for the trick keys: a trick is attempted only while its flag is True, and the
    ''' flag is set back to True only in a tick when none of the trick keys is held, so holding a
    ''' key gives one attempt. The X variants serve the controller in controlTick.
    ''' </summary>
    Private bFlipTrickButtonUp As Boolean = True
    Private bFlipTrickXButtonUp As Boolean = True
    Private bGrabTrickButtonUp As Boolean = True
    Private bGrabTrickXButtonUp As Boolean = True
    ''' <summary>
    ''' The grind flags are Shared because TSkateBoy.grindTick clears them when a grind starts.
    ''' </summary>
    Private Shared bGrindTrickButtonUp As Boolean = True
    Private Shared bGrindTrickXButtonUp As Boolean = True
    ''' <summary>
    ''' Counts one-second ticks; with the threshold of 1 in oneSecTick, the automatic bench rails
    ''' are rebuilt every second.
    ''' </summary>
    Private timeCountReloadAutoGrindModels As Int16 = 0

    ''' <summary>
    ''' Boards are the models skate_1 up to skate_&lt;count&gt;; loadMod prepares each one and the
    ''' deck preview clamps its model number into 1..count.
    ''' </summary>
    Private Shared skateModelsCount As Int16 = 6
    Public Class THalfLocation
        Public pos As Vector3
        Public angle As Double = 45
    End Class

    Partial Public Class TSkateBoy
        ''' <summary>
        ''' One trick: its board and rider animation names, playback speeds and timing points given
        ''' as fractions of the rider animation, as returned by trickTime. The constructor registers
        ''' every trick in the shared tricksList, where findTrick looks it up by rider animation
        ''' name.
        ''' </summary>
        Public Class TTrick
            Public name As String = "noname"
            Public skateAnim As String = "idle"
            Public pedAnim As String = "ped_idle"
            ''' <summary>
            ''' Rider and board animation speeds; the playbackspeed property sets both, while
            ''' assigning one field directly, as createTricks does for the airwalk, changes only
            ''' that side.
            ''' </summary>
            Public pplaybackSpeed As Double = 3
            Public skatePlaybackspeed As Double = 3

            ''' <summary>
            ''' tick treats landing before minFinishTime of a non-grind trick as a crash, and
            ''' trickTick ends the trick once finishTime is reached; olliePushTime is set per trick
            ''' in createTricks.
            ''' </summary>
            Public minFinishTime As Double = 0.65
            Public finishTime As Double = 0.95
            Public olliePushTime As Double = 0.28

            ''' <summary>
            ''' Grab tricks freeze both animations between grabStart and grabEnd while the grab key
            ''' is held, see trickTick; with 0.13 and 0.86 the pose can be held anywhere in that
            ''' span.
            ''' </summary>
            Public grabTrick As Boolean = False
            Public grabStart As Double = 0.13
            Public grabEnd As Double = 0.86

            'Need to set these variable when "grind" type trick is created:
            Public bGrind As Boolean = False
            ''' <summary>
            ''' Shown by msg when trick names are on; grinds show displayNameSec instead when
            ''' grindTick finds the board's back half nearer the rail.
            ''' </summary>
            Public displayName As String = ""
            Public displayNameSec As String = ""
            ''' <summary>
            ''' Declared without a type, so it is an Object property; the setter copies the value
            ''' into both speed fields, converting it to Double.
            ''' </summary>
            Public Property playbackspeed
                Get
                    Return pplaybackSpeed
                End Get
                Set(val)
                    pplaybackSpeed = val
                    skatePlaybackspeed = val
                End Set
            End Property

            ''' <summary>
            ''' Example: New TTrick("flip", "Flip") gives skateAnim "flip" and pedAnim "ped_flip".
            ''' Each construction appends to tricksList and findTrick returns the first match, so a
            ''' repeated name resolves to the earliest trick.
            ''' </summary>
            Public Sub New(sTrick As String, sTrickName As String)
                name = sTrick
                displayName = sTrickName
                skateAnim = sTrick
                pedAnim = "ped_" + sTrick
                TSkateBoy.tricksList.Add(Me)
            End Sub
        End Class
        ''' <summary>
        ''' Filled once by createTricks during loadMod and shared by all skaters.
        ''' </summary>
        Private Shared tricksList As New List(Of TTrick)

        ''' <summary>
        ''' The visible board; collisionBody is a hidden second object that attachCollisions joins
        ''' physically to the board and that carries the rider, so crashCollTick can detect hits on
        ''' it.
        ''' </summary>
        Public mySkate As GTA.Object = Nothing
        ''' <summary>
        ''' Smoothed board speed: each tick moves it 20% of the way toward the current speed, e.g.
        ''' from 10 with a speed of 5 it becomes 9.
        ''' </summary>
        Public avgSpeed As Double = 0
        Public boy As GTA.Ped = Nothing
        Public collisionBody As GTA.Object = Nothing
        ''' <summary>
        ''' Both flags ask attachCollisions to make the physical attach 100 ms after
        ''' timerAttachWheels. bAttachWheels starts True and is cleared by the first attach; if
        ''' bAttachWheelsSec is not also set then, that first attach lifts the board one unit and
        ''' toggles the ride.
        ''' </summary>
        Private bAttachWheels As Boolean = True
        Private bAttachWheelsSec As Boolean = False
        Private timerAttachWheels As Date = Now
        ''' <summary>
        ''' True while the ped is off the board: at creation, after getting off or crashing, and
        ''' while carrying it; tick does nothing past its get-off handling while it is True.
        ''' </summary>
        Public notInSkate As Boolean = True
        ''' <summary>
        ''' Turning coefficients: each turn call adds 0.02 (0.03 in the air) up to 1, so a held turn
        ''' speeds up; tick puts a coefficient back to 0.1 in any tick without a call in that
        ''' direction.
        ''' </summary>
        Private turnLeftCoef As Double = 0.1 'turning speed
        Private turnRightCoef As Double = 0.1
        Private bTurningLeft As Boolean = False 'Use to start/absort "turning speed" changes
        Private bTurningRight As Boolean = False

        ''' <summary>
        ''' Stamped at the end of startupRide; crash() does nothing within 2000 ms of it, so the
        ''' drop onto the ground at start cannot end the ride.
        ''' </summary>
        Private timerInSkate As Date = Now
        Private speedInCoef As Double = 1 'Speed In coeficient, Used to smooth start and ollie animations

        ''' <summary>
        ''' chargeOllie restamps this every tick the key is held; tick counts the key as down while
        ''' the stamp is under 100 ms old, so a release is noticed about 100 ms later.
        ''' </summary>
        Public timerOllieDown As Date ' "space" press/down timer, used to start ollie lift effect

        ''' <summary>
        ''' Start of the current charge; on release the charge fraction is elapsed milliseconds /
        ''' 1000, capped at 1.
        ''' </summary>
        Public timerChargingOllie As Date
        Private bChargingOllie As Boolean = False

        ''' <summary>
        ''' Set when the ollie fires and cleared at the jump's apex or on landing; performGrabTrick
        ''' refuses while it is set.
        ''' </summary>
        Private bOllieBeingExecuted As Boolean = False

        Private bWaitOllieFinish As Boolean = False

        Private bPerformLandAnim As Boolean = False
        Private bWaitLandAnimFinish As Boolean = False
        Private timerSinceLastCloseToGround As Date = Now
        Private timerSinceLastGroundCollision As Date = Now

        Public wasInAir As Boolean = False
        Private lastAnim As String = ""
        Private lastAnimPed As String = ""

        ''' <summary>
        ''' Smoothed vertical speed, moved halfway toward the current Z velocity each tick: from 0,
        ''' a steady fall of -20 reads -10, then -15, then -17.5. Landing below -15 crashes, and
        ''' crash() scales its damage by it.
        ''' </summary>
        Private avgZVel As Double = 0 'used to crash when crash to ground at high speed

        ''' <summary>
        ''' Previous smoothed speed minus current speed, so a sudden slowdown is positive;
        ''' crashCollTick crashes above 3 when a collision was recorded.
        ''' </summary>
        Private avgSpeedChange As Double = 0 'Speed change, used to stop ped when crash

        ''' <summary>
        ''' Nothing while just riding; a grind trick stays here for the whole grind.
        ''' </summary>
        Public actualTrick As TTrick 'Actual trick anmation

        ''' <summary>
        ''' Each direction keeps a click count; the setter stamps a reset time, and the100msSubTick
        ''' zeroes a count 600 ms after its last change. Trick choice reads these, so a direction
        ''' press must come within about 600 ms before the trick key.
        ''' </summary>
        Public Property rightClicks() As Int16
            Get
                Return rightClicksValue
            End Get
            Set(ByVal val As Int16)
                rightClicksValue = val
                timerResetrightClicks = Now
            End Set
        End Property
        Private rightClicksValue As Int16 = 0

        Public Property leftClicks() As Int16
            Get
                Return leftClicksValue
            End Get
            Set(ByVal val As Int16)
                leftClicksValue = val
                timerResetleftClicks = Now
            End Set
        End Property
        Private leftClicksValue As Int16 = 0

        Public Property upClicks() As Int16
            Get
                Return upClicksValue
            End Get
            Set(ByVal val As Int16)
                upClicksValue = val
                timerResetupClicks = Now
            End Set
        End Property
        Private upClicksValue As Int16 = 0

        Public Property downClicks() As Int16
            Get
                Return downClicksValue
            End Get
            Set(ByVal val As Int16)
                downClicksValue = val
                timerResetdownClicks = Now
            End Set
        End Property
        Private downClicksValue As Int16 = 0

        Private timerResetrightClicks As Date = Now
        Private timerResetleftClicks As Date = Now
        Private timerResetupClicks As Date = Now
        Private timerResetdownClicks As Date = Now

        ''' <summary>
        ''' Whether the ped was already in the air when the current trick started.
        ''' </summary>
        Private trickInMidAir As Boolean = False
        ''' <summary>
        ''' Multiplier on grab-trick animation speed: 0 holds the pose, 1 plays it.
        ''' </summary>
        Private grabTrickAnimCoef As Int16 = 1
        Private grabTrick_Holding As Boolean = True

        ''' <summary>
        ''' Height of the board over the ground found below it; landing needs under 0.3 and taking
        ''' off needs over 0.3.
        ''' </summary>
        Public groundDist As Double = 0
        Public groundPos As Vector3

        ''' <summary>
        ''' Board animation waiting to be started; trickTick starts both animations when it is
        ''' non-empty and then empties it, so each trick starts once.
        ''' </summary>
        Private skateAnimToplay As String = ""

        ''' <summary>
        ''' Per-skater timer and counter for the100msSubTick, separate from the script's own pair.
        ''' </summary>
        Private timer100ms As Date = Now
        Private oneSecCounter As Int16 = 0

        ''' <summary>
        ''' closePedsList is refreshed each second with living peds within 20 of the board;
        ''' ignorePedsList holds peds already knocked aside and is cleared at the same time, so one
        ''' ped is hit at most once per second.
        ''' </summary>
        Private closePedsList As New List(Of GTA.Ped)
        Private ignorePedsList As New List(Of GTA.Ped)
        Private bPlayingPunchAnim As Boolean = False
        Private punchAnim As String = ""
        Private bPlayingAccelerateAnim As Boolean = False
        Private accelAnim As String = ""
        Private timeIgnoreCrash As Date = Now
        ''' <summary>
        ''' keepRotationTick leaves out the sideways tilt correction while this is True.
        ''' </summary>
        Private wasIgnoringCrash As Boolean = False
        Private timerFixSkateRotation As Date = Now
        Private bFixSkateRotation As Boolean = False
        Private fixSkateRotTarget As Double = 90
        Private skateOriginalHeading As Double = 0

        ''' <summary>
        ''' tmpSkateVelocity is the board velocity read at the start of tick; forwardVel is its part
        ''' along the board's forward axis, used for grind speed, braking and ped hits.
        ''' </summary>
        Private tmpSkateVelocity As Vector3
        Private forwardVel As Vector3
        Private tmpTimeSinceLastCloseToGround As Double = 0
        Private tmpTimeSinceLastGroundCollision As Double = 0
        ''' <summary>
        ''' performingGrind is True from grind start until stopGrind; tick skips rotation control
        ''' and rolling physics while it holds.
        ''' </summary>
        Public performingGrind As Boolean = False
        Public wasPerformingGrind As Boolean = False

        ''' <summary>
        ''' Rail being ridden and the index of the resampled point the board heads for;
        ''' lastDistanceFromGrindPos starts at 100 so the first distance check never counts as
        ''' passing the point.
        ''' </summary>
        Private actualGrindPoint As TGrindLocation = Nothing
        Private nextGrindPosIndex As Int16 = 0
        Private tmpGrindDir As Vector3
        Private lastDistanceFromGrindPos As Double = 100
        ''' <summary>
        ''' Speed along the rail, started from the forward speed and changed by slope every tick;
        ''' below 2 the ped crashes.
        ''' </summary>
        Private grindSpeed As Double = 0

        ''' <summary>
        ''' break() stamps timerBreak; tick counts as braking while it is under 100 ms old.
        ''' </summary>
        Public timerBreak As Date = Now
        Public timerNotBreak As Date = Now
        Private breaking As Boolean = False

        ''' <summary>
        ''' Stored as the wanted board heading plus 180 and wrapped; keepRotationTick turns the
        ''' board toward targetHeading - 180.
        ''' </summary>
        Public targetHeading As Double = 0

        Private performTrickOllie As Boolean = False
        Private waitChargeOllie As Boolean = False
        Private ZChangeRequired As Double = 0
        Private targetZValue As Double = 0

        ''' <summary>
        ''' Stamped every tick the grab key or controller B is held; trickTick keeps a grab pose
        ''' only while this is under 100 ms old.
        ''' </summary>
        Public timerHoldTrick As Date

        Private timerSinceLastKick As Date = Now
        ''' <summary>
        ''' Kicks are spaced at least 1000 ms apart by this timer.
        ''' </summary>
        Private timerAgroKick As Date = Now
        Private doAgroKick As Boolean = False
        ''' <summary>
        ''' Speed added by one kick: each accepted kick raises it by 2 up to 10, and each brake call
        ''' above base speed lowers it by 1 down to 0.
        ''' </summary>
        Private agroKickSpeedInc As Double = 0
        ''' <summary>
        ''' Stamped when closeToHalfPipe matches the board's position; for 5000 ms afterwards the
        ''' board keeps its tilt in the air and the collision body copies its rotation.
        ''' </summary>
        Private timerSinceLastHalfUse As Date = Now
        ''' <summary>
        ''' Forward speed cap: 9 by default, +0.5 per agroKick call while under 12, and pulled down
        ''' by braking to 90% of current forward speed but never below 9.
        ''' </summary>
        Public maxSpeed As Double = 9
        ''' <summary>
        ''' grindTick searches for a rail only within 100 ms of this stamp, which the grind key
        ''' sets; it starts over an hour back so no search runs before the key is used.
        ''' </summary>
        Public timerGrindTrickDown As Date = Now - New TimeSpan(1, 1, 1)

        ''' <summary>
        ''' Refreshed each second with all half-pipe objects found in the world.
        ''' </summary>
        Private halfObjects As New List(Of GTA.Object)
        Private halfLocations As New List(Of Vector3)

        Private timerKeepBodyColRotation As Date = Now

        ''' <summary>
        ''' Handle of the rolling sound, -1 when none is playing; bStartWheelsSound asks tick to
        ''' start it once forward speed passes 1.
        ''' </summary>
        Private soundID As Integer = -1
        Private bStartWheelsSound As Boolean = True

        ''' <summary>
        ''' Flat direction of travel scaled to 0.21; kept when the board is almost still, and used
        ''' as the probe offset for ped hits and as the throw direction in crash.
        ''' </summary>
        Private lastMoveDir As Vector3
        Private timerKeepForwardMove As Date = Now
        ''' <summary>
        ''' Extra degrees added to the board's forward axis and to the camera's yaw.
        ''' </summary>
        Public headingOffset As Double = 0
        Private tempHeadingOffset As Double = 0
        Public lookBackward As Boolean = False
        ''' <summary>
        ''' After startupRide the first landing fires one kick at once.
        ''' </summary>
        Private performFirstFwKick As Boolean = True
        ''' <summary>
        ''' While either flag is set, tick waits for the get-in or get-off animation and camTick
        ''' switches the custom camera off.
        ''' </summary>
        Public waitGetInANim As Boolean = False
        Public waitGetOffAnim As Boolean = False

        ''' <summary>
        ''' True while the board is carried in hand; oneSecTick keeps the carrying walk style on the
        ''' ped.
        ''' </summary>
        Public skateOnHands As Boolean = False


        ''' <summary>
        ''' Adds itself to skatersList before creating anything, then creates the board 15 units out
        ''' at the creation point and the collision body 3 units back along the camera view. Any
        ''' failure throws into remove(), which takes the skater out of skatersList again;
        ''' toggleSkate detects failure that way.
        ''' </summary>
        Public Sub New(p As GTA.Ped)
            boy = p
            If boy Is Nothing = False Then
                Dim pos As Vector3
                pos = SomeNativeCalls.getCreationPos(15)

                skatersList.Add(Me)
                Try
                    mySkate = World.CreateObject(sSkateModel, pos)


                    If mySkate Is Nothing = False Then
                        mySkate.CurrentRoom = boy.CurrentRoom
                        collisionBody = World.CreateObject("skate_fbody", pos - Game.CurrentCamera.Direction * 3)
                        If collisionBody Is Nothing Then Throw New Exception("e2")
                        collisionBody.CurrentRoom = boy.CurrentRoom
                    Else
                        Throw New Exception("e1")
                    End If
                Catch
                    [remove]()
                End Try
            End If
        End Sub
        ''' <summary>
        ''' True when any running TAttack has this ped as attacker; general_tick uses it so one
        ''' swing runs at a time.
        ''' </summary>
        Public Function attackInProgress() As Boolean
            Dim result As Boolean = False
            For Each a In attackInProgressList
                If a.attacker = boy Then
                    result = True
                    Exit For
                End If
            Next
            Return result
        End Function
        ''' <summary>
        ''' On the ground the target is rebuilt from the current heading: heading 90 with
        ''' coefficient 0.1 gives 90 + 2.5 + 180 = 272.5. In the air it accumulates instead, 2 x 0.1
        ''' + 3 x 1.1 = 3.5 degrees per call at that coefficient.
        ''' </summary>
        Public Sub turnLeft()
            If wasInAir Then
                targetHeading += 2 * turnLeftCoef
            Else
                targetHeading = mySkate.Heading + 25 * turnLeftCoef + 180
            End If
            If wasInAir Then targetHeading += 3 * (turnLeftCoef + 1)
            If targetHeading > 360 Then targetHeading = targetHeading Mod 360
            If turnLeftCoef < 1 Then
                turnLeftCoef += 0.02
                If wasInAir Then turnLeftCoef += 0.01
                If turnLeftCoef > 1 Then turnLeftCoef = 1
            End If
            bTurningLeft = True
        End Sub
        ''' <summary>
        ''' Mirror of turnLeft with the offsets subtracted; tick resets its coefficient the same
        ''' way.
        ''' </summary>
        Public Sub turnRight()
            If wasInAir Then
                targetHeading -= 2 * turnRightCoef
            Else
                targetHeading = mySkate.Heading - 25 * turnRightCoef + 180
            End If
            If wasInAir Then targetHeading -= 3 * (turnRightCoef + 1)
            If targetHeading < 0 Then targetHeading = targetHeading Mod 360
            If turnRightCoef < 1 Then
                turnRightCoef += 0.02
                If wasInAir Then turnRightCoef += 0.01
                If turnRightCoef > 1 Then turnRightCoef = 1
            End If
            bTurningRight = True
        End Sub
        ''' <summary>
        ''' Each object is released in its own Try so a missing or already removed part does not
        ''' stop the rest. The player's ped is never marked as no longer needed. Callers loop over
        ''' skatersList backwards because this removes the skater from it.
        ''' </summary>
        Public Sub remove()
            If Me Is playerSkate Then playerSkate = Nothing
            Try
                boy.Detach()
                boy.PreventRagdoll = False
                If boy.Health < 0 Then boy.isRagdoll = True
                If boy <> Game.LocalPlayer.Character Then boy.NoLongerNeeded()
            Catch
            End Try
            Try
                collisionBody.Detach()
                collisionBody.NoLongerNeeded()
                collisionBody.Collision = False
            Catch

            End Try
            Try
                mySkate.Detach()
                mySkate.NoLongerNeeded()
            Catch

            End Try

            If soundID > 0 Then SomeNativeCalls.stopSound(soundID)

            skatersList.Remove(Me)
        End Sub
        ''' <summary>
        ''' Only stamps on the ground or on a rail, so holding the key in the air never starts a
        ''' charge.
        ''' </summary>
        Public Sub chargeOllie()
            If wasInAir = False OrElse performingGrind = True Then
                timerOllieDown = Now
            End If
        End Sub
        ''' <summary>
        ''' Compares rider animation names case-insensitively, so "ped_flip_varialKickflip" finds
        ''' "ped_flip_varialkickflip"; returns Nothing when no trick matches.
        ''' </summary>
        Private Function findTrick(ByVal sName As String) As TTrick
            For Each t In tricksList
                If t.pedAnim.ToLower = sName.ToLower Then
                    Return t
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Progress of the rider's trick animation as returned by the animation set, 0 when there
        ''' is no trick.
        ''' </summary>
        Public Function trickTime() As Double
            If actualTrick Is Nothing = False Then Return boy.Animation.GetCurrentAnimationTime(animSet, actualTrick.pedAnim)
            Return 0
        End Function
        ''' <summary>
        ''' Starts a flip from the ground, from a grind or in the air, but not while another
        ''' non-grind trick plays. With no clicks pending the stick is read by checkTrickCliks. Two
        ''' directions pick the combined flips, e.g. right plus back gives flip_varialKickflip; a
        ''' single right press gives the plain flip. Counters are zeroed whether or not a trick was
        ''' found. Returns True when one started.
        ''' </summary>
        Public Function performFlipTrick() As Boolean
            If actualTrick Is Nothing = False AndAlso actualTrick.bGrind = False Then Return False
            Dim sTrick As String = "flip"
            If leftClicks = 0 AndAlso rightClicks = 0 AndAlso upClicks = 0 AndAlso downClicks = 0 Then checkTrickCliks()
            If leftClicks >= 1 AndAlso downClicks >= 1 Then
                sTrick += "_varialheelflip"
            ElseIf leftClicks >= 1 AndAlso upClicks >= 1 Then
                sTrick += "_inwardheelflip"
            ElseIf rightClicks >= 1 AndAlso downClicks >= 1 Then
                sTrick += "_varialKickflip"
            ElseIf rightClicks >= 1 AndAlso upClicks >= 1 Then
                sTrick += "_360Kickflip"
            ElseIf leftClicks >= 1 Then
                sTrick += "_heelflip"
            ElseIf rightClicks >= 1 Then
                sTrick = sTrick
            ElseIf upClicks >= 2 Then
                sTrick += "_hardflip"
            ElseIf downClicks >= 2 Then
                sTrick += "_hospitalFlip"
            ElseIf upClicks = 1 Then
                sTrick += "_fsshuvit"
            ElseIf downClicks = 1 Then
                sTrick += "_shuvit"
            Else
                sTrick = sTrick
            End If
            bPlayingPunchAnim = False
            bWaitOllieFinish = False

            Dim t As TTrick = Nothing
            t = findTrick("ped_" & sTrick)
            trickInMidAir = wasInAir
            rightClicks = 0
            leftClicks = 0
            upClicks = 0
            downClicks = 0

            If t Is Nothing = False Then
                t.skateAnim = t.skateAnim
                skateAnimToplay = t.skateAnim
                ' From a rail or the ground the board is popped up by 10 and the ollie sound
                ' plays; in the air the trick only animates.
                If performingGrind Then
                    stopGrind()
                    mySkate.Velocity += Vector3.WorldUp * 10
                    playOllieSound()
                ElseIf wasInAir = False Then
                    mySkate.Velocity += Vector3.WorldUp * 10
                    playOllieSound()
                End If
                actualTrick = t
                If bShowTrickNames = True Then msg(actualTrick.displayName)
                timerKeepForwardMove = Now

                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Only in the air after the apex, and only with no trick running. Direction clicks choose
        ''' the grab as in the trick list, indy when there are none, and the counters are zeroed on
        ''' every attempt.
        ''' </summary>
        Public Function performGrabTrick() As Boolean
            If wasInAir = False OrElse bOllieBeingExecuted = True Then Return False

            If actualTrick Is Nothing Then
                Dim sTrick As String = "grab"
                grabTrickAnimCoef = 1
                grabTrick_Holding = True
                If leftClicks = 0 AndAlso rightClicks = 0 AndAlso upClicks = 0 AndAlso downClicks = 0 Then checkTrickCliks()
                If leftClicks >= 1 AndAlso downClicks >= 1 Then
                    sTrick += "_airwalk"
                ElseIf leftClicks >= 1 AndAlso upClicks >= 1 Then
                    sTrick += "_cannonball"
                ElseIf rightClicks >= 1 AndAlso downClicks >= 1 Then
                    sTrick += "_benihana"
                ElseIf rightClicks >= 1 AndAlso upClicks >= 1 Then
                    sTrick += "_varialfingerflip"
                ElseIf leftClicks >= 1 Then
                    sTrick += "_crailgrab"
                ElseIf rightClicks >= 1 Then
                    sTrick += "_indy"
                ElseIf upClicks >= 1 Then
                    sTrick += "_nosegrab"
                ElseIf downClicks >= 1 Then
                    sTrick += "_tailgrab"
                Else
                    sTrick += "_indy"
                End If
                bPlayingPunchAnim = False
                bWaitOllieFinish = False
                ' If the grab name has no registered trick, actualTrick stays Nothing and False is
                ' returned, so the key may be tried again.
                actualTrick = findTrick("ped_" & sTrick)
                rightClicks = 0
                leftClicks = 0
                upClicks = 0
                downClicks = 0
                performTrickOllie = False
                waitChargeOllie = False
                If actualTrick Is Nothing = False Then
                    timerHoldTrick = Now
                    trickInMidAir = wasInAir
                    actualTrick.skateAnim = actualTrick.skateAnim
                    skateAnimToplay = actualTrick.skateAnim
                    If bShowTrickNames = True Then msg(actualTrick.displayName)
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' NPC riders always get a game sound at their position; the player hears the ollie sound
        ''' file unless it failed to load or photo mode has stopped time.
        ''' </summary>
        Private Sub playOllieSound()
            If boy <> Game.LocalPlayer.Character Then
                SomeNativeCalls.playSoundFromPos("kick_in_door_strike_3", boy.Position, -1)
            ElseIf bSoundsOk = True AndAlso bTrickRestoreTimescale = False Then
                soundOllie.play(True)
            Else
                SomeNativeCalls.playSoundFromPos("kick_in_door_strike_3", boy.Position, -1)
            End If
        End Sub

        ''' <summary>
        ''' Fires once a tick comes more than 100 ms after the last firing, so at the script's 10 ms
        ''' interval it runs about every 110 ms; oneSecTick then fires on every tenth firing,
        ''' roughly once a second.
        ''' </summary>
        Private Sub the100msSubTick()
            If Now.Subtract(timer100ms).TotalMilliseconds > 100 Then
                timer100ms = Now
                oneSecCounter += 100
                If oneSecCounter >= 1000 Then
                    oneSecCounter = 0
                    oneSecTick()
                End If
                If rightClicks > 0 AndAlso Now.Subtract(timerResetrightClicks).TotalMilliseconds > 600 Then rightClicks = 0
                If leftClicks > 0 AndAlso Now.Subtract(timerResetleftClicks).TotalMilliseconds > 600 Then leftClicks = 0
                If downClicks > 0 AndAlso Now.Subtract(timerResetdownClicks).TotalMilliseconds > 600 Then downClicks = 0
                If upClicks > 0 AndAlso Now.Subtract(timerResetupClicks).TotalMilliseconds > 600 Then upClicks = 0
            End If
        End Sub
        ''' <summary>
        ''' Keeps the carrying walk style if the game changed it, refreshes the nearby ped list,
        ''' removes the skater when its ped is dead, and refreshes the half-pipe objects.
        ''' </summary>
        Private Sub oneSecTick()
            If skateOnHands = True Then
                Dim s As String = Native.Function.Call(Of String)("GET_ANIM_GROUP_FROM_CHAR", boy)
                s = s.ToLower
                If s <> "move_m@bness_a" Then
                    Native.Function.Call("SET_ANIM_GROUP_FOR_CHAR", boy, "move_m@bness_a")
                End If
            End If
            closePedsList.Clear()
            ignorePedsList.Clear()
            ' Entries that throw when read are skipped, so one vanished ped does not stop the
            ' refresh.
            Dim peds As Ped() = World.GetPeds(mySkate.Position, 20)
            For Each p In peds
                Try
                    If p Is Nothing = False AndAlso p <> boy AndAlso p.Health >= 0 Then closePedsList.Add(p)
                Catch
                End Try
            Next
            If boy.Health < 0 Then remove()

            halfObjects.Clear()
            Dim half As GTA.Object() = World.GetAllObjects("bm_skate_halfpipe")
            For Each h In half
                Try
                    If h Is Nothing = False Then halfObjects.Add(h)
                Catch
                End Try
            Next
        End Sub
        ''' <summary>
        ''' Returns True while an attach is pending so tick skips the ride physics. After 100 ms it
        ''' joins board and body physically with mirrored offsets (0.3 along Y, 0.1 in Z), lines up
        ''' their rotations, seats the ped on the body, and toggles collision recording off and on
        ''' for both, the same toggle crashCollTick uses after reading a collision.
        ''' </summary>
        Private Function attachCollisions() As Boolean
            If bAttachWheels = True OrElse bAttachWheelsSec = True Then
                If Now.Subtract(timerAttachWheels).TotalMilliseconds > 100 Then
                    bAttachWheels = False
                    If bAttachWheelsSec = False Then
                        mySkate.Position += Vector3.WorldUp
                        toggleSkateOnOff()
                    Else
                        bAttachWheelsSec = False
                    End If

                    Native.Function.Call("ATTACH_OBJECT_TO_OBJECT_PHYSICALLY",
                              collisionBody, mySkate, False, 0, -0.3, 0, 0.1, 0, 0, 0, 0, 0)
                    Native.Function.Call("ATTACH_OBJECT_TO_OBJECT_PHYSICALLY",
                              mySkate, collisionBody, False, 0, 0.3, 0, -0.1, 0, 0, 0, 0, 0)
                    collisionBody.Rotation = mySkate.Rotation
                    Native.Function.Call("ATTACH_PED_TO_OBJECT",
                              boy, collisionBody, False,
                              0.31, -0.13, 0.98,
                              0, 0,
                              False, False)
                    SomeNativeCalls.object_setRecordCollisions(collisionBody, False)
                    SomeNativeCalls.object_setRecordCollisions(collisionBody, True)
                    SomeNativeCalls.object_setRecordCollisions(mySkate, False)
                    SomeNativeCalls.object_setRecordCollisions(mySkate, True)
                End If
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Braking only trims the cap above base speed: at forward speed 11 with cap 12 the cap
        ''' becomes max(9, 9.9) = 9.9, and the kick bonus drops by 1.
        ''' </summary>
        Public Sub [break]()
            timerBreak = Now
            If maxSpeed > 9 Then
                maxSpeed = Math.Max(9, forwardVel.Length * 0.9)
                agroKickSpeedInc -= 1
                If agroKickSpeedInc < 0 Then agroKickSpeedInc = 0
            End If
        End Sub
        ''' <summary>
        ''' Refused in the air, during an ollie, on a rail or during a trick. The kick itself is
        ''' accepted at most once per second, but every call below cap 12 raises maxSpeed by 0.5, so
        ''' holding forward lifts the cap to 12.
        ''' </summary>
        Public Sub agroKick()
            If wasInAir OrElse bOllieBeingExecuted OrElse bWaitOllieFinish OrElse performingGrind OrElse actualTrick Is Nothing = False Then Exit Sub
            If Now.Subtract(timerAgroKick).TotalMilliseconds > 1000 Then
                timerAgroKick = Now
                doAgroKick = True
                agroKickSpeedInc += 2
                If agroKickSpeedInc > 10 Then agroKickSpeedInc = 10
            End If
            If maxSpeed < 12 Then maxSpeed += 0.5
        End Sub

        ''' <summary>
        ''' Takes the ped off the board and fixes the board to the left hand with a fixed offset and
        ''' -90/5/0 degrees of rotation; riding resumes only through toggleSkateOnOff.
        ''' </summary>
        Public Sub grabSkate()
            boy.Detach()
            myNative.securePlayObjAnim(mySkate, animSet, "idle_move", 8, 1, True, 0)
            mySkate.AttachToPed(boy, GTA.Bone.LeftHand, New Vector3(0.45, 0.08, -0.03), New Vector3(Helper.DegreeToRadian(-90), Helper.DegreeToRadian(5), 0))
            skateOnHands = True
            notInSkate = True
        End Sub
        ''' <summary>
        ''' Two phases. Without a grind it searches, only within 100 ms of the grind key, for the
        ''' nearest resampled rail point within 1 unit that has a next point, with the board in the
        ''' air. During a grind it steers the board along the rail each tick. Any exception ends the
        ''' grind.
        ''' </summary>
        Private Sub grindTick()
            Try
                If performingGrind = False AndAlso Now.Subtract(timerGrindTrickDown).TotalMilliseconds > 100 Then Exit Sub
                Dim pos As Vector3 = mySkate.Position
                If performingGrind = False Then
                    tempHeadingOffset = 0
                    actualGrindPoint = Nothing
                    Dim dist As Double = 1000
                    nextGrindPosIndex = 0
                    For Each g In closeGrindPointsList
                        For Each p In g.positionsListAux
                            Dim d As Double = p.DistanceTo(pos)
                            If d < 1 AndAlso d < dist Then
                                ' IndexOf finds the first equal point, and a following point must
                                ' exist, so the last point of a rail can never start a grind.
                                nextGrindPosIndex = g.positionsListAux.IndexOf(p) + 1
                                If nextGrindPosIndex < g.positionsListAux.Count Then
                                    dist = d
                                    actualGrindPoint = g
                                End If
                            End If
                        Next
                    Next
                    If actualGrindPoint Is Nothing = False AndAlso wasInAir = True Then
                        Dim tmpSkateVel As Vector3 = Vector3.Normalize(forwardVel)

                        ' Rail direction runs from its first to its last point; when it differs
                        ' from the board's travel by more than 70 degrees the resampled list is
                        ' reversed in place, and that rail stays reversed until initialize
                        ' rebuilds it.
                        tmpGrindDir = Vector3.Normalize(actualGrindPoint.positionsListAux(actualGrindPoint.positionsListAux.Count - 1) - actualGrindPoint.positionsListAux(0))
                        Dim headingDiff As Double = SomeNativeCalls.headingDiff(Helper.DirectionToHeading(tmpGrindDir), Helper.DirectionToHeading(tmpSkateVel))
                        If Math.Abs(headingDiff) > 70 Then
                            Dim lTmpPos As New List(Of Vector3)
                            For i = actualGrindPoint.positionsListAux.Count - 1 To 0 Step -1
                                lTmpPos.Add(actualGrindPoint.positionsListAux(i))
                            Next
                            actualGrindPoint.positionsListAux.Clear()
                            actualGrindPoint.positionsListAux.AddRange(lTmpPos)
                        End If
                        ' The search is repeated on the chosen rail so the indices refer to the
                        ' possibly reversed order.
                        dist = 1000
                        nextGrindPosIndex = 0
                        Dim p1 As Integer = 0
                        Dim found As Boolean = False
                        For Each p In actualGrindPoint.positionsListAux
                            Dim d As Double = p.DistanceTo(pos)
                            If d < 1 AndAlso d < dist Then
                                nextGrindPosIndex = actualGrindPoint.positionsListAux.IndexOf(p) + 1
                                If nextGrindPosIndex < actualGrindPoint.positionsListAux.Count Then
                                    found = True
                                    dist = d
                                    p1 = actualGrindPoint.positionsListAux.IndexOf(p)
                                End If
                            End If
                        Next
                        If found = True Then
                            Dim trickNameLookAhead As String = "grind_5050"

                            ' Click choice: back gives grind_grind, forward crooked, right
                            ' tailslide, one left rockslide, two lefts noseslide, and no click the
                            ' 50-50.
                            If downClicks >= 1 Then
                                trickNameLookAhead = "grind_grind"
                            ElseIf upClicks >= 1 Then
                                trickNameLookAhead = "grind_crooked"
                            ElseIf rightClicks >= 1 Then
                                trickNameLookAhead = "grind_tailslide"
                            ElseIf leftClicks = 1 Then
                                trickNameLookAhead = "grind_rockslide"
                            ElseIf leftClicks >= 2 Then
                                trickNameLookAhead = "grind_noseslide"
                            End If

                            actualTrick = Nothing
                            actualTrick = findTrick("ped_" & trickNameLookAhead)
                            performingGrind = actualTrick Is Nothing = False
                            ' True when the point half a unit behind the board is nearer the
                            ' contact point than the point half a unit ahead; the trick's second
                            ' display name is then shown.
                            Dim bLookaheadGrind As Boolean = mySkate.GetOffsetPosition(Vector3.RelativeBack * 0.5).DistanceTo(actualGrindPoint.positionsListAux(p1)) < mySkate.GetOffsetPosition(Vector3.RelativeBack * -0.5).DistanceTo(actualGrindPoint.positionsListAux(p1))
                            If performingGrind Then

                                grindSpeed = forwardVel.Length
                                lastDistanceFromGrindPos = 100
                                soundSlideToUse = soundSlideBoard
                                soundSlideToUse.playLooping(0)
                                ' Clearing both grind flags means the grind key must be released
                                ' before another attempt counts.
                                bGrindTrickXButtonUp = False
                                bGrindTrickButtonUp = False
                                If bShowTrickNames = True Then
                                    If bLookaheadGrind = True Then
                                        msg(actualTrick.displayNameSec)
                                    Else
                                        msg(actualTrick.displayName)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        actualGrindPoint = Nothing
                    End If
                Else
                    ' Rail steering only runs while the ride counts as airborne; stopGrind keeps
                    ' wasInAir set so landing can follow.
                    If wasInAir = True Then
                        Dim p As Vector3 = actualGrindPoint.positionsListAux(nextGrindPosIndex)
                        Dim pLast As Vector3 = actualGrindPoint.positionsListAux(nextGrindPosIndex - 1)
                        Dim dist As Double = pos.DistanceTo(p)

                        ' A growing distance to the target point means the board passed it: the
                        ' target moves to the next point and this tick ends without steering; past
                        ' the last point the grind stops.
                        If dist > lastDistanceFromGrindPos Then
                            If nextGrindPosIndex + 1 > actualGrindPoint.positionsListAux.Count - 1 Then
                                stopGrind()
                                Exit Sub
                            Else
                                nextGrindPosIndex = nextGrindPosIndex + 1
                                p = actualGrindPoint.positionsListAux(nextGrindPosIndex)
                                lastDistanceFromGrindPos = pos.DistanceTo(p)
                            End If
                            Exit Sub
                        Else
                            lastDistanceFromGrindPos = dist
                        End If

                        tmpGrindDir = Vector3.Normalize(p - pLast)


                        lastMoveDir = tmpGrindDir * 0.21

                        ' Slope speed: Z of the rail direction times -0.1, halved when climbing. A
                        ' rail dropping at Z -0.2 adds 0.02 a tick, one climbing at 0.2 removes
                        ' 0.01.
                        Dim vChangeHeightZvel As Double = tmpGrindDir.Z * -0.1
                        If vChangeHeightZvel < 0 Then vChangeHeightZvel *= 0.5
                        grindSpeed += (vChangeHeightZvel) 'Speed up case grind goes down
                        ' Too slow on the rail, or the board itself under speed 2, throws the ped
                        ' off.
                        If grindSpeed < 2 OrElse mySkate.Velocity.Length < 2 Then
                            crash()
                            stopGrind()
                            Exit Sub
                        End If

                        ' Walks from the previous point toward the target in 0.25 steps and keeps
                        ' the sample nearest the board; resampled points are about one unit apart,
                        ' so this is a few steps.
                        Dim gpos As Vector3 = pLast
                        Dim nearestD As Double = 100
                        Dim nearestPos As Vector3 = gpos
                        While gpos.DistanceTo(p) > 0.25 OrElse gpos.DistanceTo(pLast) > 10
                            gpos += tmpGrindDir * 0.25
                            If gpos.DistanceTo(pos) < nearestD Then
                                nearestD = gpos.DistanceTo(pos)
                                nearestPos = gpos
                            End If
                        End While
                        ' Velocity pulls the board toward 0.1 above that nearest sample at five
                        ' times the gap, plus grindSpeed along the rail; a board 0.2 off the rail
                        ' line gets a pull of 1.0 on top of the rail speed.
                        Dim v As Vector3 = ((nearestPos + Vector3.WorldUp * 0.1) - pos) * 5
                        mySkate.Velocity = v + tmpGrindDir * grindSpeed

                        ' The board turns halfway toward the rail direction each tick, offset by
                        ' 90 + headingOffset to match its model axis, with its X tilt cleared.
                        Dim rot As Vector3 = Helper.DirectionToRotation(tmpGrindDir, 0)
                        rot.Z -= (90 + headingOffset)

                        Dim vRot As Vector3 = Helper.RotationToDirection(mySkate.Rotation)
                        vRot += (Helper.RotationToDirection(rot) - vRot) * 0.5
                        vRot = Helper.DirectionToRotation(vRot, 0)
                        vRot.X = 0
                        mySkate.Rotation = vRot

                        avgSpeed = tmpSkateVelocity.Length
                        avgSpeedChange = 0
                        soundSlideToUse.loopTick(CShort(soundLoopEndOffset))
                        ' targetHeading follows the board so rotation control carries on smoothly
                        ' after the grind.
                        targetHeading = mySkate.Heading + 180
                        If targetHeading > 360 Then targetHeading = targetHeading Mod 360
                    End If
                End If
            Catch ex As Exception
                stopGrind()
            End Try
        End Sub
        ''' <summary>
        ''' No effect unless grinding. Pushes timerOllieDown an hour back so tick sees the ollie key
        ''' as up, and marks the ride airborne so the next ground contact runs the landing path.
        ''' </summary>
        Private Sub stopGrind()
            If performingGrind Then
                performingGrind = False
                soundSlideToUse.stopAll()
                actualTrick = Nothing
                bChargingOllie = False
                bWaitOllieFinish = False
                bOllieBeingExecuted = False
                timerOllieDown = Now - New TimeSpan(1, 0, 0)
                wasInAir = True
            End If
        End Sub
        ''' <summary>
        ''' Yaw rate is ten times the heading error, clamped to ±200 on the ground and ±1000 in the
        ''' air; 15 degrees off gives 150. Tilt around X is damped by -0.3 x X x fpsCoef, clamped to
        ''' ±100. While rolling, a small force along the forward axis follows the error, and the
        ''' ground heights 0.7 to each side make the board follow the sideways slope.
        ''' </summary>
        Private Sub keepRotationTick(tmpHeadingDiff As Double)
            Dim rotChange As Double = tmpHeadingDiff * 10
            Dim maxTurn As Double = 5
            maxTurn = 200
            If wasInAir = True Then maxTurn = 1000
            rotChange = Math.Min(maxTurn, rotChange)
            rotChange = Math.Max(maxTurn * -1, rotChange)
            Dim x_coef As Double = 1
            x_coef = 0.01
            Dim xrotChange As Double = mySkate.Rotation.X * -30 * myNative.fpsCoef() * x_coef
            xrotChange = Math.Min(100, xrotChange)
            xrotChange = Math.Max(-100, xrotChange)
            Native.Function.Call("SET_OBJECT_INITIAL_ROTATION_VELOCITY",
                                 mySkate, Helper.DegreeToRadian(xrotChange), 0, Helper.DegreeToRadian(rotChange))
            ' In the air and away from half-pipes the X tilt is cleared outright each tick.
            If wasInAir AndAlso Now.Subtract(timerSinceLastHalfUse).TotalMilliseconds > 5000 Then
                Dim rot As Vector3 = mySkate.Rotation
                rot.X = 0
                mySkate.Rotation = rot
            End If
            If bOllieBeingExecuted = False AndAlso bWaitOllieFinish = False AndAlso wasInAir = False AndAlso breaking = False Then
                applyForce(Helper.HeadingToDirection(mySkate.Heading + headingOffset) * tmpHeadingDiff * -1 * 0.01)
            End If

            If wasInAir = False AndAlso wasIgnoringCrash = False AndAlso performingGrind = False Then
                Dim rightPos As Vector3 = SomeNativeCalls.getGroundPos(mySkate.GetOffsetPosition(Vector3.RelativeRight * 0.7), False)
                Dim leftPos As Vector3 = SomeNativeCalls.getGroundPos(mySkate.GetOffsetPosition(Vector3.RelativeLeft * 0.7), False)
                ' Ground height left and right relative to the ground under the centre; the two
                ' differences, scaled by 25 with opposite signs, feed two relative forces.
                Dim zLeft As Double = leftPos.Z - groundPos.Z
                Dim zRight As Double = rightPos.Z - groundPos.Z

                mySkate.ApplyForceRelative(Vector3.RelativeBottom * 0.01, New Vector3(1, 0, 0) * 25 * zLeft * -1)
                mySkate.ApplyForceRelative(Vector3.RelativeBottom * 0.01, New Vector3(1, 0, 0) * -25 * zRight * -1)
            End If

        End Sub
        ''' <summary>
        ''' While rolling faster than 3 with no trick or ollie, a ped within 0.5 of the point just
        ''' ahead, or touching the board or body, and within 0.5 in height of the board + 0.5, is
        ''' pushed aside while the rider punches toward that side.
        ''' </summary>
        Private Sub avoidPedsTick()
            If actualTrick Is Nothing AndAlso bOllieBeingExecuted = False AndAlso bWaitOllieFinish = False AndAlso forwardVel.Length > 3 Then
                For Each p In closePedsList
                    Try
                        If p.CurrentVehicle Is Nothing AndAlso
                            ignorePedsList.Contains(p) = False AndAlso p.isRagdoll = False Then
                            If p.Position.DistanceTo2D(mySkate.Position + lastMoveDir) < 0.5 OrElse p.isTouching(mySkate) OrElse p.isTouching(collisionBody) Then
                                If Math.Abs(p.Position.Z - (mySkate.Position.Z + 0.5)) < 0.5 Then
                                    Dim direction As Vector3
                                    Dim head As Double = Helper.DirectionToHeading(p.Position - mySkate.Position)
                                    ' A positive difference between the heading to the ped and the
                                    ' travel heading picks the left punch; the _b variants are
                                    ' used when riding backwards.
                                    If head - Helper.DirectionToHeading(lastMoveDir) > 0 Then
                                        punchAnim = "ped_punch_l"
                                    Else
                                        punchAnim = "ped_punch_r"
                                    End If

                                    If lookBackward = True Then punchAnim += "_b"
                                    If myNative.isPlayingAnim(boy, animSet.Name, punchAnim, 0.8) = False Then
                                        If myNative.securePlayAnim(boy, animSet, punchAnim, 8, AnimationFlags.None, 100) = True Then
                                            ' Punch speed grows with forward speed: 1.3 plus 0.05
                                            ' x speed kept between 0.1 and 0.6, so speed 8 gives
                                            ' 1.7.
                                            myNative.setAnimSpeed(boy, animSet.Name, punchAnim, 1.3 + Math.Max(0.1, Math.Min(0.6, forwardVel.Length * 0.05)))
                                            bPlayingPunchAnim = True
                                        End If
                                    End If
                                    If p <> Game.LocalPlayer.Character AndAlso SomeNativeCalls.isPedUnarmed(p) = False Then
                                        p.Task.FightAgainst(boy, 20000)
                                    End If
                                    ' The push heading is turned 20 more degrees away from zero,
                                    ' and the force is half the forward speed kept between 0.5 and
                                    ' 2, plus an upward unit.
                                    If head < 0 Then
                                        head -= 20
                                    Else
                                        head += 20
                                    End If
                                    direction = Helper.HeadingToDirection(head)
                                    p.PreventRagdoll = False
                                    p.Euphoria.BodyBalance.Start(3000)
                                    p.Velocity = Vector3.Zero
                                    p.ApplyForce(direction * Math.Max(0.5, Math.Min(2, forwardVel.Length * 0.5)) + Vector3.WorldUp,
                                                 Vector3.WorldNorth + Vector3.WorldEast * 0.5)
                                    SomeNativeCalls.playSoundFromPed("anim_melee_light_punch_to_torso", p, -1)
                                    ' Hitting a cop raises the player's wanted level by one, or
                                    ' marks an NPC rider as wanted; other peds flee.
                                    If p.PedType = PedType.Cop Then
                                        If boy = Game.LocalPlayer.Character Then
                                            myNative.changeWantedLevel(1, True)
                                        Else
                                            boy.WantedByPolice = True
                                        End If
                                    Else
                                        p.Task.FleeFromChar(boy)
                                    End If
                                    ignorePedsList.Add(p)
                                End If
                            End If
                        End If
                    Catch

                    End Try
                Next
            End If
        End Sub
        ''' <summary>
        ''' Keeps the hidden collision body's rotation near the board's, then reads its collision
        ''' flag. A recorded collision while speed dropped by more than 3 crashes; a drop over 1
        ''' crashes only if a vehicle within 10 touches the body. Returns True when it crashed.
        ''' </summary>
        Private Function crashCollTick() As Boolean
            collisionBody.Visible = False
            ' Near a half-pipe the body copies the board exactly. Otherwise a rotation gap with
            ' vector length over 5 opens a 1 s window in which X is set to 15% of the difference,
            ' Y to 0 and Z copied; outside that window it eases 0.5% a tick with a spin of half
            ' the difference.
            If Now.Subtract(timerSinceLastHalfUse).TotalMilliseconds < 5000 OrElse (mySkate.Rotation - collisionBody.Rotation).Length > 5 OrElse Now.Subtract(timerKeepBodyColRotation).TotalMilliseconds < 1000 Then
                If Now.Subtract(timerSinceLastHalfUse).TotalMilliseconds < 5000 Then
                    collisionBody.Rotation = New Vector3(mySkate.Rotation.X, mySkate.Rotation.Y, mySkate.Rotation.Z)
                Else
                    collisionBody.Rotation = New Vector3((mySkate.Rotation.X - collisionBody.Rotation.X) * 0.15, 0, mySkate.Rotation.Z)
                End If
                If Now.Subtract(timerKeepBodyColRotation).TotalMilliseconds > 1000 Then timerKeepBodyColRotation = Now
            Else
                Dim rot As Vector3 = collisionBody.Rotation
                rot += (mySkate.Rotation - rot) * 0.005
                Native.Function.Call("SET_OBJECT_INITIAL_ROTATION_VELOCITY",
                                     collisionBody,
                                      Helper.DegreeToRadian((mySkate.Rotation.X - collisionBody.Rotation.X) * 0.5),
                                       Helper.DegreeToRadian((mySkate.Rotation.Y - collisionBody.Rotation.Y) * 0.5),
                                        Helper.DegreeToRadian((mySkate.Rotation.Z - collisionBody.Rotation.Z) * 0.5))
                collisionBody.Rotation = rot
            End If
            If SomeNativeCalls.object_hasCollided(collisionBody) Then
                ' Recording is switched off and on right after a hit is read, so each hit is
                ' handled once.
                SomeNativeCalls.object_setRecordCollisions(collisionBody, False)
                SomeNativeCalls.object_setRecordCollisions(collisionBody, True)
                If avgSpeedChange > 3 Then
                    crash()
                    Return True
                ElseIf Math.Abs(avgSpeedChange) > 1 Then
                    For Each v As Vehicle In World.GetVehicles(mySkate.Position, 10)
                        Try
                            If (v Is Nothing = False AndAlso GTA.Native.Function.Call(Of Boolean)("IS_VEHICLE_TOUCHING_OBJECT", v, collisionBody)) Then
                                crash()
                                Return True
                            End If
                        Catch
                        End Try
                    Next

                End If
            End If
            Return False
        End Function
        Private Sub applyForce(ByVal dir As Vector3)
            mySkate.ApplyForce(dir)
        End Sub

        Private Sub setVelocity(ByVal dir As Vector3)
            mySkate.Velocity = dir
        End Sub

        ''' <summary>
        ''' Ignored for 2000 ms after the ride starts. Damages the ped by |avgZVel| and throws it
        ''' along the travel direction scaled by avgSpeed x 3.2 (at avgSpeed 10, 0.21 x 32 = 6.72
        ''' sideways). The board is left rolling at half speed. Falls faster than 18 add five times
        ''' that damage, and faster than 25 kill the ped.
        ''' </summary>
        Public Sub crash()
            If Now.Subtract(timerInSkate).TotalMilliseconds > 2000 Then
                stopGrind()
                Dim smVel = lastMoveDir
                smVel.Z = avgZVel * 0.01
                SomeNativeCalls.damageChar(boy, CInt(Math.Abs(avgZVel)), 2)
                boy.Detach()
                boy.PreventRagdoll = False
                boy.Euphoria.BeingShot.Start(3000)
                boy.Velocity = smVel * avgSpeed * 3.2
                boy.ApplyForceRelative(smVel, Vector3.WorldSouth * 0.5)

                notInSkate = True
                speedInCoef = 1
                hideCollisions()
                myNative.securePlayObjAnim(mySkate, animSet, "idle_move", 8, 1, True, 0)
                mySkate.Velocity *= 0.5
                ' Peds within 5 of the rider that touch the board or rider, or whose vehicle the
                ' rider touches, fight back; those on foot also lose their balance.
                For Each p In World.GetPeds(boy.Position, 5)
                    Try
                        If p <> Game.LocalPlayer.Character AndAlso p.Health > 0 AndAlso
                            (p.isTouching(mySkate) OrElse p.isTouching(boy) OrElse
                            (p.CurrentVehicle Is Nothing = False AndAlso boy.isTouching(p.CurrentVehicle))) Then
                            If p.CurrentVehicle Is Nothing Then
                                p.PreventRagdoll = False
                                p.Euphoria.BodyBalance.Start(3000)
                            End If
                            p.Task.FightAgainst(boy, 20000)
                        End If
                    Catch
                    End Try
                Next
                SomeNativeCalls.playSoundFromPos("anim_doors_kick_in", mySkate.Position + Vector3.WorldDown * 10, -1)
                If soundID > -1 Then SomeNativeCalls.stopSound(soundID)
                If (avgZVel < -18) Then
                    smVel.Z = smVel.Z * 5
                    SomeNativeCalls.damageChar(boy, CInt(Math.Abs(avgZVel) * 5), 2)
                    If avgZVel < -25 Then
                        boy.Die()
                        boy.isRagdoll = True
                    End If
                End If

            End If
        End Sub
        ''' <summary>
        ''' Resets speed, kick, ollie, trick and sound state both ways, then flips the ride flag.
        ''' Getting on faces the camera direction and, for the player with sprint held, plays a
        ''' get-in animation that tick waits out; otherwise startupRide runs at once. Getting off
        ''' plays the get-off animation from its start and leaves detaching to tick, or detaches now
        ''' if it did not start.
        ''' </summary>
        Public Sub toggleSkateOnOff()
            speedInCoef = 1
            maxSpeed = 9
            agroKickSpeedInc = 0
            bStartWheelsSound = True
            If soundID > -1 Then SomeNativeCalls.stopSound(soundID)
            myNative.securePlayObjAnim(mySkate, animSet, "idle_move", 8, 1, True, 0)
            bChargingOllie = False
            bOllieBeingExecuted = False
            bWaitOllieFinish = False
            timerOllieDown = Now - New TimeSpan(1, 0, 0)
            bPlayingPunchAnim = False
            trickInMidAir = False
            actualTrick = Nothing
            grabTrick_Holding = False
            wasInAir = False
            boy.Task.ClearAllImmediately()
            hideCollisions()
            skateOnHands = False
            Native.Function.Call("SET_ANIM_GROUP_FOR_CHAR", boy, "move_player")

            If notInSkate Then
                notInSkate = False
                boy.Heading = Game.CurrentCamera.Heading
                If Me Is playerSkate Then
                    If Game.isGameKeyPressed(GameKey.Sprint) Then
                        myNative.securePlayAnim(boy, animSet, "ped_getin", 8, AnimationFlags.Unknown01, 20)
                    End If
                End If
                myNative.securePlayObjAnim(mySkate, animSet, "idle_move", 8, 1, True, 500)
                waitGetInANim = boy.Animation.isPlaying(animSet, "ped_getin")
                If waitGetInANim = False Then
                    startupRide()
                End If
            Else
                notInSkate = True
                myNative.securePlayAnim(boy, animSet, "ped_getoff", 8, AnimationFlags.Unknown01, 20)
                myNative.securePlayObjAnim(mySkate, animSet, "getoff", 8, 1, False, 20)
                waitGetOffAnim = boy.Animation.isPlaying(animSet, "ped_getoff")
                If waitGetOffAnim = False Then
                    boy.Detach()
                Else
                    myNative.setAnimPercent(boy, animSet.Name, "ped_getoff", 0)
                    myNative.setObjAnimPercent(mySkate, animSet, "getoff", 0)
                    mySkate.Visible = True
                    playOllieSound()
                End If
            End If
        End Sub
        ''' <summary>
        ''' Puts the board 1.2 above the ground one unit ahead of the ped, rotated to camera heading
        ''' - 90 so its forward axis matches the camera. The body is detached, and bAttachWheelsSec
        ''' asks attachCollisions to re-attach it in 100 ms without toggling. The ride starts
        ''' airborne at forward speed 2, so the first ground contact runs the landing path and the
        ''' first kick.
        ''' </summary>
        Private Sub startupRide()
            performFirstFwKick = True
            boy.Animation.Play(animSet, "ped_ollie_charge", 8, AnimationFlags.Unknown05)
            mySkate.Detach()
            mySkate.Position = (boy.Position + boy.Direction).ToGround + Vector3.WorldUp * 1.2
            mySkate.Rotation = Helper.DirectionToRotation(Helper.HeadingToDirection(Game.CurrentCamera.Heading - 90), 0)
            Native.Function.Call("SET_OBJECT_INITIAL_ROTATION_VELOCITY", mySkate, 0, 0, 0)
            SomeNativeCalls.waitEx(50)
            targetHeading = mySkate.Heading + 180
            If targetHeading > 360 Then targetHeading = targetHeading Mod 360
            collisionBody.Detach()
            bAttachWheelsSec = True
            timerAttachWheels = Now
            wasInAir = True
            mySkate.Velocity = Helper.HeadingToDirection(mySkate.Heading + 90) * 2
            SomeNativeCalls.waitEx(100)
            ' Stamped after the waits so crash protection covers the whole start.
            timerInSkate = Now
        End Sub
        ''' <summary>
        ''' Parks the collision body on the board at zero offset with a plain attach and hides it;
        ''' attachCollisions replaces this with the physical attach when riding starts.
        ''' </summary>
        Private Sub hideCollisions()
            If collisionBody Is Nothing = False AndAlso mySkate Is Nothing = False Then
                collisionBody.Detach()
                Native.Function.Call("ATTACH_OBJECT_TO_OBJECT", collisionBody, mySkate, False, 0, 0, 0, 0, 0, 0)
                collisionBody.Visible = False
            End If
        End Sub
        ''' <summary>
        ''' The ride loop, run by general_tick on every skater each tick. It ends the get-in and
        ''' get-off animations and, while on the board, tracks the ground and the board's speeds,
        ''' applies kicks, the speed limit and braking, charges and fires the ollie, plays the chosen
        ''' trick, and lands or crashes.
        ''' </summary>
        Public Sub tick()
            If boy Is Nothing OrElse mySkate Is Nothing Then Exit Sub
            the100msSubTick()
            ' The rider stays attached until the get-off animation ends.
            If waitGetOffAnim Then
                If boy.Animation.isPlaying(animSet, "ped_getoff") = False Then
                    waitGetOffAnim = False
                    boy.Detach()
                End If
                Exit Sub
            End If
            If notInSkate Then Exit Sub
            If waitGetInANim Then
                If boy.Animation.isPlaying(animSet, "ped_getin") = False Then
                    waitGetInANim = False
                    startupRide()
                End If
                Exit Sub
            End If
            ' attachCollisions keeps returning True until the 100 ms attach delay has passed and
            ' the attach is done.
            If attachCollisions() Then Exit Sub

            ' Ground and speeds. The board's forward axis is its heading + 90.
            groundPos = SomeNativeCalls.getGroundPos(mySkate.Position + Vector3.WorldUp, False)
            groundDist = mySkate.Position.Z - groundPos.Z
            tmpSkateVelocity = mySkate.Velocity
            Dim fwDir As Vector3 = Helper.HeadingToDirection(mySkate.Heading + 90 + headingOffset)
            ' Signed forward speed. With velocity (3, 4, 0) and forward axis (1, 0, 0) it is 3 and
            ' forwardVel is (3, 0, 0); the sideways 4 is dropped when tick sets the velocity on
            ' the ground.
            Dim fwSpeed As Double = Vector3.Dot(tmpSkateVelocity, fwDir)
            forwardVel = fwDir * fwSpeed
            ' Computed against last tick's smoothed speed: at avgSpeed 8 and a speed of 4 the
            ' change is 4, and avgSpeed then becomes 7.2.
            avgSpeedChange = avgSpeed - tmpSkateVelocity.Length
            avgSpeed += (tmpSkateVelocity.Length - avgSpeed) * 0.2
            Dim flatVel As New Vector3(tmpSkateVelocity.X, tmpSkateVelocity.Y, 0)
            If flatVel.Length > 0.1 Then lastMoveDir = Vector3.Normalize(flatVel) * 0.21
            If SkateIV.closeToHalfPipe(mySkate.Position) Then timerSinceLastHalfUse = Now

            ' A collision crash ends this tick before grind steering runs.
            If crashCollTick() Then Exit Sub
            grindTick()
            ' grindTick can crash the ped, which sets notInSkate.
            If notInSkate Then Exit Sub

            ' Landing: a hard landing, or one before the trick reached its minimum finish time,
            ' is a crash. avgZVel still holds the fall speed from the ticks before touching down.
            If wasInAir AndAlso performingGrind = False AndAlso groundDist < 0.3 AndAlso tmpSkateVelocity.Z <= 0 Then
                wasInAir = False
                bOllieBeingExecuted = False
                bWaitOllieFinish = False
                Dim bUnfinished As Boolean = actualTrick Is Nothing = False AndAlso actualTrick.bGrind = False AndAlso trickTime() < actualTrick.minFinishTime
                If avgZVel < -15 OrElse bUnfinished Then
                    crash()
                    If notInSkate Then Exit Sub
                ElseIf boy = Game.LocalPlayer.Character AndAlso bSoundsOk AndAlso bTrickRestoreTimescale = False Then
                    soundLand.play(True)
                End If
                endTrick()
                If performFirstFwKick Then
                    performFirstFwKick = False
                    ' timerAgroKick is set 2 s back so agroKick's one-second spacing accepts this
                    ' first kick.
                    timerAgroKick = Now - New TimeSpan(0, 0, 2)
                    agroKick()
                End If
            ElseIf wasInAir = False AndAlso groundDist > 0.3 Then
                wasInAir = True
            End If
            ' Updated after the landing check so that check still sees the fall speed from before
            ' touchdown.
            avgZVel += (tmpSkateVelocity.Z - avgZVel) * 0.5

            ' The ollie charges while its key is held (chargeOllie stamps timerOllieDown) and fires
            ' on release, higher the longer it was charged, up to one second. It fires only from the
            ' ground or a grind: a charge whose board has left the ground (a flip popped it) is dropped.
            Dim bOllieKeyDown As Boolean = Now.Subtract(timerOllieDown).TotalMilliseconds < 100
            If bOllieKeyDown AndAlso bChargingOllie = False AndAlso (wasInAir = False OrElse performingGrind) Then
                bChargingOllie = True
                timerChargingOllie = Now
            ElseIf bChargingOllie AndAlso wasInAir AndAlso performingGrind = False Then
                bChargingOllie = False
            ElseIf bOllieKeyDown = False AndAlso bChargingOllie Then
                ' Charge example: the key held 400 ms gives 0.4 and an upward kick of 7; 1500 ms
                ' is capped at 1 for 10.
                Dim charge As Double = Math.Min(1, Now.Subtract(timerChargingOllie).TotalMilliseconds / 1000)
                stopGrind()
                bChargingOllie = False
                bOllieBeingExecuted = True
                bWaitOllieFinish = True
                wasInAir = True
                mySkate.Velocity += Vector3.WorldUp * (5 + 5 * charge)
                playOllieSound()
            End If
            ' The ollie is over at the top of the jump. Grab tricks can start from there.
            If bOllieBeingExecuted AndAlso wasInAir AndAlso tmpSkateVelocity.Z < 0 Then bOllieBeingExecuted = False

            trickTick()

            ' Coefficients left above 0.1 without a turn call this tick fall back, so a new turn
            ' starts slowly again.
            If turnLeftCoef > 0.1 AndAlso bTurningLeft = False Then turnLeftCoef = 0.1
            If turnRightCoef > 0.1 AndAlso bTurningRight = False Then turnRightCoef = 0.1
            bTurningLeft = False
            bTurningRight = False
            ' grindTick has already set velocity and rotation for this tick.
            If performingGrind Then Exit Sub
            keepRotationTick(SomeNativeCalls.headingDiff(targetHeading - 180, mySkate.Heading))

            If wasInAir Then
                ' No rolling sound in the air. It starts again on the ground.
                If soundID > -1 Then SomeNativeCalls.stopSound(soundID)
                soundID = -1
                bStartWheelsSound = True
                Exit Sub
            End If

            ' On the ground the board rolls along its forward axis: kicks add speed, braking takes
            ' it away, and it never goes past maxSpeed.
            breaking = Now.Subtract(timerBreak).TotalMilliseconds < 100
            If doAgroKick Then
                doAgroKick = False
                timerSinceLastKick = Now
                fwSpeed += agroKickSpeedInc
            End If
            ' Braking removes 10% of forward speed per tick, then the cap applies: forward 11 with
            ' cap 9 becomes 9. Math.Min leaves backward speed uncapped.
            If breaking Then fwSpeed *= 0.9
            fwSpeed = Math.Min(fwSpeed, maxSpeed)
            ' Sideways velocity is dropped and the vertical part kept, so the board rolls only
            ' along its axis while gravity still acts.
            setVelocity(fwDir * fwSpeed + Vector3.WorldUp * tmpSkateVelocity.Z)
            avoidPedsTick()

            If bStartWheelsSound AndAlso Math.Abs(fwSpeed) > 1 Then
                bStartWheelsSound = False
                soundID = SomeNativeCalls.getSoundID()
                SomeNativeCalls.playSoundFromObject("skate_wheels_roll", mySkate, soundID)
            End If
        End Sub
        ''' <summary>
        ''' Plays the chosen trick's board and rider animations at their speeds. A grab trick holds
        ''' its pose between grabStart and grabEnd while the grab key is held. Other tricks end at
        ''' their finish time; grind tricks end with the grind.
        ''' </summary>
        Private Sub trickTick()
            If actualTrick Is Nothing Then Exit Sub
            ' grindTick sets grind tricks without queuing an animation, so they start here when
            ' the rider's animation differs from the last one played.
            If actualTrick.bGrind AndAlso lastAnimPed <> actualTrick.pedAnim Then skateAnimToplay = actualTrick.skateAnim
            If skateAnimToplay <> "" Then
                ' The board animation loops for grind tricks and plays once for the others.
                myNative.securePlayObjAnim(mySkate, animSet, skateAnimToplay, 8, actualTrick.skatePlaybackspeed, actualTrick.bGrind)
                boy.Animation.Play(animSet, actualTrick.pedAnim, 8, AnimationFlags.Unknown01)
                myNative.setAnimSpeed(boy, animSet.Name, actualTrick.pedAnim, actualTrick.pplaybackSpeed)
                lastAnim = skateAnimToplay
                lastAnimPed = actualTrick.pedAnim
                skateAnimToplay = ""
            End If
            Dim t As Double = trickTime()
            If actualTrick.grabTrick Then
                grabTrick_Holding = Now.Subtract(timerHoldTrick).TotalMilliseconds < 100
                ' With grabStart 0.13 and grabEnd 0.86, while the key is held and t is 0.5 both
                ' speeds are 0 and the pose holds; on release they go back to full speed.
                grabTrickAnimCoef = If(grabTrick_Holding AndAlso t >= actualTrick.grabStart AndAlso t < actualTrick.grabEnd, 0, 1)
                myNative.setAnimSpeed(boy, animSet.Name, actualTrick.pedAnim, actualTrick.pplaybackSpeed * grabTrickAnimCoef)
                myNative.setObjAnimSpeed(mySkate, animSet, lastAnim, actualTrick.skatePlaybackspeed * grabTrickAnimCoef)
            End If
            If actualTrick.bGrind = False AndAlso t >= actualTrick.finishTime Then endTrick()
        End Sub
        ''' <summary>
        ''' Back to riding: no trick, and the board's rolling animation.
        ''' </summary>
        Private Sub endTrick()
            If actualTrick Is Nothing Then Exit Sub
            actualTrick = Nothing
            ' Clearing the last rider animation lets the same grind trick start again next time.
            lastAnimPed = ""
            lastAnim = "idle_move"
            myNative.securePlayObjAnim(mySkate, animSet, "idle_move", 8, 1, True, 0)
        End Sub
    End Class

    ''' <summary>
    ''' A grind rail: positionsListOriginal holds the placed or saved points, positionsListAux the
    ''' path resampled about one unit apart that grindTick rides. The constructor lists every new
    ''' rail in grindPointsList.
    ''' </summary>
    Private Class TGrindLocation
        Public name As String
        Public positionsListOriginal As New List(Of Vector3)
        Public positionsListAux As New List(Of Vector3)
        Public bAutomatic As Boolean = False
        Public Sub New()
            grindPointsList.Add(Me)
        End Sub
        ''' <summary>
        ''' Drops the rail with fewer than two points. Otherwise walks from the first point toward
        ''' each later point in 1-unit steps, each leg starting where the last stopped within one
        ''' unit of its point; the final point is always added. Example: (0,0,0) and (3.5,0,0) give
        ''' 0, 1, 2, 3 and 3.5 along X.
        ''' </summary>
        Public Sub initialize()
            If positionsListOriginal.Count < 2 Then
                grindPointsList.Remove(Me)
                Exit Sub
            End If

            Dim cpos As Integer = 0

            Dim p As Vector3 = positionsListOriginal(cpos)
            Dim posList As New List(Of Vector3)
            posList.Add(positionsListOriginal(cpos))
            While p.DistanceTo(positionsListOriginal(positionsListOriginal.Count - 1)) > 1
                cpos += 1
                While p.DistanceTo(positionsListOriginal(cpos)) > 1
                    Dim dir As Vector3 = Vector3.Normalize(positionsListOriginal(cpos) - p)
                    p += dir * 1
                    posList.Add(p)
                End While
                ' The walk also stops once the last original point has become the target.
                If cpos >= positionsListOriginal.Count - 1 Then
                    Exit While
                End If
            End While
            posList.Add(positionsListOriginal(positionsListOriginal.Count - 1))

            ' Replacing the list drops any reversal grindTick made.
            positionsListAux.Clear()
            positionsListAux.AddRange(posList)
        End Sub
    End Class

    ''' <summary>
    ''' The player's skater; it is also in skatersList, and remove() clears this reference.
    ''' </summary>
    Private Shared playerSkate As TSkateBoy
    ''' <summary>
    ''' Passed to the slide sound's loopTick during grinds; read from settings in loadMod.
    ''' </summary>
    Private Shared soundLoopEndOffset As Double = 25

    ''' <summary>
    ''' Model for newly created boards; selectDeck sets it to skate_ plus the menu index + 1 and
    ''' saves it.
    ''' </summary>
    Private Shared sSkateModel As String = "skate_1"
    Private camAux As GTA.Camera = Nothing
    Private camRotation As Vector3
    Private photoMode As Boolean = False
    Private photoModeG As Boolean = False

    Private photoModeRotOffset As Vector3
    ''' <summary>
    ''' When True, trick and grind names are shown as messages; toggled and saved from the main
    ''' menu.
    ''' </summary>
    Private Shared bShowTrickNames As Boolean = False
    ''' <summary>
    ''' Shared so the nested classes can show messages through the display helper created in
    ''' loadMod.
    ''' </summary>
    Public Shared Sub msg(ByVal smsg As String, Optional ByVal time As Integer = 3000)
        DisplayMessage.Display(smsg, time)
    End Sub
    ''' <summary>
    ''' Prints through the game's own text native instead of the display helper.
    ''' </summary>
    Private Sub msgEx(ByVal smsg As String, Optional ByVal time As Integer = 3000)
        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", smsg, time, 1)
    End Sub
    ''' <summary>
    ''' Real key presses take the same path as the Enter presses general_tick sends when a menu
    ''' confirms.
    ''' </summary>
    Private Sub script_KeyDown(sender As Object, e As GTA.KeyEventArgs) Handles MyBase.KeyDown
        If bModOK = False OrElse bModLoaded = False Then Exit Sub
        fakeKeyDown(e.Key)
    End Sub
    ''' <summary>
    ''' Refused in a vehicle or when dead. Creates the player's skater on first use; because a
    ''' failed constructor takes itself out of skatersList, that list tells whether creation worked.
    ''' </summary>
    Private Sub toggleSkate()
        If Exists(Player.Character.CurrentVehicle) OrElse Player.Character.Health < 0 Then Exit Sub
        timerIgnoreSkateMenu = Now
        Player.Character.Weapons.Unarmed.Select()
        Player.Character.Task.ClearAllImmediately()
        If Exists(playerSkate) = False Then
            playerSkate = New TSkateBoy(Player.Character)
            If skatersList.Contains(playerSkate) = False Then
                playerSkate = Nothing
                msg("Error creating skate...")
            Else
                playerSkate.toggleSkateOnOff()
            End If
        Else
            playerSkate.toggleSkateOnOff()
        End If
    End Sub
    ''' <summary>
    ''' Same checks as toggleSkate; if riding, steps off first and waits until the ride flag shows
    ''' the ped off, then puts the board in hand.
    ''' </summary>
    Private Sub grabSkate()
        If Exists(Player.Character.CurrentVehicle) OrElse Player.Character.Health < 0 Then Exit Sub
        timerIgnoreSkateMenu = Now
        Player.Character.Weapons.Unarmed.Select()
        If Exists(playerSkate) = False Then
            playerSkate = New TSkateBoy(Player.Character)
            If skatersList.Contains(playerSkate) = False Then
                playerSkate = Nothing
                msg("Error creating skate...")
            Else
                playerSkate.grabSkate()
            End If
        Else
            If playerSkate.notInSkate = False Then
                playerSkate.toggleSkateOnOff()
                While playerSkate.notInSkate = False
                    Wait(10)
                End While

            End If
            playerSkate.grabSkate()
        End If
    End Sub
    ''' <summary>
    ''' Counts D-pad down presses; cleared after 500 ms when the button is not held. Three presses
    ''' with the button held open the skate menu.
    ''' </summary>
    Private timerClearToggleSkateClicks As Date = Now
    Private toggleSkateClicks As Int16 = 0

    ''' <summary>
    ''' Vertical mouse movement gathered while the skate menu is held; past ±30 the selection moves
    ''' one item and the sum restarts.
    ''' </summary>
    Private skateMenuIndexChangeAmount As Double = 0

    ''' <summary>
    ''' Set while the deck preview has stopped time, so general_tick restores normal time once when
    ''' that menu closes.
    ''' </summary>
    Private bRestoreTimescaleDeckSel As Boolean = False
    ''' <summary>
    ''' While riding, direction keys add clicks for the next trick. Then at most one menu handles
    ''' the key, in the order of the If chain. Last, rail editing takes mouse clicks or, in the
    ''' finder, N and E.
    ''' </summary>
    Private Sub fakeKeyDown(ByVal key As Keys)
        If bModOK = False OrElse bModLoaded = False Then Exit Sub

        If Exists(playerSkate) AndAlso playerSkate.notInSkate = False Then
            If key = hkRight Then
                playerSkate.rightClicks += 1
            ElseIf key = hkLeft Then
                playerSkate.leftClicks += 1
            ElseIf key = hkForward Then
                playerSkate.upClicks += 1
            ElseIf key = hkBreak Then
                playerSkate.downClicks += 1
            End If
            ' The W key itself also kicks, in addition to the kick from checkTrickCliks.
            If key = Keys.W Then playerSkate.agroKick()
        End If

        If mDeckSelecion.bMenuON Then
            If mDeckSelecion.keydown(key) Then
                If mDeckSelecion.actualItem.name = "close" Then
                    mDeckSelecion.Hide()
                    mMenu.Show()
                Else
                    selectDeck()
                End If
            ElseIf key = Keys.Back Then
                mDeckSelecion.Hide()
                mMenu.Show()
            End If
        ElseIf mMenu.bMenuON Then
            If mMenu.keydown(key) Then
                If mMenu.actualItem.name = "close" Then
                    mMenu.Hide()
                ElseIf mMenu.actualItem.name = "skatemenu" Then
                    toggleSkate()
                    mMenu.Hide()
                ElseIf mMenu.actualItem.name = "decksel" Then
                    mMenu.Hide()
                    mDeckSelecion.Show()
                    previousDeckIndex = -1
                    timerCreateSkateSelObject = Now - New TimeSpan(1, 0, 0)
                ElseIf mMenu.actualItem.name = "tricklist" Then
                    mMenu.Hide()
                    mTrickList.Show()
                ElseIf mMenu.actualItem.name = "editgrind" Then
                    ' Entering rail editing stops and removes every skater (backwards, since
                    ' remove() shrinks the list), switches off the ride camera and shows a blip at
                    ' the start of each rail.
                    findingGrindToEdit = True
                    If Exists(playerSkate) Then
                        If playerSkate.notInSkate = False Then playerSkate.toggleSkateOnOff()
                        playerSkate = Nothing
                    End If
                    For i = skatersList.Count - 1 To 0 Step -1
                        skatersList(i).remove()
                    Next
                    skatersList.Clear()
                    editingGrind = False
                    deactivateCam()
                    addGrindBlips()
                    msg("Grind edit mode, find a grind location on map to edit or press N to create a new one...", 15000)
                    mMenu.Hide()
                    mFindingGrindMenu.Show()
                ElseIf mMenu.actualItem.name = "photoMode" Then
                    ' Toggling a photo mode saves it and restores normal time in case a trick
                    ' freeze was running.
                    photoMode = Not photoMode
                    mMenu.actualItem.descriptionAdd = photoMode
                    If photoMode Then
                        myNative.mainSettings.WriteINI("photoMode", "general", "1")
                    Else
                        myNative.mainSettings.WriteINI("photoMode", "general", "0")
                    End If
                    Game.TimeScale = 1
                    bTrickRestoreTimescale = False
                ElseIf mMenu.actualItem.name = "photoModeG" Then
                    photoModeG = Not photoModeG
                    mMenu.actualItem.descriptionAdd = photoModeG
                    If photoModeG Then
                        myNative.mainSettings.WriteINI("photoModeG", "general", "1")
                    Else
                        myNative.mainSettings.WriteINI("photoModeG", "general", "0")
                    End If
                    Game.TimeScale = 1
                    bTrickRestoreTimescale = False
                ElseIf mMenu.actualItem.name = "bShowTrickNames" Then
                    bShowTrickNames = Not bShowTrickNames
                    If bShowTrickNames Then
                        myNative.mainSettings.WriteINI("bShowTrickNames", "general", "1")
                    Else
                        myNative.mainSettings.WriteINI("bShowTrickNames", "general", "0")
                    End If
                    mMenu.actualItem.descriptionAdd = bShowTrickNames
                End If
            ElseIf key = Keys.Back Then
                mMenu.Hide()
            End If
        ElseIf mTrickList.bMenuON Then
            If mTrickList.keydown(key) Then
                If mTrickList.actualItem.name = "close" Then
                    mTrickList.Hide()
                    mMenu.Show()
                End If
            ElseIf key = Keys.Back Then
                mTrickList.Hide()
                mMenu.Show()
            End If
        ElseIf mFindingGrindMenu.bMenuON Then
            If mFindingGrindMenu.keydown(key) Then
                If mFindingGrindMenu.actualItem.name = "close" Then
                    findingGrindToEdit = False
                    editingGrind = False
                    deactivateCam()
                    mFindingGrindMenu.Hide()
                    mMenu.Show()
                    clearGrindBlips()
                End If
            ElseIf key = Keys.Back Then
                findingGrindToEdit = False
                editingGrind = False
                deactivateCam()
                mFindingGrindMenu.Hide()
                mMenu.Show()
                clearGrindBlips()
            End If
        ElseIf mGrindEditMenu.bMenuON Then
            If mGrindEditMenu.keydown(key) Then
                If mGrindEditMenu.actualItem.name = "close" Then
                    editingGrind = False
                    findingGrindToEdit = False
                    deactivateCam()
                    mGrindEditMenu.Hide()
                    mMenu.Show()
                ElseIf mGrindEditMenu.actualItem.name = "save" Then
                    saveEditGrind()
                    editingGrind = False
                    findingGrindToEdit = True
                    deactivateCam()
                    mGrindEditMenu.Hide()
                    mFindingGrindMenu.Show()
                End If
            ElseIf key = Keys.Back Then
                editingGrind = False
                findingGrindToEdit = False
                deactivateCam()
                mGrindEditMenu.Hide()
                mMenu.Show()
            End If
        End If
        ' While editing, the player's health is held at 100 or more; death leaves the editor.
        If editingGrind = True Then
            If Player.Character.Health < 0 Then
                findingGrindToEdit = False
                editingGrind = False
                deactivateCam()
                mFindingGrindMenu.Hide()
                Player.Character.FreezePosition = False
                Exit Sub
            End If
            If Player.Character.Health < 100 Then Player.Character.Health = 100
            ' Left click adds the cursor point, or with G held the ground just below it, unless a
            ' point lies within 0.1. A result of Vector3.Zero counts as no point, the same value
            ' loadGrindLocations treats as the end of a rail. The rail is listed in
            ' grindPointsList so it draws and can be ridden before being saved.
            If key = Keys.LButton Then
                Dim pAux As Vector3 = editGrind_editPos
                If editGrindUseGroundPos Then pAux = SomeNativeCalls.getGroundPos(pAux + Vector3.WorldUp * 0.5, False)
                If pAux <> Vector3.Zero Then
                    Dim canAdd As Boolean = True
                    For i = editGrind_tmpGrind.positionsListOriginal.Count - 1 To 0 Step -1
                        Dim p As Vector3 = editGrind_tmpGrind.positionsListOriginal(i)
                        If p.DistanceTo(pAux) < 0.1 Then
                            canAdd = False
                            Exit For
                        End If
                    Next
                    If canAdd = True Then
                        editGrind_tmpGrind.positionsListOriginal.Add(pAux)
                        If Not grindPointsList.Contains(editGrind_tmpGrind) Then grindPointsList.Add(editGrind_tmpGrind)
                        msg("Point added...", 3000)
                    Else
                        msg("Point can't be added, is close to another point...", 5000)
                    End If
                End If
            ElseIf key = Keys.RButton Then
                ' Right click removes every original point equal to the highlighted one; the
                ' highlight can also come from a resampled point, which matches only where it
                ' equals an original.
                If editGrind_actualPos <> Vector3.Zero Then
                    For i = editGrind_tmpGrind.positionsListOriginal.Count - 1 To 0 Step -1
                        Dim p As Vector3 = editGrind_tmpGrind.positionsListOriginal(i)
                        If p = editGrind_actualPos Then
                            editGrind_tmpGrind.positionsListOriginal.RemoveAt(i)
                        End If
                    Next
                    msg("Point removed...", 3000)
                End If
            End If
        ElseIf mFindingGrindMenu.bMenuON Then
            If editingGrind = False Then
                If key = Keys.N Then
                    editingGrind = True
                    ' The new rail is listed in grindPointsList from its first point on, before it is
                    ' saved: its constructor lists it, and it is taken out again until then.
                    editGrind_tmpGrind = New TGrindLocation
                    grindPointsList.Remove(editGrind_tmpGrind)
                    mMenu.Hide()
                    mFindingGrindMenu.Hide()
                    mGrindEditMenu.Show()
                    findingGrindToEdit = False
                    msg("Grind creation mode, press Left mouse button to set initial grind position.", 5000)
                ElseIf key = Keys.E Then
                    ' Edits the rail whose first point editGrindTick found under the cursor.
                    If Exists(editGrind_tmpGrind) Then
                        editingGrind = True
                        mMenu.Hide()
                        mFindingGrindMenu.Hide()
                        mGrindEditMenu.Show()
                        findingGrindToEdit = False
                        msg("Grind edit mode.", 3000)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Menu index 0 selects skate_1. An existing board is moved near the world origin and removed,
    ''' then toggleSkate builds a fresh skater with the new model and starts riding.
    ''' </summary>
    Private Sub selectDeck()
        sSkateModel = "skate_" & mDeckSelecion.index + 1
        myNative.mainSettings.WriteINI("sSkateModel", "general", sSkateModel)
        If Exists(playerSkate) Then
            If playerSkate.notInSkate = False Then
                playerSkate.toggleSkateOnOff()
                While playerSkate.notInSkate = False
                    Wait(10)
                End While

            End If
            deactivateCam()
            Player.Character.Detach()
            playerSkate.mySkate.Detach()
            playerSkate.mySkate.Position = Vector3.Zero.Around(3)
            playerSkate.remove()
            playerSkate = Nothing
        End If
        toggleSkate()
        mDeckSelecion.Hide()
    End Sub
    Private Sub clearGrindBlips()
        SomeNativeCalls.clearBlips(BlipIcon.StuntJump, Nothing, 5)
    End Sub
    ''' <summary>
    ''' One white blip at the first original point of every listed rail, after clearing the old
    ''' ones.
    ''' </summary>
    Private Sub addGrindBlips()
        clearGrindBlips()
        For Each p In grindPointsList
            Dim b As Blip = myNative.attachBlipToCoord(p.positionsListOriginal(0))

            If Exists(b) Then
                b.Icon = BlipIcon.StuntJump
                b.Scale = 0.8
                b.Color = BlipColor.White
            End If
        Next
    End Sub
    Private Sub script_KeyUp(sender As Object, e As GTA.KeyEventArgs) Handles MyBase.KeyUp
        If bModOK = False OrElse bModLoaded = False Then Exit Sub

    End Sub

    ''' <summary>
    ''' Drops a carried board and restores the normal walk style; general_tick calls it when the
    ''' player enters a vehicle.
    ''' </summary>
    Public Shared Sub detachSkate(ByVal skate As TSkateBoy)
        skate.skateOnHands = False
        Native.Function.Call("SET_ANIM_GROUP_FOR_CHAR", skate.boy, "move_player")
        skate.mySkate.Detach()
    End Sub

    ''' <summary>
    ''' Reads the controller's left stick into the player's click counters, then turns and kicks
    ''' from it; it always writes to playerSkate, whichever skater asked. Headings close to 0 or 180
    ''' (tolerance 22 passed to closeTo) set a back or forward click, 90 and -90 left or right, and
    ''' 135, -135, 35 and -35 the diagonal pairs.
    ''' </summary>
    Public Shared Sub checkTrickCliks()
        myControl.UpdateAnalogueSticksData(0)
        Dim v As New Vector3(myControl.leftSitck.X, myControl.leftSitck.Y, 0)
        Dim h As Double = Helper.DirectionToHeading(v)
        If SomeNativeCalls.closeTo(h, 0, 22) AndAlso myControl.leftSitck.Y <> 0 Then
            playerSkate.downClicks = 1
            ' A stick that was near rest (|Y| under 10) on the previous call counts as two clicks,
            ' which picks the hardflip or hospital flip.
            If controlYWasZero Then playerSkate.downClicks = 2
        ElseIf SomeNativeCalls.closeTo(Math.Abs(h), 180, 22) AndAlso myControl.leftSitck.Y <> 0 Then
            playerSkate.upClicks = 1
            If controlYWasZero Then playerSkate.upClicks = 2
        ElseIf SomeNativeCalls.closeTo(h, 90, 22) Then
            playerSkate.leftClicks = 1
        ElseIf SomeNativeCalls.closeTo(h, -90, 22) Then
            playerSkate.rightClicks = 1
        ElseIf SomeNativeCalls.closeTo(h, 135, 22) Then
            playerSkate.leftClicks = 1
            playerSkate.upClicks = 1
        ElseIf SomeNativeCalls.closeTo(h, -135, 22) Then
            playerSkate.rightClicks = 1
            playerSkate.upClicks = 1
        ElseIf SomeNativeCalls.closeTo(h, 35, 22) Then
            playerSkate.leftClicks = 1
            playerSkate.downClicks = 1
        ElseIf SomeNativeCalls.closeTo(h, -35, 22) Then
            playerSkate.rightClicks = 1
            playerSkate.downClicks = 1
        End If

        controlYWasZero = Math.Abs(myControl.leftSitck.Y) < 10
        ' The D-pad adds a click in every call while held, while the stick past ±10 only turns.
        If myControl.isButtonDown(myControl.BUTTON_DPAD_LEFT, 0) OrElse myControl.leftSitck.X < -10 Then
            If myControl.leftSitck.X >= -10 Then playerSkate.leftClicks += 1
            playerSkate.turnLeft()
        End If
        If myControl.isButtonDown(myControl.BUTTON_DPAD_RIGHT, 0) OrElse myControl.leftSitck.X > 10 Then
            If myControl.leftSitck.X <= 10 Then playerSkate.rightClicks += 1
            playerSkate.turnRight()
        End If
        If myControl.isButtonJustPressed(myControl.BUTTON_DPAD_DOWN, 0) Then playerSkate.downClicks += 1
        If myControl.isButtonJustPressed(myControl.BUTTON_DPAD_UP, 0) Then playerSkate.upClicks += 1
        ' Forward on the D-pad or any forward stick tilt also kicks.
        If myControl.isButtonJustPressed(myControl.BUTTON_DPAD_UP, 0) OrElse myControl.leftSitck.Y < 0 Then playerSkate.agroKick()

    End Sub
    ''' <summary>
    ''' Fills a fixed list of positions on first call, then is True when pos lies within 4 units of
    ''' one of them and either within 1 of its height or above it. Declared without a return type,
    ''' so it returns an Object holding a Boolean.
    ''' </summary>
    Public Shared Function closeToHalfPipe(ByVal pos As Vector3)
        If listOfHalfLocations.Count = 0 Then
            listOfHalfLocations.Add(New Vector3(-599.81, 692.2, 6.35))
            listOfHalfLocations.Add(New Vector3(-612.92, 692.2, 6.35))
            listOfHalfLocations.Add(New Vector3(-601.48, 645.97, 5.85))
            listOfHalfLocations.Add(New Vector3(-601.23, 681.35, 5.85))
            listOfHalfLocations.Add(New Vector3(271.75, -397.78, 5.14))
            listOfHalfLocations.Add(New Vector3(276.58, -398.76, 5.14))
            listOfHalfLocations.Add(New Vector3(277.58, -405.76, 5.14))
            listOfHalfLocations.Add(New Vector3(277.68, -413.76, 5.14))
            listOfHalfLocations.Add(New Vector3(272.68, -419.76, 5.14))
            listOfHalfLocations.Add(New Vector3(248.11, -419.52, 5.14))
            listOfHalfLocations.Add(New Vector3(243.5, -414.9, 5.14))
            listOfHalfLocations.Add(New Vector3(243.79, -406.42, 5.14))
            listOfHalfLocations.Add(New Vector3(246.47, -398, 5.14))
            listOfHalfLocations.Add(New Vector3(-732, 167.92, 5.81))
            listOfHalfLocations.Add(New Vector3(-742.64, 170.64, 5.81))
            listOfHalfLocations.Add(New Vector3(-768, 169, 7))
            listOfHalfLocations.Add(New Vector3(-777.35, 169.2, 7))
            listOfHalfLocations.Add(New Vector3(-782.65, 162.72, 7))
            listOfHalfLocations.Add(New Vector3(-784.12, 145.47, 6.1))
            listOfHalfLocations.Add(New Vector3(-741.68, 145.47, 6.1))
            listOfHalfLocations.Add(New Vector3(-739.04, 142.78, 5.8))
            listOfHalfLocations.Add(New Vector3(-728.56, 143.28, 5.8))
            listOfHalfLocations.Add(New Vector3(-723.23, 154, 7))
            listOfHalfLocations.Add(New Vector3(-723.23, 141.71, 7))

            listOfHalfLocations.Add(New Vector3(-613.11, 647.33, 5.48))
            listOfHalfLocations.Add(New Vector3(-601.46, 645.91, 5.92))
            listOfHalfLocations.Add(New Vector3(-601.23, 681.35, 5.95))
        End If
        For Each p As Vector3 In listOfHalfLocations
            If Math.Abs(p.Z - pos.Z) < 1 OrElse pos.Z > p.Z Then
                If p.DistanceTo(pos) < 4 Then Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Gives the game camera the custom camera's heading first, so the view keeps facing the same
    ''' way when control returns.
    ''' </summary>
    Private Sub deactivateCam()
        If Exists(camAux) AndAlso camAux.isActive Then
            Native.Function.Call("set_game_cam_heading", Helper.DegreeToRadian(Game.CurrentCamera.Heading))
            camAux.Deactivate()
        End If
    End Sub
    Private camDistanceCoef As Double = 1
    ''' <summary>
    ''' The first call only creates the camera. The next attaches it to the board, pitched -15
    ''' behind its forward axis, and activates it. Each tick the wanted offset is camDistance back
    ''' along camRotation plus 0.8 up. Photo modes stop time during a trick; otherwise a landing
    ''' snaps the yaw behind the board and updateCameraRotation re-adapts it.
    ''' </summary>
    Private Sub camTick()
        If (Exists(playerSkate) AndAlso (playerSkate.waitGetInANim OrElse playerSkate.waitGetOffAnim)) Then
            deactivateCam()
        Else
            If Exists(camAux) = False Then
                camAux = New GTA.Camera
                If Exists(camAux) Then camAux.FOV = 50
            Else
                myNative.updateMouseWheel()
                If myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollDown Then
                    camDistance -= 0.25
                    myNative.mainSettings.WriteINI("camDistance", "general", camDistance)
                ElseIf myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollUp Then
                    camDistance += 0.25
                    myNative.mainSettings.WriteINI("camDistance", "general", camDistance)
                End If

                Dim distance As Double = camDistance * -1

                Dim offset As New Vector3(0, 0, 0.8)
                Dim bRelative As Boolean = False
                Dim refObject As GTA.Object = playerSkate.mySkate
                Dim camTargetOffset As Vector3
                If camAux.isActive = False Then
                    camRotation = Helper.DirectionToRotation(Helper.HeadingToDirection(playerSkate.mySkate.Heading + 90), 0)
                    camRotation.X = -15
                    camRotation.Z += playerSkate.headingOffset
                    camTargetOffset = Helper.RotationToDirection(camRotation) * distance
                    camTargetOffset += offset
                    Native.Function.Call("unATTACH_CAM", camAux)
                    Native.Function.Call("ATTACH_CAM_TO_OBJECT", camAux, refObject)
                    Native.Function.Call("SET_CAM_ATTACH_OFFSET_IS_RELATIVE", camAux, bRelative)
                    camAttachOffset = camTargetOffset
                    Native.Function.Call("SET_CAM_ATTACH_OFFSET", camAux, camAttachOffset.X, camAttachOffset.Y, camAttachOffset.Z)
                    camAux.Rotation = camRotation
                    camAux.Activate()
                End If

                Dim camAuxDir As Vector3 = camRotation
                camAuxDir.Z += playerSkate.headingOffset
                If bTrickRestoreTimescale Then camAuxDir += photoModeRotOffset
                camAuxDir.Z += camAngleOffset
                camTargetOffset = Helper.RotationToDirection(camAuxDir) * distance
                camTargetOffset += offset

                If bTrickRestoreTimescale = False Then
                    ' Normal play adds the side offset and the distance factor set in the main
                    ' menu; frozen photo shots leave them out.
                    camTargetOffset += Helper.HeadingToDirection(Game.CurrentCamera.Heading - 90) * camLeftSideCoef
                    camTargetOffset *= camDistanceCoef
                End If

                ' Moves 35% of the way each tick: from 0 toward 5 the offset reads 1.75, 2.89,
                ' then 3.63.
                camAttachOffset += (camTargetOffset - camAttachOffset) * 0.35
                If bTrickRestoreTimescale = False Then
                    Native.Function.Call("SET_CAM_ATTACH_OFFSET", camAux, camAttachOffset.X, camAttachOffset.Y, camAttachOffset.Z + camHeightCoef * 1)
                Else
                    Native.Function.Call("SET_CAM_ATTACH_OFFSET", camAux, camAttachOffset.X, camAttachOffset.Y, camAttachOffset.Z)
                End If
                camAux.Rotation = camAuxDir

                ' While time is frozen, mouse movement orbits through photoModeRotOffset, which is
                ' saved when time resumes; otherwise it turns camRotation, with pitch kept between
                ' -45 and 50.
                If bTrickRestoreTimescale = True Then
                    photoModeRotOffset.X += SomeNativeCalls.getMouseMovementPixel(True).Y * -0.05
                    photoModeRotOffset.Z += SomeNativeCalls.getMouseMovementPixel(True).X * -0.05
                Else
                    camRotation.X += SomeNativeCalls.getMouseMovementPixel(True).Y * -0.05
                    camRotation.Z += SomeNativeCalls.getMouseMovementPixel(True).X * -0.05
                    camRotation.X = Math.Min(camRotation.X, 50)
                    camRotation.X = Math.Max(camRotation.X, -45)
                End If


                If photoMode OrElse photoModeG Then
                    If bTrickRestoreTimescale = False AndAlso playerSkate.wasInAir = False Then
                        updateCameraRotation()
                    End If

                    Dim bFreezeTrick As Boolean = Exists(playerSkate.actualTrick)
                    If bFreezeTrick Then
                        Dim trickTimeElapsed As Double = playerSkate.trickTime()
                        ' Freezes a flip or grab while its animation is between 0 and 0.75 in
                        ' photo mode, or any grind trick in grind photo mode.
                        bFreezeTrick = (playerSkate.trickTime() > 0 AndAlso playerSkate.trickTime() < 0.75 AndAlso photoMode AndAlso
                            playerSkate.actualTrick.bGrind = False) OrElse
                           (playerSkate.trickTime > 0 AndAlso photoModeG AndAlso playerSkate.actualTrick.bGrind = True)
                    End If
                    If bFreezeTrick Then
                        Game.TimeScale = 0
                        bTrickRestoreTimescale = True
                    ElseIf bTrickRestoreTimescale Then
                        bTrickRestoreTimescale = False
                        myNative.mainSettings.WriteINI("photoModeRotOffset", "general", photoModeRotOffset.ToString)
                        Game.TimeScale = 1
                    End If
                Else
                    If bTrickRestoreTimescale Then
                        bTrickRestoreTimescale = False
                        Game.TimeScale = 1
                    End If
                    ' On landing the camera yaw snaps behind the board and adaptation restarts at
                    ' 0.01, growing 0.05 a tick to 1.
                    If playerSkateWasInAir = True AndAlso playerSkate.wasInAir = False Then
                        camRotation.Z = playerSkate.mySkate.Rotation.Z + 90
                        camAdaptCoef = 0.01
                    End If
                    If playerSkate.wasInAir = False AndAlso Game.isGameKeyPressed(GameKey.Aim) = False Then
                        updateCameraRotation()
                    End If
                    If camAdaptCoef < 1 Then
                        camAdaptCoef += 0.05
                        If camAdaptCoef > 1 Then camAdaptCoef = 1
                    End If
                End If
                playerSkateWasInAir = playerSkate.wasInAir
            End If
        End If
    End Sub
    Private camHeightCoef As Double = 0
    Private camAngleOffset As Double = 0
    Private camAttachOffset As Vector3
    Private playerSkateWasInAir As Boolean = False
    Private camAdaptCoef As Double = 1
    ''' <summary>
    ''' Blends the X and Y parts of the camera direction 10% x camAdaptCoef toward the board's
    ''' forward direction tilted 10 degrees down, keeping the Z part so mouse pitch survives; roll
    ''' is zeroed.
    ''' </summary>
    Private Sub updateCameraRotation()
        Dim camRotationAux As Vector3 = playerSkate.mySkate.Rotation
        camRotationAux.Z += 90
        camRotationAux.X -= 10
        Dim camRotDir1 As Vector3 = Helper.RotationToDirection(camRotationAux)
        Dim camRotDir2 As Vector3 = Helper.RotationToDirection(camRotation)
        camRotDir2.X += (camRotDir1.X - camRotDir2.X) * 0.1 * camAdaptCoef
        camRotDir2.Y += (camRotDir1.Y - camRotDir2.Y) * 0.1 * camAdaptCoef
        camRotation = Helper.DirectionToRotation(camRotDir2, 0)
        camRotation.Y = 0
    End Sub
    Private camLeftSideCoef As Double = 0
    Private oneSecCounter As Int16 = 0
    Private timer100ms As Date = Now

    ''' <summary>
    ''' Lists rails whose first point is within 30 of the player for grindTick's search, then
    ''' removes the automatic bench rails and rebuilds them from benches near the camera.
    ''' </summary>
    Private Sub oneSecTick()
        closeGrindPointsList.Clear()
        Dim pos As Vector3 = Player.Character.Position
        For Each gLocation In grindPointsList
            Dim refPos As Vector3 = gLocation.positionsListOriginal(0)
            If refPos.DistanceTo(pos) < 30 Then
                closeGrindPointsList.Add(gLocation)
            End If
        Next

        timeCountReloadAutoGrindModels += 1
        If timeCountReloadAutoGrindModels >= 1 Then
            timeCountReloadAutoGrindModels = 0
            ' Backwards so RemoveAt does not skip rails.
            For i = grindPointsList.Count - 1 To 0 Step -1
                If grindPointsList(i).bAutomatic Then grindPointsList.RemoveAt(i)
            Next
            setSlideBench1("cj_bench", New Vector3(0, 0, 0))
            setSlideBench1("cj_gb_bench_1", New Vector3(0, 0, 0))
            setSlideBench1("cj_gb_bench_2", New Vector3(0, 0, 0))
            setSlideBench1("cj_gb_bench_3", New Vector3(0, 0, 0))
            setSlideBench1("cj_gb_bench_4", New Vector3(0, 0, 0))
        End If
    End Sub
    ''' <summary>
    ''' For each object of the model within 50 of the camera, builds two automatic rails across its
    ''' full width from its dimensions: one at half height on the front edge, one at the origin's
    ''' height on the back edge. With dimensions (2, 0.6, 0.8) they run from (-1, 0.3, 0.4) to (1,
    ''' 0.3, 0.4) and from (-1, -0.3, 0) to (1, -0.3, 0) in object space.
    ''' </summary>
    Private Sub setSlideBench1(sModel As String, sizeOffset As Vector3)
        For Each o As GTA.Object In World.GetAllObjects(sModel)
            Try
                If o Is Nothing = False AndAlso o.Position.DistanceTo(Game.CurrentCamera.Position) < 50 Then
                    Dim dim1 As Vector3 = o.Model.GetDimensions + sizeOffset
                    Dim gLocation1 As New TGrindLocation
                    gLocation1.bAutomatic = True
                    Dim p1 = o.GetOffsetPosition(Vector3.RelativeTop * dim1.Z * 0.5 - Vector3.RelativeRight * dim1.X * 0.5 + Vector3.RelativeFront * dim1.Y * 0.5)
                    Dim p2 = o.GetOffsetPosition(Vector3.RelativeTop * dim1.Z * 0.5 - Vector3.RelativeRight * dim1.X * -0.5 + Vector3.RelativeFront * dim1.Y * 0.5)
                    gLocation1.positionsListOriginal.Add(p1)
                    gLocation1.positionsListOriginal.Add(p2)
                    gLocation1.initialize()

                    p1 = o.GetOffsetPosition(Vector3.RelativeTop * dim1.Z * 0.0 - Vector3.RelativeRight * dim1.X * 0.5 + Vector3.RelativeFront * dim1.Y * -0.5)
                    p2 = o.GetOffsetPosition(Vector3.RelativeTop * dim1.Z * 0.0 - Vector3.RelativeRight * dim1.X * -0.5 + Vector3.RelativeFront * dim1.Y * -0.5)
                    gLocation1 = New TGrindLocation
                    gLocation1.bAutomatic = True
                    gLocation1.positionsListOriginal.Add(p1)
                    gLocation1.positionsListOriginal.Add(p2)
                    gLocation1.initialize()
                End If
            Catch

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Script-level timer, run from general_tick only while a skater exists; about once a second it
    ''' keeps the riding player unarmed and refreshes rails.
    ''' </summary>
    Private Sub the100msTick()
        If Now.Subtract(timer100ms).TotalMilliseconds > 100 Then
            timer100ms = Now
            oneSecCounter += 100
            If oneSecCounter >= 1000 Then
                oneSecCounter = 0
                If Exists(playerSkate) AndAlso playerSkate.notInSkate = False Then Player.Character.Weapons.Unarmed.Select()
                oneSecTick()
            End If
        End If

    End Sub

    ''' <summary>
    ''' editingGrind is set while a rail is being edited, findingGrindToEdit while the cursor looks
    ''' for one; either keeps the player frozen under the free camera.
    ''' </summary>
    Private editingGrind As Boolean = False
    Private findingGrindToEdit As Boolean = False
    ''' <summary>
    ''' editGrind_cameraPos is the cursor the free camera orbits; editGrind_editPos copies it each
    ''' tick; editGrind_actualPos is the highlighted point, or Vector3.Zero when none.
    ''' </summary>
    Private editGrind_actualPos As Vector3
    Private editGrind_cameraPos As Vector3
    Private editGrind_editPos As Vector3
    Private customGrindList As New List(Of TGrindLocation)
    Private editGrind_tmpGrind As TGrindLocation
    Private editGrind_color As Color
    ''' <summary>
    ''' Needs two points. An unnamed rail gets the zone name of its first point plus a random number
    ''' from 1000 to 2000. The file is rewritten with point_0, point_1 and so on, then every rail is
    ''' reloaded, which also drops the automatic bench rails until oneSecTick rebuilds them.
    ''' </summary>
    Private Sub saveEditGrind()
        If editGrind_tmpGrind.positionsListOriginal.Count < 2 Then
            msg("You need to add at least two grind points for each grind location...", 5000)
            Exit Sub
        End If

        Try
            clearGrindBlips()
            If editGrind_tmpGrind.name = "" Then
                editGrind_tmpGrind.name = TRandom.Next(1000, 2001)
                editGrind_tmpGrind.name = World.GetZoneName(editGrind_tmpGrind.positionsListOriginal(0)) & "_" & editGrind_tmpGrind.name
            End If
            Dim path As String = modFolder & SomeNativeCalls.correctFileName(editGrind_tmpGrind.name) & "_grind.ini"
            If File.Exists(path) Then File.Delete(path)
            Dim nf As New CustomIniFile(path)
            nf.WriteINI("name", "general", editGrind_tmpGrind.name)
            For Each p In editGrind_tmpGrind.positionsListOriginal
                nf.WriteINI("pos", "point_" & editGrind_tmpGrind.positionsListOriginal.IndexOf(p), p.ToString)
            Next
            loadGrindLocations()

            editingGrind = False
            deactivateCam()
            mGrindEditMenu.Hide()
            mFindingGrindMenu.Show()
        Catch ex As Exception
            SomeNativeCalls.debugMsg("Error saving: " & ex.Message, 5000, True, True, "")
        End Try


    End Sub
    ''' <summary>
    ''' Clears the rail list and builds a rail from each *_grind.ini that has a name. Points are
    ''' read from point_0 upward until one is missing or zero, at most 101. One failure stops the
    ''' remaining files, since the loop sits inside a single Try.
    ''' </summary>
    Private Sub loadGrindLocations()
        Try
            grindPointsList.Clear()
            Dim dirInfo As New DirectoryInfo(modFolder)
            For Each file As FileInfo In dirInfo.GetFiles("*_grind.ini")
                Dim iGrind As Integer = 0
                Dim ini As New CustomIniFile(file.FullName)
                If ini.ReadINI("name", "general", "") <> "" Then
                    Dim newGrind As New TGrindLocation
                    newGrind.name = ini.ReadINI("name", "general", "")
                    iGrind = 0
                    While True
                        Dim p As Vector3 = SomeNativeCalls.StringToVector3(ini.ReadINI("pos", "point_" & iGrind, ""), Vector3.Zero)
                        If p = Vector3.Zero Then Exit While
                        newGrind.positionsListOriginal.Add(p)
                        iGrind += 1
                        If iGrind > 100 Then Exit While
                    End While
                    ' The constructor already listed the rail; initialize drops it with fewer than two points.
                    newGrind.initialize()
                End If
            Next
        Catch ex As Exception
            SomeNativeCalls.debugMsg("Error loading: " & ex.Message, 5000, True, True, "")
        End Try

    End Sub
    Private editGrindMoveCoef As Double = 0
    ''' <summary>
    ''' Freezes the player two units above the camera while finding or editing, and unfreezes once
    ''' afterwards. Highlights the rail whose first point is within 1 of the cursor or, while
    ''' editing, any point within 0.25. Drives a free camera 1.5 behind the cursor: the mouse turns
    ''' it, move keys slide the cursor, and the wheel moves it up and down.
    ''' </summary>
    Private Sub editGrindTick()
        If (findingGrindToEdit OrElse editingGrind) Then
            Player.Character.Position = Game.CurrentCamera.Position + Vector3.WorldUp * 2
            editGrind_color = Color.FromArgb(255, 100, 150, 255)
            If bRestorePlayerFreeze = False Then
                bRestorePlayerFreeze = True
                Player.Character.FreezePosition = True
            End If
        Else
            If bRestorePlayerFreeze Then
                bRestorePlayerFreeze = False
                Player.Character.FreezePosition = False
            End If
        End If
        If findingGrindToEdit Then
            ' Cleared every tick so the highlight follows the cursor.
            editGrind_tmpGrind = Nothing
            For Each gpoint In grindPointsList
                If gpoint.positionsListOriginal(0).DistanceTo(editGrind_editPos) < 1 Then
                    editGrind_tmpGrind = gpoint
                    Exit For
                End If
            Next
            If Exists(editGrind_tmpGrind) Then
                msg("Press E to edit this grind location...", 100)
                editGrind_color = Color.Yellow
            End If
        End If
        If editingGrind AndAlso Exists(editGrind_tmpGrind) Then

            editGrind_actualPos = Vector3.Zero
            For Each p In editGrind_tmpGrind.positionsListOriginal
                SomeNativeCalls.drawCheckpoint(p, 0.25, 255, 255, 255, 100)
                If p.DistanceTo(editGrind_editPos) < 0.25 Then
                    editGrind_actualPos = p
                    editGrind_color = Color.Red
                End If
            Next
            For Each p In editGrind_tmpGrind.positionsListAux
                If p.DistanceTo(editGrind_editPos) < 0.25 Then
                    editGrind_actualPos = p
                    editGrind_color = Color.Red
                End If
            Next
        End If

        If findingGrindToEdit OrElse editingGrind Then
            For Each g In grindPointsList
                For Each p In g.positionsListOriginal
                    ' Only points within 15 of the camera that are nearer the camera than a point
                    ' one unit behind it are drawn; first points white, the rest blue.
                    If p.DistanceTo(Game.CurrentCamera.Position) < 15 AndAlso p.DistanceTo(Game.CurrentCamera.Position) < p.DistanceTo(Game.CurrentCamera.Position - Game.CurrentCamera.Direction) Then
                        If g.positionsListOriginal.IndexOf(p) = 0 Then
                            SomeNativeCalls.drawCheckpoint(p, 0.5, 255, 255, 255, 100)
                        Else
                            SomeNativeCalls.drawCheckpoint(p, 0.5, 0, 0, 100, 100)
                        End If

                        If p.DistanceTo(editGrind_editPos) < 0.25 Then
                            editGrind_actualPos = p
                            editGrind_color = Color.Red
                        End If
                    End If

                Next
            Next
        End If


        If editingGrind OrElse findingGrindToEdit Then
            If Exists(camAux) = False Then
                camAux = New GTA.Camera
                If Exists(camAux) Then camAux.FOV = 50
            Else
                If camAux.isActive = False Then
                    Native.Function.Call("unATTACH_CAM", camAux)
                    editGrind_cameraPos = Game.CurrentCamera.Position
                    camRotation = Game.CurrentCamera.Rotation
                    camAux.Position = editGrind_cameraPos - camAux.Direction * 1.5
                    camAux.Rotation = camRotation
                    camAux.Activate()
                End If
                Player.Character.Heading = camAux.Heading
                editGrindUseGroundPos = Game.isKeyPressed(Keys.G)
                camAux.Position = editGrind_cameraPos - camAux.Direction * 1.5
                editGrind_editPos = editGrind_cameraPos
                camAux.Rotation = camRotation
                camRotation.X += SomeNativeCalls.getMouseMovementPixel(True).Y * -0.05
                camRotation.Z += SomeNativeCalls.getMouseMovementPixel(True).X * -0.05

                If editGrindUseGroundPos Then
                    SomeNativeCalls.drawCheckpoint(editGrind_editPos, 0.35, editGrind_color.R, editGrind_color.G, editGrind_color.B, 50)
                    SomeNativeCalls.drawCheckpoint(SomeNativeCalls.getGroundPos(editGrind_cameraPos + Vector3.WorldUp * 0.5, False), 0.35, editGrind_color.R, editGrind_color.G, editGrind_color.B, 150)
                Else
                    SomeNativeCalls.drawCheckpoint(editGrind_editPos, 0.35, editGrind_color.R, editGrind_color.G, editGrind_color.B, 150)
                End If
                Dim tmpSpeed As Double = 1
                ' Sprint sets speed 4 and adds 0.05 a tick while held; crouch slows to 0.25.
                If Game.isGameKeyPressed(GameKey.Sprint) Then
                    tmpSpeed = 4
                    editGrindMoveCoef += 0.05
                ElseIf Game.isGameKeyPressed(GameKey.Crouch) Then
                    tmpSpeed = 0.25
                    editGrindMoveCoef = 0
                Else
                    editGrindMoveCoef = 0
                End If
                tmpSpeed += editGrindMoveCoef
                If Game.isGameKeyPressed(GameKey.MoveForward) Then
                    editGrind_cameraPos += camAux.Direction * 0.05 * tmpSpeed
                ElseIf Game.isGameKeyPressed(GameKey.MoveBackward) Then
                    editGrind_cameraPos -= camAux.Direction * 0.05 * tmpSpeed
                End If

                myNative.updateMouseWheel()
                If myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollDown Then
                    Player.Character.Weapons.Unarmed.Select()
                    editGrind_cameraPos += Vector3.WorldUp * 0.025 * tmpSpeed
                ElseIf myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollUp Then
                    Player.Character.Weapons.Unarmed.Select()
                    editGrind_cameraPos -= Vector3.WorldUp * 0.025 * tmpSpeed
                End If
                If Game.isGameKeyPressed(GameKey.MoveLeft) Then
                    ' Strafes along the player's left axis; the player's heading follows the
                    ' camera.
                    editGrind_cameraPos += Vector3.Normalize(Player.Character.GetOffsetPosition(Vector3.RelativeLeft) - Player.Character.Position) * 0.025 * tmpSpeed
                ElseIf Game.isGameKeyPressed(GameKey.MoveRight) Then
                    editGrind_cameraPos -= Vector3.Normalize(Player.Character.GetOffsetPosition(Vector3.RelativeLeft) - Player.Character.Position) * 0.025 * tmpSpeed
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Loads the script on the first ticks. Then it advances attacks, the deck preview and menus,
    ''' the rail editor and the skate menu, and, when the player has control, every skater, the
    ''' carried-board attack and the riding controls.
    ''' </summary>
    Private Sub general_tick(sender As Object, e As EventArgs) Handles MyBase.Tick
        If Not bModLoaded Then
            loadMod()
            Exit Sub
        ElseIf bModOK = False OrElse bModLoaded = False Then
            Exit Sub
        End If

        Dim i As Int32
        ' Backwards because TAttack.tick removes finished attacks from the list.
        For i = attackInProgressList.Count - 1 To 0 Step -1
            attackInProgressList(i).tick()
        Next

        If toggleSkateClicks > 0 AndAlso Now.Subtract(timerClearToggleSkateClicks).TotalMilliseconds > 500 AndAlso
           myControl.isButtonDown(myControl.BUTTON_DPAD_DOWN, 0) = False Then
            toggleSkateClicks = 0
        End If

        ' While the deck menu is open time stops and the preview spins 2 degrees in X and 1 in Y a
        ' tick, wrapping past 360; the wheel moves it between 0.5 and 5 units away.
        If mDeckSelecion.bMenuON Then
            If Exists(skateSelObject) = False Then
                If Now.Subtract(timerCreateSkateSelObject).TotalMilliseconds > 1000 Then
                    skateSelObject = World.CreateObject(skateSelObjectActualModel, SomeNativeCalls.getCreationPos(15))
                    If Exists(skateSelObject) Then skateSelObject.CurrentRoom = Player.Character.CurrentRoom
                End If
            Else
                skateSelObject.Collision = False
                skateSelObject.Position = Game.CurrentCamera.Position + Game.CurrentCamera.Direction * skateSelDistance
                skateSelObject.Rotation = skateSelRotation
                skateSelRotation.X += 2
                skateSelRotation.Y += 1
                myNative.updateMouseWheel()
                If myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollDown Then
                    skateSelDistance += 0.1
                    If skateSelDistance > 5 Then skateSelDistance = 5
                ElseIf myNative.mouseWheelState = SomeNativeCalls.TMouseWheelState.scrollUp Then
                    skateSelDistance -= 0.1
                    If skateSelDistance < 0.5 Then skateSelDistance = 0.5
                End If
                If skateSelRotation.X > 360 Then skateSelRotation.X = 0
                If skateSelRotation.Y > 360 Then skateSelRotation.Y = 0
                If skateSelRotation.Z > 360 Then skateSelRotation.Z = 0
                Game.TimeScale = 0
                bRestoreTimescaleDeckSel = True
                If previousDeckIndex <> mDeckSelecion.index Then
                    previousDeckIndex = mDeckSelecion.index
                    ' The preview model number is the index + 1 clamped to 1..skateModelsCount.
                    skateSelObjectActualModel = "skate_" & Math.Min(skateModelsCount, Math.Max(1, mDeckSelecion.index + 1))
                    skateSelObject.Delete()
                    timerCreateSkateSelObject = Now - New TimeSpan(1, 0, 0)
                End If
            End If
        ElseIf bRestoreTimescaleDeckSel Then
            bRestoreTimescaleDeckSel = False
            If Exists(skateSelObject) Then skateSelObject.Delete()
            Game.TimeScale = 1
        End If

        If myControl.isButtonJustPressed(myControl.BUTTON_DPAD_DOWN, 0) Then
            toggleSkateClicks += 1
            timerClearToggleSkateClicks = Now
        End If

        editGrindTick()

        myNative.tick()

        ' A menu's main_tick returning True is treated as Enter so the same dispatch in
        ' fakeKeyDown runs.
        If mMenu.main_tick Then
            fakeKeyDown(Keys.Enter)
        ElseIf mMenu.bMenuON Then
            ' Holding left or right changes the highlighted camera setting every tick, by 0.05 for
            ' the side offset, 0.01 for height and distance and 0.1 for angle, and saves it at
            ' once.
            Dim con As Double = 0
            If Game.isKeyPressed(Keys.Left) Then
                con = -1
            ElseIf Game.isKeyPressed(Keys.Right) Then
                con = 1
            End If
            If con <> 0 Then
                If mMenu.actualItem.name = "camLeftSideCoef" Then
                    camLeftSideCoef += (con * 0.05)
                    mMenu.actualItem.descriptionAdd = camLeftSideCoef
                    myNative.mainSettings.WriteINI("camLeftSideCoef", "general", camLeftSideCoef)
                ElseIf mMenu.actualItem.name = "camHeightCoef" Then
                    camHeightCoef += (con * 0.01)
                    mMenu.actualItem.descriptionAdd = camHeightCoef
                    myNative.mainSettings.WriteINI("camHeightCoef", "general", camHeightCoef)
                ElseIf mMenu.actualItem.name = "camAngleOffset" Then
                    camAngleOffset += (con * 0.1)
                    mMenu.actualItem.descriptionAdd = camAngleOffset
                    myNative.mainSettings.WriteINI("camAngleOffset", "general", camAngleOffset)
                ElseIf mMenu.actualItem.name = "camDistanceCoef" Then
                    camDistanceCoef += (con * 0.01)
                    mMenu.actualItem.descriptionAdd = camDistanceCoef
                    myNative.mainSettings.WriteINI("camDistanceCoef", "general", camDistanceCoef)
                End If
            End If
        End If
        If mDeckSelecion.main_tick Then
            fakeKeyDown(Keys.Enter)
        End If
        mSkateMenu.main_tick()
        If mTrickList.main_tick Then
            fakeKeyDown(Keys.Enter)
        End If
        If mGrindEditMenu.main_tick Then
            fakeKeyDown(Keys.Enter)
        End If
        If mFindingGrindMenu.main_tick Then
            fakeKeyDown(Keys.Enter)
        End If


        ' Holding the skate key, or three D-pad down presses with it held, shows the skate menu
        ' and stops time; the selection follows the arrow keys, the right stick or mouse movement.
        ' Releasing runs the highlighted action and restores time.
        If Now.Subtract(timerIgnoreSkateMenu).TotalMilliseconds > 500 Then
            If Game.isKeyPressed(hkToggleSkate) OrElse (toggleSkateClicks >= 3 AndAlso myControl.isButtonDown(myControl.BUTTON_DPAD_DOWN, 0)) Then
                If mSkateMenu.bMenuON = False Then
                    ' The menu is drawn at the screen position of a point 10 units ahead of the
                    ' camera.
                    mSkateMenu.drawPosOffset = myNative.CoordToScreen(Game.CurrentCamera.Position + Game.CurrentCamera.Direction * 10)
                    mSkateMenu.Show()
                Else
                    Game.TimeScale = 0
                    myControl.UpdateAnalogueSticksData(0)
                    msg("Use mouse movement, keys up/down or right thumb stick to select...", 200)
                    Dim bMouseMove As Int16 = 0
                    If Game.isKeyPressed(Keys.Up) OrElse myControl.rightStick.Y < -10 Then
                        bMouseMove = -10
                    ElseIf Game.isKeyPressed(Keys.Down) OrElse myControl.rightStick.Y > 10 Then
                        bMouseMove = 10
                    End If
                    If bMouseMove = 0 Then
                        skateMenuIndexChangeAmount += SomeNativeCalls.getMouseMovementPixel(False).Y
                    End If

                    If Now.Subtract(timerWaitChangeSkateMenuItem).TotalMilliseconds > 100 Then
                        If skateMenuIndexChangeAmount < -30 OrElse bMouseMove < 0 Then
                            timerWaitChangeSkateMenuItem = Now
                            skateMenuIndexChangeAmount = 0
                            If mSkateMenu.index > 0 Then
                                mSkateMenu.index -= 1
                            End If
                        ElseIf skateMenuIndexChangeAmount > 30 OrElse bMouseMove > 0 Then
                            timerWaitChangeSkateMenuItem = Now
                            skateMenuIndexChangeAmount = 0
                            If mSkateMenu.index < mSkateMenu.items.Count - 1 Then
                                mSkateMenu.index += 1
                            End If
                        End If
                    End If

                End If
            Else
                skateMenuIndexChangeAmount = 0
                If mSkateMenu.bMenuON Then
                    Game.TimeScale = 1
                    mSkateMenu.Hide()
                    If mSkateMenu.actualItem.name = "ride" Then
                        toggleSkate()
                    ElseIf mSkateMenu.actualItem.name = "grab" Then
                        grabSkate()
                    ElseIf mSkateMenu.actualItem.name = "hide" Then
                        Native.Function.Call("SET_ANIM_GROUP_FOR_CHAR", Player.Character, "move_player")
                        If Exists(Player.Character.CurrentVehicle) OrElse Player.Character.Health < 0 Then Exit Sub
                        grabSkate()
                        playerSkate.mySkate.Detach()
                        playerSkate.mySkate.Position = Vector3.Zero.Around(10)
                        playerSkate.remove()
                        playerSkate = Nothing
                    End If
                    ' The selection goes back to the first item for the next opening.
                    mSkateMenu.index = 0
                End If
            End If
        Else
            skateMenuIndexChangeAmount = 0
        End If

        ' Without player control a riding player is stepped off and the custom camera switched
        ' off.
        If Player.CanControlCharacter = False Then
            If Exists(playerSkate) AndAlso playerSkate.notInSkate = False Then
                playerSkate.toggleSkateOnOff()
                deactivateCam()
            End If
        Else
            ' Backwards because a skater's tick can remove it from the list.
            For i = skatersList.Count - 1 To 0 Step -1
                skatersList(i).tick()
            Next

            If skatersList.Count > 0 Then the100msTick()
            ' With the board in hand the player is kept unarmed and drops the board on entering a
            ' vehicle.
            If Exists(playerSkate) AndAlso playerSkate.notInSkate AndAlso playerSkate.skateOnHands Then
                If Exists(Player.Character.CurrentVehicle) Then detachSkate(playerSkate)

                If Player.Character.Weapons.Current <> Weapon.Unarmed Then Player.Character.Weapons.Unarmed.Select()

                ' With the board in hand the attack key starts one swing at a time. A ped in front
                ' within 2 whose head is more than 0.3 below the player's position gets the ground
                ' attack, otherwise a random swing. When any ped is in front, every living ped
                ' within 15 reacts.
                If Game.isGameKeyPressed(GameKey.Attack) AndAlso playerSkate.attackInProgress = False Then
                    Player.Character.Heading = Game.CurrentCamera.Heading
                    Player.Character.Task.ClearAllImmediately()
                    Dim att As New TAttack(playerSkate.mySkate, playerSkate.boy)

                    Dim bDistantAttack As Boolean = True
                    Dim bAttackDirectedToPed As Boolean = False
                    For Each near_PED As GTA.Ped In World.GetPeds(Player.Character.GetOffsetPosition(Vector3.RelativeFront), 5)
                        Try
                            If Exists(near_PED) AndAlso near_PED <> Player.Character AndAlso near_PED.Health > 0 AndAlso near_PED.Position.DistanceTo(Player.Character.Position) < 2 Then
                                bAttackDirectedToPed = True
                                If near_PED.GetBonePosition(Bone.Head).Z - Player.Character.Position.Z < -0.3 Then
                                    bDistantAttack = False
                                    Exit For
                                End If
                            End If
                        Catch

                        End Try
                    Next
                    If bAttackDirectedToPed Then
                        For Each near_PED As GTA.Ped In World.GetPeds(Player.Character.Position, 15)
                            Try
                                If near_PED Is Nothing = False AndAlso near_PED.Health > 0 Then
                                    affectPed(near_PED, Player.Character)
                                End If
                            Catch

                            End Try
                        Next
                    End If
                    If bDistantAttack Then
                        randomizeAttack(att)
                    Else
                        att.anim = "ground_attack_a"
                        att.animSetAttack = animSetAttack_1
                        att.soundTime = 0.44
                        att.hitTime = 0.5
                        att.hitMaxTime = 0.56
                        att.endTime = 0.85
                        att.attackDir = Vector3.RelativeBottom + Vector3.RelativeFront * 0.5
                        att.range = 1
                    End If
                    att.start()
                End If
            End If
            ' Riding controls run only while the player rides an existing board; otherwise,
            ' outside the rail editor, the custom camera is released and frozen time restored.
            If Exists(playerSkate) AndAlso Exists(playerSkate.mySkate) AndAlso playerSkate.notInSkate = False Then
                camTick()
                controlTick()
                ' Trick keys are checked in the order flip, grab, grind; all three flags reset
                ' only in a tick with none held.
                If Game.isKeyPressed(hkFlipTrick) Then
                    If bFlipTrickButtonUp Then
                        ' The flag takes performFlipTrick's result as it is, while the grab key
                        ' stores its negation.
                        bFlipTrickButtonUp = playerSkate.performFlipTrick()
                    End If
                ElseIf Game.isKeyPressed(hkGrabTrick) Then
                    If bGrabTrickButtonUp Then
                        bGrabTrickButtonUp = Not playerSkate.performGrabTrick()
                    End If
                ElseIf Game.isKeyPressed(hkGrindTrick) Then
                    If bGrindTrickButtonUp Then
                        ' The grind key only stamps the time; grindTick does the search on the
                        ' skater's next tick.
                        playerSkate.timerGrindTrickDown = Now
                    End If
                Else
                    bGrabTrickButtonUp = True
                    bFlipTrickButtonUp = True
                    bGrindTrickButtonUp = True
                End If

                If Game.isKeyPressed(hkChargeOllie) Then playerSkate.chargeOllie()
                ' Brakes from the brake key, a held D-pad down or the stick pulled back.
                If Game.isKeyPressed(hkBreak) OrElse myControl.isButtonDown(myControl.BUTTON_DPAD_DOWN, 0) OrElse
                   myControl.leftSitck.Y > 0 Then
                    playerSkate.break()
                Else
                    playerSkate.timerNotBreak = Now
                End If
                If Game.isKeyPressed(hkLeft) Then
                    playerSkate.turnLeft()
                ElseIf Game.isKeyPressed(hkRight) Then
                    playerSkate.turnRight()
                End If
                If Game.isKeyPressed(hkGrabTrick) OrElse myControl.isButtonDown(myControl.BUTTON_B, 0) Then
                    playerSkate.timerHoldTrick = Now
                End If
            ElseIf editingGrind = False AndAlso findingGrindToEdit = False Then

                deactivateCam()
                If bTrickRestoreTimescale = True Then
                    bTrickRestoreTimescale = False
                    Game.TimeScale = 1
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Cops raise the player's wanted level or mark an NPC attacker; armed peds and those in the
    ''' listed groups fight back; the rest flee.
    ''' </summary>
    Public Shared Sub affectPed(ByVal p As GTA.Ped, ByVal attacker As GTA.Ped)
        If p.PedType = PedType.Cop Then
            If attacker = Game.LocalPlayer.Character Then
                myNative.changeWantedLevel(1, True)
            Else
                attacker.WantedByPolice = True
            End If
        ElseIf SomeNativeCalls.isPedUnarmed(p) = False OrElse (p.RelationshipGroup = RelationshipGroup.Criminal OrElse
                                        p.RelationshipGroup = RelationshipGroup.Bum OrElse
                                        p.RelationshipGroup = RelationshipGroup.Dealer OrElse
                                        p.RelationshipGroup = RelationshipGroup.Prostitute) Then
            p.Task.FightAgainst(attacker, 20000)
        Else
            p.Task.FleeFromChar(attacker)
        End If
    End Sub
    ''' <summary>
    ''' Draws 0 to 999: under 333 a left uppercut, under 666 a right uppercut, otherwise the TAttack
    ''' defaults stay.
    ''' </summary>
    Private Sub randomizeAttack(ByRef attack As TAttack)
        Dim rand_ As Int16 = TRandom.Next(0, 1000)
        If rand_ < 333 Then
            attack.anim = "uppercut_l"
            attack.animSetAttack = animSetAttack_2
            attack.soundTime = 0.49
            attack.hitTime = 0.61
            attack.hitMaxTime = 0.66
            attack.endTime = 0.85
            attack.attackDir += Vector3.RelativeTop * 0.1
        ElseIf rand_ < 666 Then
            attack.anim = "uppercut_r"
            attack.animSetAttack = animSetAttack_2
            attack.soundTime = 0.28
            attack.hitTime = 0.41
            attack.hitMaxTime = 0.46
            attack.endTime = 0.85
            attack.attackDir = Vector3.RelativeLeft + Vector3.RelativeFront * 0.5 + Vector3.RelativeTop * 0.1
        End If
    End Sub

    ''' <summary>
    ''' Runs only while a controller is in use. Mirrors the keyboard trick keys with X, B and Y and
    ''' the ollie with A, using its own edge flags, then reads the stick.
    ''' </summary>
    Private Sub controlTick()
        If myControl.usingController = False OrElse Exists(playerSkate) = False Then Exit Sub
        If myControl.isButtonDown(myControl.BUTTON_A, 0) Then playerSkate.chargeOllie()
        If myControl.isButtonDown(myControl.BUTTON_X, 0) Then
            If bFlipTrickXButtonUp Then
                bFlipTrickXButtonUp = playerSkate.performFlipTrick()
            End If
        ElseIf myControl.isButtonDown(myControl.BUTTON_B, 0) Then
            If bGrabTrickXButtonUp Then
                bGrabTrickXButtonUp = Not playerSkate.performGrabTrick
            End If

        ElseIf myControl.isButtonDown(myControl.BUTTON_Y, 0) Then
            If bGrindTrickXButtonUp Then
                playerSkate.timerGrindTrickDown = Now
            End If
        Else
            bGrabTrickXButtonUp = True
            bFlipTrickXButtonUp = True
            bGrindTrickXButtonUp = True
        End If
        checkTrickCliks()
    End Sub

    ''' <summary>
    ''' "?" prints the command; the command itself, in any letter case, opens the main menu.
    ''' </summary>
    Private Sub console_CMD(sender As Object, e As ConsoleEventArgs) Handles MyBase.ConsoleCommand
        If bModOK = False OrElse bModLoaded = False Then Exit Sub
        If e.Command = "?" Then
            Game.Console.Print(scriptCommandLine & " - Show " & scriptDisplayName & " menu")
        End If
        If e.Command.ToLower() = scriptCommandLine.ToLower() Then showMenu()
    End Sub
    ''' <summary>
    ''' Runs once, at least 300 ms after the script is created. It sets bModLoaded on success, and
    ''' on a failed check, which leaves bModOK False so the script stays inactive.
    ''' </summary>
    Private Sub loadMod()
        If bModLoaded = False AndAlso Now.Subtract(timerLoadMod).TotalMilliseconds > 300 Then

            TRandom = New Random(Now.Millisecond)
            ' Waits between 110 and 199 ms before loading.
            Wait(100 + TRandom.Next(10, 100))

            SomeNativeCalls.getMyHash()
            Game.TimeScale = 1
            ' A camera is created, activated, deactivated and deleted, each step in its own Try,
            ' before anything else uses cameras.
            camAux = New GTA.Camera
            Try
                camAux.Activate()
            Catch

            End Try
            Try
                camAux.Deactivate()
            Catch

            End Try
            Try
                camAux.Delete()
            Catch

            End Try
            camAux = Nothing
            DisplayMessage = New SomeNativeCalls.TDisplayMsg

            ' Runs outside network sessions, or inside one only in party or LAN mode.
            bModOK = Native.Function.Call(Of Boolean)("IS_NETWORK_SESSION") = False OrElse
                     Native.Function.Call(Of Boolean)("IS_PARTY_MODE") = True OrElse
                     Native.Function.Call(Of Boolean)("IS_IN_LAN_MODE") = True

            TRandom = New Random(Now.Millisecond)
            myNative = New SomeNativeCalls
            myControl = New XControls

            If bModOK = False Then
                msg(myNative.getScriptName & ": You can't use this script in this kind of MP mode, only in party mode.")
                Game.Console.Print(myNative.getScriptName & ": You can't use this script in multiplayer because this is considered cheating.")
                bModLoaded = True
                Exit Sub
            End If
            photoMode = myNative.mainSettings.settingsGetString("photoMode", "general", "0", True) = "1"
            photoModeG = myNative.mainSettings.settingsGetString("photoModeG", "general", "0", True) = "1"
            ' The photo offset is stored as a vector string, with the zero vector as default.
            photoModeRotOffset = SomeNativeCalls.StringToVector3(myNative.mainSettings.settingsGetString("photoModeRotOffset", "general", Vector3.Zero.ToString, True), Vector3.Zero)
            hkForward = myNative.mainSettings.settingsGetKey("hkForward", "hotkeys", Keys.W, True)
            hkBreak = myNative.mainSettings.settingsGetKey("hkBreak", "hotkeys", Keys.S, True)
            hkLeft = myNative.mainSettings.settingsGetKey("hkLeft", "hotkeys", Keys.A, True)
            hkRight = myNative.mainSettings.settingsGetKey("hkRight", "hotkeys", Keys.D, True)
            hkChargeOllie = myNative.mainSettings.settingsGetKey("hkChargeOllie", "hotkeys", Keys.Space, True)
            hkFlipTrick = myNative.mainSettings.settingsGetKey("hkFlipTrick", "hotkeys", Keys.NumPad4, True)
            hkGrabTrick = myNative.mainSettings.settingsGetKey("hkGrabTrick", "hotkeys", Keys.NumPad6, True)
            hkGrindTrick = myNative.mainSettings.settingsGetKey("hkGrindTrick", "hotkeys", Keys.NumPad7, True)
            hkToggleSkate = myNative.mainSettings.settingsGetKey("hkToggleSkate", "hotkeys", Keys.K, True)
            sSkateModel = myNative.mainSettings.settingsGetString("sSkateModel", "general", sSkateModel, True)

            camDistance = myNative.mainSettings.settingsGetDouble("camDistance", "general", camDistance, True)

            bShowTrickNames = myNative.mainSettings.settingsGetString("bShowTrickNames", "general", "0", True) = "1"
            soundLoopEndOffset = myNative.mainSettings.settingsGetDouble("soundLoopEndOffset", "general", soundLoopEndOffset, True)

            camLeftSideCoef = myNative.mainSettings.settingsGetDouble("camLeftSideCoef", "general", camLeftSideCoef, True)
            camHeightCoef = myNative.mainSettings.settingsGetDouble("camHeightCoef", "general", camHeightCoef, True)
            camAngleOffset = myNative.mainSettings.settingsGetDouble("camAngleOffset", "general", camAngleOffset, True)
            camDistanceCoef = myNative.mainSettings.settingsGetDouble("camDistanceCoef", "general", camDistanceCoef, True)

            ' Item names such as "skatemenu" and "close" are the keys fakeKeyDown dispatches on.
            mMenu = New Menuz(scriptDisplayName)
            mMenu.addItem("skatemenu", "Hold " & hkToggleSkate.ToString & " or DPadDown x3 to show skate menu", "", "", "", Nothing)
            mMenu.addItem("decksel", "Select skateboard model", "", "", "", Nothing)
            mMenu.addItem("tricklist", "List of tricks", "", "", "", Nothing)
            mMenu.addItem("editgrind", "Edit grind locations", "", "", "", Nothing)
            mMenu.addItem("photoMode", "Photo mode: ", photoMode, "", "", Nothing)
            mMenu.addItem("photoModeG", "Photo mode (Grind/Slide tricks): ", photoModeG, "", "", Nothing)
            mMenu.addItem("bShowTrickNames", "Show trick names: ", bShowTrickNames, "", "", Nothing)
            ' Camera items are changed with left and right in general_tick.
            mMenu.addItem("camLeftSideCoef", "Camera left side coef: ", camLeftSideCoef, "", "", Nothing).description_full.Add("Use left/right to change")
            mMenu.addItem("camHeightCoef", "Camera height coef: ", camHeightCoef, "", "", Nothing).description_full.Add("Use left/right to change")
            mMenu.addItem("camAngleOffset", "Camera angle offset: ", camAngleOffset, "", "", Nothing).description_full.Add("Use left/right to change")
            mMenu.addItem("camDistanceCoef", "Camera distance coef: ", camDistanceCoef, "", "", Nothing).description_full.Add("Use left/right to change")

            mMenu.addItem("close", "Close", "", "", "", Nothing)
            mMenu.startUp(myNative.getWidthCoef, myNative.getHeightCoef)

            mTrickList = New Menuz("Tricks list")
            mTrickList.addItem("", "Flip tricks: " & hkFlipTrick.ToString & " (XControl: X)", "", "", "", Nothing)
            mTrickList.addItem("", "Grab tricks: " & hkGrabTrick.ToString & " (XControl: B)", "", "", "", Nothing)
            mTrickList.addItem("", "Grind/slide tricks: " & hkGrindTrick.ToString & " (XControl: Y)", "", "", "", Nothing)
            mTrickList.addItem("", "Ollie: " & hkChargeOllie.ToString & " (XControl: A)", "", "", "", Nothing)

            mTrickList.addItem("", "Flip: " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Heelflip: mLeft + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "FS Shuv-it: mForward + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Shuv-it: mBackward + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Varial Heelflip: mLeft + mBackward + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Inward Heelflip: mLeft + mForward + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Varial kickflip: mRight + mBackward + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "360 kickflip: mRight + mForward + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Hardflip: mForward 2x + " & hkFlipTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Hospital flip: mBackward 2x + " & hkFlipTrick.ToString, "", "", "", Nothing)


            mTrickList.addItem("", "Indy: " & hkGrabTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Tailgrab: mBackward + " & hkGrabTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Nosegrab: mForward + " & hkGrabTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Crailgrab: mLeft + " & hkGrabTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Airwalk: mLeft + mBackward + " & hkGrabTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Cannon ball: mLeft + mForward + " & hkGrabTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Benihana: mRight + mBackward + " & hkGrabTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Varial finger flip: mRight + mForward + " & hkGrabTrick.ToString, "", "", "", Nothing)

            mTrickList.addItem("", "5050: " & hkGrindTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Grind: mBackward + " & hkGrindTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Tailslide: mRight + " & hkGrindTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Noseslide: mLeft 2x + " & hkGrindTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Rockslide: mLeft + " & hkGrindTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("", "Crooked: mForward + " & hkGrindTrick.ToString, "", "", "", Nothing)
            mTrickList.addItem("close", "Close", "", "", "", Nothing)
            mTrickList.startUp(myNative.getWidthCoef, myNative.getHeightCoef)

            mSkateMenu = New Menuz("Skate action menu")
            mSkateMenu.startUp(myNative.getWidthCoef, myNative.getHeightCoef)
            mSkateMenu.addItem("ride", "Start/Stop skateboarding!", "", "", "", Nothing)
            mSkateMenu.addItem("grab", "Grab the skate", "", "", "", Nothing)
            mSkateMenu.addItem("hide", "Hide the skate", "", "", "", Nothing)
            mSkateMenu.addItem("close", "Cancel", "", "", "", Nothing)

            mDeckSelecion = New Menuz("Select your skateboard")
            mDeckSelecion.startUp(myNative.getWidthCoef, myNative.getHeightCoef)
            mDeckSelecion.addItem("skate1", "First model (beta release)", "", "", "", Nothing)
            mDeckSelecion.addItem("skate2", "Marco's old skate", "", "", "", Nothing)
            mDeckSelecion.addItem("skate3", "Marco's actual skate", "", "", "", Nothing)
            mDeckSelecion.addItem("skate4", "Hollis skate", "", "", "", Nothing)
            mDeckSelecion.addItem("skate5", "Dario's skate (DeckCrew)", "", "", "", Nothing)
            mDeckSelecion.addItem("skate6", "Tomas's skate (DeckCrew)", "", "", "", Nothing)
            mDeckSelecion.addItem("close", "Close", "", "", "", Nothing)

            mGrindEditMenu = New Menuz("Edit grind")
            mGrindEditMenu.addItem("save", "Save", "", "", "", Nothing)
            mGrindEditMenu.addItem("close", "Close/Cancel", "", "", "", Nothing)
            mGrindEditMenu.startUp(myNative.getWidthCoef, myNative.getHeightCoef)
            mGrindEditMenu.description_fixed.Add("-Press Left mouse button to add")
            mGrindEditMenu.description_fixed.Add("-Press Right mouse button to remove")


            mFindingGrindMenu = New Menuz("Grind edit mode")
            mFindingGrindMenu.addItem("close", "Close/Cancel", "", "", "", Nothing)
            mFindingGrindMenu.description_fixed.Add(" Press N to create new grind location")
            mFindingGrindMenu.description_fixed.Add(" or find a grind location to edit.")
            mFindingGrindMenu.startUp(myNative.getWidthCoef, myNative.getHeightCoef)

            ' Lets other scripts open or close the menus and confirm the mod-menu registration.
            BindScriptCommand("menu", AddressOf mainMenuShow)
            BindScriptCommand("closemenu", AddressOf mainMenuClose)
            BindScriptCommand("added", AddressOf modMenuAdded)

            myNative.mainSettings.settingsGetString("Help", "hotkeys", "http://skatehelp.example/2014/04/how-to-customize-keyboard-controls.html", True)
            myNative.mainSettings.settingsGetString("Help", "xbox_buttons", "http://skatehelp.example/2014/04/how-to-customize-xbox-controlls.html", True)
            waitForModMenuResponse()

            animSet = New AnimationSet("skateiv")
            myNative.loadAnimSet("skateiv", 1000)
            animSetAttack_1 = New AnimationSet("melee_baseball_core")
            myNative.loadAnimSet("melee_baseball_core", 1000)
            animSetAttack_2 = New AnimationSet("melee_baseball_extra")
            myNative.loadAnimSet("melee_baseball_extra", 1000)
            If Exists(Player.Character.CurrentVehicle) = False Then
                Player.Character.Detach()
                Player.Character.Task.ClearAllImmediately()
            End If
            ' For each board model, and for the collision body after the loop, calls the native
            ' helpers with the model name, and for boards inserts a fixed definition line, before
            ' any is created.
            For i As Int16 = 1 To skateModelsCount
                SomeNativeCalls.clearObject("skate_" & i, False)
                SomeNativeCalls.insertLineIntoClothesIDE("skate_" & i & ", null, 100, 12713984, 0, " &
                                               "-0.189196, -0.205886, 0.0222006, " &
                                               "0.189196, 0.205886, 0.296478, " &
                                               "4.47035e-008, 0, 0.159339, 5.0, null")
            Next
            SomeNativeCalls.clearObject("skate_fbody", False)
            Try
                If Directory.Exists(modFolder) = False Then Directory.CreateDirectory(modFolder)
            Catch

            End Try
            ' Sound files are extracted from the script's resources; any failure leaves bSoundsOk
            ' False and game sounds are used.
            Try
                SomeNativeCalls.saveResourceToDisk("ollie", modFolder & "ollie.wav")
                SomeNativeCalls.saveResourceToDisk("land", modFolder & "land.wav")
                SomeNativeCalls.saveResourceToDisk("slide_board", modFolder & "slide_board.wav")
                SomeNativeCalls.saveResourceToDisk("slide_5050", modFolder & "slide_5050.wav")

                soundOllie = New SomeNativeCalls.NIBSoundPlayer(modFolder & "ollie.wav", "ollie")
                soundLand = New SomeNativeCalls.NIBSoundPlayer(modFolder & "land.wav", "land")
                soundSlideBoard = New SomeNativeCalls.TSmoothSoundChange(modFolder & "slide_board.wav", modFolder & "slide_board.wav", "sb1", "sb2")
                soundSlide5050 = New SomeNativeCalls.TSmoothSoundChange(modFolder & "slide_5050.wav", modFolder & "slide_5050.wav", "s51", "s52")
                bSoundsOk = True
            Catch ex As Exception

            End Try

            clearGrindBlips()
            ' Rails must load before riding starts, and tricks before any trick lookup.
            loadGrindLocations()
            createTricks()
            myNative.loadAnimSet("move_m@bness_a", 1000)
            myNative.loadAnimSet("move_player", 1000)
            Game.Console.Print("SkateIV mod Beta 2.1 by Marco")
            bModLoaded = True
        End If
    End Sub
    ''' <summary>
    ''' Registers every trick. Names must match what performFlipTrick, performGrabTrick and
    ''' grindTick build after "ped_", compared without case. Unset fields keep the TTrick defaults,
    ''' such as finishTime 0.95 and speed 3.
    ''' </summary>
    Private Sub createTricks()
        Dim tmp = New TSkateBoy.TTrick("flip", "Flip")

        tmp = New TSkateBoy.TTrick("flip_heelflip", "Heelflip")

        tmp = New TSkateBoy.TTrick("flip_hardflip", "Hardflip")
        ' playbackspeed sets both speeds; the next line then sets the board's alone. finishTime
        ' 0.66 and minFinishTime 0.5 let this trick end and land earlier than the defaults.
        tmp.playbackspeed = 1.5
        tmp.skatePlaybackspeed = 1.65
        tmp.olliePushTime = 0.15
        tmp.finishTime = 0.66
        tmp.minFinishTime = 0.5

        tmp = New TSkateBoy.TTrick("flip_shuvit", "Shuv-it")

        tmp = New TSkateBoy.TTrick("flip_fsshuvit", "FS Shuv-it")

        tmp = New TSkateBoy.TTrick("flip_360shuvit", "360 Shuv-it")
        tmp.olliePushTime = 0.15
        tmp.playbackspeed = 2.5

        tmp = New TSkateBoy.TTrick("flip_varialkickflip", "Varial kickflip")
        tmp.playbackspeed = 2.5

        tmp = New TSkateBoy.TTrick("flip_360kickflip", "360 Kickflip")
        tmp.olliePushTime = 0.15
        tmp.playbackspeed = 3.5
        tmp.skatePlaybackspeed = 3.7

        tmp = New TSkateBoy.TTrick("flip_varialheelflip", "Varial Heelflip")
        tmp.playbackspeed = 2.5

        tmp = New TSkateBoy.TTrick("flip_inwardheelflip", "Inward Heelflip")
        tmp.playbackspeed = 2.5

        tmp = New TSkateBoy.TTrick("flip_hospitalflip", "Hospital Flip")
        tmp.playbackspeed = 2.2

        '--------------------------------------------------------------------------
        tmp = New TSkateBoy.TTrick("grab_indy", "Indy")
        tmp.grabTrick = True

        tmp = New TSkateBoy.TTrick("grab_tailgrab", "Tail grab")
        tmp.grabTrick = True

        tmp = New TSkateBoy.TTrick("grab_nosegrab", "Nose grab")
        tmp.grabTrick = True

        tmp = New TSkateBoy.TTrick("grab_crailgrab", "Crail grab")
        tmp.grabTrick = True

        tmp = New TSkateBoy.TTrick("grab_varialfingerflip", "Varial Finger Flip")

        tmp = New TSkateBoy.TTrick("grab_benihana", "Benihana")
        tmp.grabTrick = True

        tmp = New TSkateBoy.TTrick("grab_cannonball", "Cannon ball")
        tmp.grabTrick = True

        tmp = New TSkateBoy.TTrick("grab_airwalk", "Airwalk")
        ' Only the rider's animation speed changes here; the board keeps 3.
        tmp.pplaybackSpeed = 5
        tmp.grabTrick = True

        '--------------------------------------------------------------------------
        tmp = New TSkateBoy.TTrick("grind_5050", "50-50")
        ' bGrind makes trickTick loop the board animation and never end on finishTime;
        ' displayNameSec is shown for the other stance.
        tmp.bGrind = True
        tmp.displayNameSec = "BS 50-50"

        tmp = New TSkateBoy.TTrick("grind_grind", "Grind")
        tmp.bGrind = True
        tmp.displayNameSec = "BS Grind"

        tmp = New TSkateBoy.TTrick("grind_tailslide", "Tailslide")
        tmp.bGrind = True
        tmp.displayNameSec = "Tail blunt slide"
        tmp = New TSkateBoy.TTrick("grind_rockslide", "Rockslide")
        tmp.bGrind = True
        tmp.displayNameSec = "Rockslide"

        tmp = New TSkateBoy.TTrick("grind_noseslide", "Noseslide")
        tmp.bGrind = True
        tmp.displayNameSec = "Nose blunt slide"
        tmp = New TSkateBoy.TTrick("grind_crooked", "Crooked")
        tmp.bGrind = True
        tmp.displayNameSec = "Over Crooked"
        '--------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Sets the GUID, then for up to one second sends an "add" command to the mod menu every 100 ms
    ''' until modMenuAdded confirms.
    ''' </summary>
    Private Sub waitForModMenuResponse()
        Try
            Me.GUID = New Guid(sGUI)
            Dim startTime As Date = Now
            While bAddedToModsList = False AndAlso Now.Subtract(startTime).TotalMilliseconds < 1000
                Me.SendScriptCommand("54934b85-ffff-ffff-ffff-1051db2f6b29", "add", Me.GUID.ToString, scriptDisplayName, "")
                Wait(100)
            End While
        Catch ex As Exception
            SomeNativeCalls.debugMsg(myNative.getScriptName & " error adding menu item: " & ex.Message, 5000, True, True, "")
        End Try
    End Sub
    Private Sub modMenuAdded(sender As GTA.Script, Parameter As GTA.ObjectCollection)
        bAddedToModsList = True
    End Sub
    ''' <summary>
    ''' Hides every other menu so only the main menu is open.
    ''' </summary>
    Private Sub showMenu()
        mTrickList.Hide()
        mGrindEditMenu.Hide()
        mFindingGrindMenu.Hide()
        mSkateMenu.Hide()
        mDeckSelecion.Hide()
        mMenu.Show()
    End Sub
    Private Sub mainMenuShow(sender As GTA.Script, Parameter As GTA.ObjectCollection)
        showMenu()
    End Sub
    Private Sub mainMenuClose(sender As GTA.Script, Parameter As GTA.ObjectCollection)
        mMenu.Hide()
        mTrickList.Hide()
        mGrindEditMenu.Hide()
        mFindingGrindMenu.Hide()
        mDeckSelecion.Hide()
        mSkateMenu.Hide()
    End Sub
    ''' <summary>
    ''' Draws messages and menus every frame; fakeKeyDown decides which menu gets keys.
    ''' </summary>
    Private Sub GraphicsEventHandler(sender As Object, e As GTA.GraphicsEventArgs) Handles MyBase.PerFrameDrawing
        If bModOK = False OrElse bModLoaded = False Then Exit Sub
        DisplayMessage.Tick(e)
        mMenu.Tick(e.Graphics)
        mDeckSelecion.Tick(e.Graphics)
        mSkateMenu.Tick(e.Graphics)
        mTrickList.Tick(e.Graphics)
        mGrindEditMenu.Tick(e.Graphics)
        mFindingGrindMenu.Tick(e.Graphics)
    End Sub

#Region "Variables"
    ''' <summary>
    ''' One swing of the carried board. The constructor lists it in attackInProgressList only when
    ''' board and attacker exist; start plays the animation and snapshots nearby peds and vehicles;
    ''' general_tick calls tick until the animation passes endTime.
    ''' </summary>
    Private Class TAttack
        Public [anim] As String = "hook_l"
        ''' <summary>
        ''' Times are fractions of the attack animation: sound, start and end of the hit window, and
        ''' end.
        ''' </summary>
        Public animSetAttack As AnimationSet = animSetAttack_1
        Public hitTime As Double = 0.31
        Public hitMaxTime As Double = 0.36
        Public endTime As Double = 0.71
        Public soundTime As Double = 0.27
        Private bPlayStartSound As Boolean = True
        Public playSpeed As Double = 1.15
        Public skateObj As GTA.Object = Nothing
        Public attacker As GTA.Ped = Nothing
        Private ignoreList As New List(Of GTA.Ped)
        Private pedsAround As New List(Of Ped)
        Private vehAround As New List(Of Vehicle)
        ''' <summary>
        ''' A local offset until start converts it in place to a world unit direction.
        ''' </summary>
        Public attackDir As Vector3 = Vector3.RelativeRight + Vector3.RelativeFront * 0.5
        Public attackForce As Double = 3
        Public range As Double = 1.5

        Public Sub New(ByVal sktObj As GTA.Object, ByVal attackerPed As GTA.Ped)
            If sktObj Is Nothing = False AndAlso attackerPed Is Nothing = False Then
                skateObj = sktObj
                attacker = attackerPed
                attackInProgressList.Add(Me)
            End If
        End Sub
        ''' <summary>
        ''' Plays only when an animation name is set. Peds are gathered within 15 of a point 1.3
        ''' ahead and vehicles within 7, once per attack.
        ''' </summary>
        Public Sub start()
            If [anim] <> "" Then
                attacker.Animation.Play(animSetAttack, [anim], 8, AnimationFlags.Unknown01)
                If pedsAround.Count = 0 Then
                    For Each p In World.GetPeds(attacker.GetOffsetPosition(Vector3.RelativeFront * 1.3), 15)
                        Try
                            If p Is Nothing = False AndAlso p <> attacker AndAlso p.Health > 0 Then
                                pedsAround.Add(p)
                            End If
                        Catch

                        End Try
                    Next
                End If
                If vehAround.Count = 0 Then
                    For Each v In World.GetVehicles(attacker.Position, 7)
                        Try
                            If v Is Nothing = False Then vehAround.Add(v)
                        Catch

                        End Try
                    Next
                End If
                attackDir = Vector3.Normalize(attacker.GetOffsetPosition(attackDir) - attacker.Position)
            End If
        End Sub
        ''' <summary>
        ''' While the animation runs before endTime it plays the whoosh once past soundTime, and in
        ''' the hit window hits each ped within range of the point 1.3 ahead once. Peds in vehicles
        ''' drive off or get out and fight; peds on foot are hit if their head is above the
        ''' attacker's origin or on the ground attack. Afterwards it stops the animation and removes
        ''' itself.
        ''' </summary>
        Public Sub tick()
            If myNative.isPlayingAnim(attacker, animSetAttack.Name, [anim], endTime) Then
                myNative.setAnimSpeed(attacker, animSetAttack.Name, [anim], playSpeed)
                Dim currentTime As Double = attacker.Animation.GetCurrentAnimationTime(animSetAttack, [anim])
                If bPlayStartSound Then
                    If currentTime > soundTime Then
                        SomeNativeCalls.playSoundFromPed("general_explosions_molotov_woof_near1_2", attacker, -1)
                        bPlayStartSound = False
                    End If
                End If
                If currentTime > hitTime AndAlso currentTime < hitMaxTime Then
                    For Each p In pedsAround
                        Try
                            If p Is Nothing = False AndAlso ignoreList.Contains(p) = False AndAlso p.Health > 0 Then
                                If p.Position.DistanceTo2D(attacker.GetOffsetPosition(Vector3.RelativeFront * 1.3)) < range Then
                                    If p.PedType = PedType.Cop Then
                                        If attacker = Game.LocalPlayer Then
                                            ' Hitting a cop raises the wanted level by two or
                                            ' marks the attacker as wanted.
                                            myNative.changeWantedLevel(2, True)
                                        Else
                                            attacker.WantedByPolice = True
                                        End If
                                    End If
                                    If p.CurrentVehicle Is Nothing = False AndAlso p <> Game.LocalPlayer Then
                                        If p.Gender = Gender.Female Then
                                            p.Task.CruiseWithVehicle(p.CurrentVehicle, 80, False)
                                        Else
                                            p.Task.LeaveVehicle()
                                            p.Task.FightAgainst(attacker, 20000)
                                        End If
                                        Continue For
                                    Else
                                        Dim distance As Double = p.GetBonePosition(Bone.Head).Z - attacker.Position.Z
                                        If distance > 0 OrElse [anim] = "ground_attack_a" Then
                                            Native.Function.Call("SET_CHAR_WILL_MOVE_WHEN_INJURED", p, False)
                                            SomeNativeCalls.damageChar(p, 25, 2)
                                            p.PreventRagdoll = False
                                            p.Euphoria.BodyBalance.Start(3000)
                                            p.ApplyForce(attackDir * attackForce, Vector3.WorldNorth)
                                            SomeNativeCalls.triggerPTFXOnPedBone("blood_shotgun_exit", p, Bone.Head, Vector3.Zero, Vector3.Zero, 2)
                                            SomeNativeCalls.playSoundFromPed("ped_collisions_body_collision", p, -1)
                                            If p <> Game.LocalPlayer Then
                                                If SomeNativeCalls.isPedUnarmed(p) = False Then
                                                    p.Task.FightAgainst(attacker, 20000)
                                                Else
                                                    p.Task.FleeFromChar(attacker)
                                                End If
                                            End If
                                            ignoreList.Add(p)
                                        End If
                                    End If
                                End If
                            End If
                        Catch
                        End Try
                    Next
                    ' Vehicles within 3 or touching the attacker: the window nearest the attacker
                    ' (within 1.5 of a front or rear corner) is smashed, then every gathered ped
                    ' reacts.
                    For Each v In vehAround
                        Try
                            If v Is Nothing = False AndAlso (v.Position.DistanceTo(attacker.Position) < 3 OrElse attacker.isTouching(v)) Then
                                If attacker.Position.DistanceTo(v.GetOffsetPosition(Vector3.RelativeFront + Vector3.RelativeLeft)) < 1.5 Then
                                    Native.Function.Call("SMASH_CAR_WINDOW", v, 0)
                                ElseIf attacker.Position.DistanceTo(v.GetOffsetPosition(Vector3.RelativeFront + Vector3.RelativeRight)) < 1.5 Then
                                    Native.Function.Call("SMASH_CAR_WINDOW", v, 1)
                                ElseIf attacker.Position.DistanceTo(v.GetOffsetPosition(Vector3.RelativeBack + Vector3.RelativeLeft)) < 1.5 Then
                                    Native.Function.Call("SMASH_CAR_WINDOW", v, 2)
                                ElseIf attacker.Position.DistanceTo(v.GetOffsetPosition(Vector3.RelativeBack + Vector3.RelativeRight)) < 1.5 Then
                                    Native.Function.Call("SMASH_CAR_WINDOW", v, 3)
                                End If
                                For Each p In pedsAround
                                    Try
                                        If p Is Nothing = False AndAlso p.Health > 0 Then
                                            affectPed(p, attacker)
                                        End If
                                    Catch

                                    End Try
                                Next
                            End If
                        Catch

                        End Try
                    Next
                End If
            Else
                ' An empty animation name is played to end the swing before the attack removes
                ' itself.
                attacker.Animation.Play(animSetAttack, "", 8, AnimationFlags.Unknown01)
                attackInProgressList.Remove(Me)
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Attacks in progress; general_tick advances them and each removes itself when done.
    ''' </summary>
    Private Shared attackInProgressList As New List(Of TAttack)

    ''' <summary>
    ''' True while a photo mode has frozen time on a trick; camTick restores time and saves the
    ''' photo offset when it clears.
    ''' </summary>
    Private Shared bTrickRestoreTimescale As Boolean = False

    Private Shared controlUpClicks As Int16 = 0
    Private Shared controlDownClicks As Int16 = 0
    ''' <summary>
    ''' Whether the stick's Y was near rest on the last checkTrickCliks call.
    ''' </summary>
    Private Shared controlYWasZero As Boolean = True

    Private bRestorePlayerFreeze As Boolean = False
    Private editGrindUseGroundPos As Boolean = False
    ''' <summary>
    ''' Filled on the first closeToHalfPipe call.
    ''' </summary>
    Private Shared listOfHalfLocations As New List(Of Vector3)
    ''' <summary>
    ''' Every rail, saved or automatic; TGrindLocation's constructor adds to it.
    ''' </summary>
    Private Shared grindPointsList As New List(Of TGrindLocation)
    ''' <summary>
    ''' Rails near the player, refreshed each second; only these are searched for grinds.
    ''' </summary>
    Private Shared closeGrindPointsList As New List(Of TGrindLocation)
    ''' <summary>
    ''' Every active skater; general_tick ticks each of them.
    ''' </summary>
    Private Shared skatersList As New List(Of TSkateBoy)

#End Region

    ''' <summary>
    ''' Asks for a tick every 10 ms and stamps the load timer; loading itself happens in
    ''' general_tick.
    ''' </summary>
    Public Sub New()
        bModLoaded = False
        timerLoadMod = Now
        Interval = 10
    End Sub

End Class
