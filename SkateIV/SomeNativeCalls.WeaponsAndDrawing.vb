' Wraps game native calls for finding or spawning vehicles, picking the ped or vehicle nearest the
' camera's line of sight, loading weapon settings from XML into weaponsConfig, reading and setting
' ped clothing variations, detecting arrest and respawn, drawing rectangles and text, and
' temporarily marking nearby entities as mission-required. LoadWeaponCfg feeds readXML, which
' fills weaponsConfig, and getPedWeaponConfig and getPedWeaponObject then search that list. The
' two protectEntities overloads work as a pair: one flags entities and records them, and the other
' clears the flags and empties the records. playerWasArrested and playerRespawned keep state
' between calls, so they are meant to be polled.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml


Partial Public Class SomeNativeCalls

    ''' <summary>
    ''' Returns veh unchanged when it is already set. Otherwise, with bReuse, it first takes the
    ''' first idle car with the same model hash, then any world vehicle of that model not yet in
    ''' protectedCars, and spawns a new one at pos only if both fail. Because veh is ByRef, the
    ''' caller's variable also receives the result, which stays Nothing if creation fails.
    ''' </summary>
    Public Shared Function createVehicle(ByRef veh As Vehicle, ByVal sModel As String, ByVal pos As Vector3, ByVal bReuse As Boolean) As Vehicle
        If veh Is Nothing Then
            Dim modelHash As New Model(sModel)
            If bReuse Then
                If veh Is Nothing Then
                    For Each v As Vehicle In idleCars 'Do idle cars management
                        If Not v Is Nothing AndAlso v.Model.Hash = modelHash.Hash Then
                            veh = v
                            ' Exit For follows the removal at once, so the enumerator is never
                            ' advanced after idleCars changes.
                            idleCars.Remove(v)
                            Exit For
                        End If
                    Next
                    If veh Is Nothing Then 'No idle cars of this type
                        For Each v As Vehicle In GTA.World.GetAllVehicles(sModel)
                            ' Errors from a single vehicle are swallowed so one bad handle does
                            ' not end the scan.
                            Try
                                If Not v Is Nothing AndAlso Not protectedCars.Contains(v) Then
                                    veh = v
                                    ' Recording the taken vehicle in protectedCars keeps a later
                                    ' call from handing the same world vehicle out again.
                                    protectedCars.Add(v)
                                    Exit For
                                End If
                            Catch : End Try
                        Next
                    End If
                End If
            End If
            If veh Is Nothing Then
                ' The model is loaded before World.CreateVehicle, and it is released below after
                ' the attempt.
                requestModel(modelHash.Hash, 500)
                veh = World.CreateVehicle(sModel, pos)
                If Not veh Is Nothing Then
                    ' Collision is requested at the vehicle's position, and its room is set to the
                    ' player's, so the new vehicle shares the player's interior context.
                    GTA.Native.Function.Call("REQUEST_COLLISION_AT_POSN", veh.Position.X, veh.Position.Y, veh.Position.Z)
                    veh.CurrentRoom = Game.LocalPlayer.Character.CurrentRoom
                    veh.Visible = True
                    veh.FreezePosition = False
                    ' Vehicles created here, like those taken by the world scan, are added to
                    ' protectedCars, so a later call will not take them as reusable world vehicles.
                    If Not protectedCars.Contains(veh) Then protectedCars.Add(veh)
                End If
                ' Runs even when CreateVehicle returned Nothing, so the model request is released
                ' after every spawn attempt.
                GTA.Native.Function.Call("MARK_MODEL_AS_NO_LONGER_NEEDED", modelHash.Hash)
            End If
        End If
        Return veh
    End Function


    ''' <summary>
    ''' Follows the camera's view direction, with its pitch shifted by xRotOffset. For each live ped
    ''' at least minDist from the camera, it takes the point on that ray at the distance of the
    ''' ped's head and measures from it to the ped's position. A ped qualifies when that miss
    ''' distance is under diameter. With bCloser False, the first qualifier in list order wins;
    ''' otherwise the one with the smallest miss wins. Example: a head 20 units away, with the ray
    ''' point landing 1.5 from the ped, qualifies when diameter is 2.
    ''' </summary>
    Public Shared Function getTargetedPed(ByVal pedList As List(Of Ped), ByVal diameter As Double, ByVal bCloser As Boolean, ByVal xRotOffset As Double, Optional ByVal minDist As Double = 1.0) As Object
        Dim pCur As Ped = Nothing
        ' Initial best miss distance; in closer mode only a qualifier missing by less than 1000
        ' can be picked.
        Dim minDistance As Double = 1000.0
        Dim camCur As Camera = GTA.Game.CurrentCamera
        Dim target As Vector3 = GTA.Game.CurrentCamera.Rotation
        target.X += xRotOffset
        ' The offset rotation becomes a direction vector, so target * dist below is a point along
        ' the view at roughly that distance.
        target = GTA.Helper.RotationToDirection(target)
        Dim end_ As Vector3
        Dim pedPos As Vector3
        Dim dist As Double
        If pedList Is Nothing Then
            Return Nothing
        Else
            For Each p As Ped In pedList
                Try
                    ' Peds with negative health are skipped. The Try keeps one invalid handle from
                    ' ending the loop.
                    If Not p Is Nothing AndAlso p.Health >= 0 Then
                        pedPos = p.GetBonePosition(GTA.Bone.Head)
                        dist = pedPos.DistanceTo(camCur.Position)
                        ' Peds nearer the camera than minDist (1.0 by default) are ignored.
                        If dist < minDist Then Continue For
                        end_ = camCur.Position + (target * dist)
                        ' dist is reused here: it now holds how far the ped's position lies from
                        ' the ray point, not the distance to the camera.
                        dist = end_.DistanceTo(p.Position)
                        If dist < diameter Then
                            If Not bCloser Then
                                pCur = p
                                Exit For
                            Else
                                If dist < minDistance Then
                                    minDistance = dist
                                    pCur = p
                                End If
                            End If
                        End If
                    End If
                Catch : End Try
            Next
        End If
        Return pCur
    End Function


    ''' <summary>
    ''' Uses the same ray test as getTargetedPed, but it takes the vehicle's position for both the
    ''' camera distance and the miss distance and has no health filter. Example: a vehicle 30 units
    ''' away whose position is 4 units from the point 30 units along the ray qualifies only when
    ''' diameter exceeds 4.
    ''' </summary>
    Public Shared Function getTargetedVehicle(ByVal vehList As List(Of Vehicle), ByVal diameter As Double, ByVal bCloser As Boolean, ByVal xRotOffset As Double, Optional ByVal minDist As Double = 1.0) As Object
        Dim vCur As Vehicle = Nothing
        Dim minDistance As Double = 1000.0
        Dim camCur As Camera = GTA.Game.CurrentCamera
        Dim target As Vector3 = GTA.Game.CurrentCamera.Rotation
        target.X += xRotOffset
        target = GTA.Helper.RotationToDirection(target)
        Dim end_ As Vector3
        Dim devePos As Vector3
        Dim dist As Double
        If vehList Is Nothing Then
            Return Nothing
        Else
            For Each v As Vehicle In vehList
                Try
                    If Not v Is Nothing Then
                        devePos = v.Position
                        dist = devePos.DistanceTo(camCur.Position)
                        If dist < minDist Then Continue For
                        end_ = camCur.Position + (target * dist)
                        dist = end_.DistanceTo(v.Position)
                        If dist < diameter Then
                            If Not bCloser Then
                                vCur = v
                                Exit For
                            Else
                                If dist < minDistance Then
                                    minDistance = dist
                                    vCur = v
                                End If
                            End If
                        End If
                    End If
                Catch : End Try
            Next
        End If
        Return vCur
    End Function


    ''' <summary>
    ''' Gets the model of the ped's current weapon type from the native through an out pointer. It
    ''' then returns the first weaponsConfig entry with a matching model hash, or Nothing. Until
    ''' LoadWeaponCfg has filled weaponsConfig, every call returns Nothing.
    ''' </summary>
    Public Function getPedWeaponConfig(ByVal p As Ped) As TWeaponsCfg
        Dim retType As New Pointer(GetType(GTA.Model))
        GTA.Native.Function.Call("GET_WEAPONTYPE_MODEL", p.Weapons.CurrentType, retType)
        Dim retModel As Model
        retModel = retType.Value
        For Each w As TWeaponsCfg In weaponsConfig
            If w.mModel.Hash = retModel.Hash Then
                Return w
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' When no objectList is given, it collects every world object of the configured weapon model.
    ''' It returns the first object the native reports as attached to p. The result is Nothing when
    ''' the weapon has no config entry or no listed object is attached.
    ''' </summary>
    Public Function getPedWeaponObject(ByVal p As Ped, Optional ByVal objectList() As GTA.Object = Nothing) As GTA.Object
        If objectList Is Nothing Then
            Dim cfg As TWeaponsCfg = getPedWeaponConfig(p)
            If Not cfg Is Nothing Then objectList = World.GetAllObjects(cfg.mModel)
        End If
        If Not objectList Is Nothing Then
            For Each o As GTA.Object In objectList
                Try
                    ' Exceptions from stale object handles are swallowed per object so the search
                    ' goes on.
                    If Not o Is Nothing AndAlso GTA.Native.Function.Call(Of Ped)("GET_PED_OBJECT_IS_ATTACHED_TO", o) = p Then
                        Return o
                    End If
                Catch : End Try
            Next
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Does nothing once weaponsConfig holds entries. It reads the base weapon file, or falls back
    ''' to a copy written from the embedded WeaponInfo resource, then also reads the two episode
    ''' weapon files when present, appending to the same list.
    ''' </summary>
    Public Sub LoadWeaponCfg()
        If weaponsConfig.Count = 0 Then
            Dim sFile As String = ".\common\data\weaponinfo.xml"
            If Not IO.File.Exists(sFile) Then
                sFile = ".\scripts\tmpweaponinfo.xml"
                Try
                    If Not IO.File.Exists(sFile) Then
                        ' The fallback file is written once and reused afterwards. A write failure
                        ' is reported and the method returns with weaponsConfig still empty, so a
                        ' later call tries again.
                        Dim f As New System.IO.StreamWriter(sFile)
                        f.Write(My.Resources.WeaponInfo)
                        f.Close()
                        f.Dispose()
                    End If
                Catch ex As Exception
                    debugMsg("Error creating auxiliar weaponInfo file: " & ex.Message, 5000, True, True, "")
                    Return
                End Try
            End If
            readXML(sFile)
            ' These entries come after the base ones. getPedWeaponConfig returns the first hash
            ' match, so a model listed in several files resolves to the earliest loaded entry.
            If System.IO.File.Exists(".\tbogt\common\data\weaponinfo.xml") Then readXML(".\tbogt\common\data\weaponinfo.xml")
            If System.IO.File.Exists(".\tlad\common\data\weaponinfo.xml") Then readXML(".\tlad\common\data\weaponinfo.xml")
        End If
    End Sub


    ''' <summary>
    ''' Streams the file and collects attributes from the data, assets, anim, muzzle and shell
    ''' elements into locals. At each weapon end tag, it builds a TWeaponsCfg when a model and a
    ''' non-negative time between shots were found, adds it if bOk is set, and then resets the
    ''' locals. A reading error is reported, and entries added before it stay in weaponsConfig.
    ''' </summary>
    Private Sub readXML(ByVal sFile As String)
        Dim tmpCfg As TWeaponsCfg = Nothing
        Dim timeBetweenShots As Double = -1.0
        Dim modelFile As String = ""
        Dim animGroup As String = ""
        Dim ptfxMuzzle As String = ""
        Dim ptfxShell As String = ""
        Dim weaponName As String = ""
        Try
            Using xr As New XmlTextReader(sFile)
            ' With no resolver, external resources referenced by the document are not fetched.
            xr.XmlResolver = Nothing
            While xr.Read()
                ' A failure on one node is swallowed so the rest of the file is still read.
                Try
                    If xr.NodeType = XmlNodeType.Element Then
                        If xr.Name = "weapon" Then
                            If xr.MoveToAttribute("type") Then
                                weaponName = xr.Value
                            End If
                        ElseIf xr.Name = "data" Then
                            If xr.MoveToAttribute("timebetweenshots") Then
                                ' TryParse follows the current culture's number format. An
                                ' unparsable value resets the time to -1 and moves to the next
                                ' node, so the weapon is dropped unless a later data node supplies
                                ' a valid time.
                                If Not Double.TryParse(xr.Value, timeBetweenShots) Then
                                    timeBetweenShots = -1.0
                                    Continue While
                                End If
                                xr.MoveToFirstAttribute()
                            ElseIf xr.MoveToAttribute("slot") Then
                                ' This branch runs only when timebetweenshots is absent. Thrown
                                ' weapons get a fixed 1000, so they pass the non-negative check
                                ' and are stored.
                                If xr.Value.ToUpper = "THROWN" Then
                                    timeBetweenShots = 1000
                                    xr.MoveToFirstAttribute()
                                End If
                            End If
                        ElseIf xr.Name = "assets" Then
                            If xr.MoveToAttribute("model") Then
                                modelFile = xr.Value
                            End If
                        ElseIf xr.Name = "anim" Then
                            If xr.MoveToAttribute("group") Then
                                animGroup = xr.Value
                            End If
                        ElseIf xr.Name = "muzzle" Then
                            If xr.MoveToAttribute("fx") Then
                                ptfxMuzzle = xr.Value
                            End If
                        ElseIf xr.Name = "shell" Then
                            If xr.MoveToAttribute("fx") Then
                                ptfxShell = xr.Value
                            End If
                        End If
                    End If
                    ' The end tag is matched case-insensitively, while the start tags above must
                    ' match the exact lowercase names.
                    If xr.NodeType = XmlNodeType.EndElement AndAlso xr.Name.ToLower = "weapon" Then
                        ' Example: a weapon with a model and timebetweenshots 150 is stored. One
                        ' missing either value is dropped, but its values are still cleared below.
                        If modelFile <> "" AndAlso timeBetweenShots >= 0 Then
                            tmpCfg = New TWeaponsCfg(modelFile, timeBetweenShots, animGroup)
                            tmpCfg.PTFXMuzzle = ptfxMuzzle
                            tmpCfg.PTFXShell = ptfxShell
                            tmpCfg.name = weaponName
                            If tmpCfg.bOk Then weaponsConfig.Add(tmpCfg)
                        End If
                        ' Resetting here stops a value from one weapon from carrying over to the
                        ' next weapon that lacks it.
                        modelFile = ""
                        timeBetweenShots = -1.0
                        animGroup = ""
                        ptfxMuzzle = ""
                        ptfxShell = ""
                        weaponName = ""
                    End If
                Catch : End Try
            End While
            End Using
        Catch ex As Exception
            debugMsg("Error while reading weapon info: " & ex.Message, 5000, True, True, "")
        End Try
    End Sub


    ''' <summary>
    ''' Returns identifier of drawable variation for given component.
    ''' </summary>
    Public Shared Function getCharDrawableVariation(ByVal p As Ped, ByVal component As Integer) As Integer
        Return GTA.Native.Function.Call(Of Integer)("GET_CHAR_DRAWABLE_VARIATION", p, component)
    End Function


    ''' <summary>
    ''' Returns the current texture variation for specified component and its
    ''' current drawable variation.
    ''' </summary>
    Public Shared Function getCharTextureVar(ByVal p As Ped, ByVal component As Integer) As Integer
        Return GTA.Native.Function.Call(Of Integer)("GET_CHAR_TEXTURE_VARIATION", p, component)
    End Function


    ''' <summary>
    ''' Returns the maximum number of texture variations <br/>
    ''' for a given drawable variation and component. <br/>
    ''' Note: return value starts from 0. <br/>
    ''' </summary>
    ''' <param name="compVar">If -1, variation for given component is taken</param>
    Public Shared Function getCharMaxTetureVar(ByVal p As Ped, ByVal component As Integer, Optional ByVal compVar As Integer = -1) As Integer
        Dim compVarValue As Integer
        ' -1 selects the ped's current drawable for the component, at the cost of one extra native
        ' call.
        If compVar = -1 Then
            compVarValue = getCharDrawableVariation(p, component)
        Else
            compVarValue = compVar
        End If
        ' The native returns a count, so subtracting 1 gives the highest index. Example: 3
        ' textures give 2, while a count of 0 also yields 0 after the clamp.
        Dim texVarMax As Integer = GTA.Native.Function.Call(Of Integer)("GET_NUMBER_OF_CHAR_TEXTURE_VARIATIONS", p, component, compVarValue) - 1
        If texVarMax < 0 Then texVarMax = 0
        Return texVarMax
    End Function


    ''' <summary>
    ''' Returns the maximum number of drawable variations for a given component 
    ''' </summary>
    ''' <remarks>Note: return value starts from 0</remarks>
    Public Shared Function getCharMaxDrawableVar(ByVal p As Ped, ByVal component As Integer) As Integer
        ' Example: 4 drawables give 3, and 0 drawables also give 0, so one variation and none look
        ' the same.
        Dim compVarMax As Integer = GTA.Native.Function.Call(Of Integer)("GET_NUMBER_OF_CHAR_DRAWABLE_VARIATIONS", p, component) - 1
        If compVarMax < 0 Then compVarMax = 0
        Return compVarMax
    End Function


    ''' <summary>
    ''' Reads the prop index through an out pointer and returns 0 in place of any negative value, so
    ''' callers cannot tell a negative result from prop 0.
    ''' </summary>
    Public Shared Function getCharPropIndex(ByVal p As Ped, ByVal component As Integer) As Integer
        Dim outRef As New Pointer(GetType(Integer))
        GTA.Native.Function.Call("GET_CHAR_PROP_INDEX", p, component, outRef)
        If outRef.Value < 0 Then outRef.SetValue(0)
        Return outRef.Value
    End Function


    Public Shared Function setCharPropIndex(ByVal p As Ped, ByVal component As Integer, ByVal index As Integer)
        GTA.Native.Function.Call("SET_CHAR_PROP_INDEX", p, component, index)
    End Function


    ''' <summary>
    ''' Sets drawable and texture variations for speficied body component of given ped
    ''' </summary>
    ''' <remarks>Returns true it drawable variation was successfuly setted</remarks>
    Public Shared Function setCharDrawableVar(ByVal p As Ped, ByVal component As Integer, ByVal compVar As Integer, ByVal texVar As Integer) As Boolean
        ' The drawable is read before the change so the result can report whether it moved.
        Dim prevCompVar As Integer = getCharDrawableVariation(p, component)
        ' The texture limit comes from the new drawable; a texVar above it is replaced by 0.
        Dim maxTexVar As Integer = getCharMaxTetureVar(p, component, compVar)
        If texVar > maxTexVar Then texVar = 0
        GTA.Native.Function.Call("SET_CHAR_COMPONENT_VARIATION", p, component, compVar, texVar)
        ' False whenever compVar equals the previous drawable, even if only the texture changed,
        ' and also when the native left the drawable unchanged.
        Return prevCompVar <> getCharDrawableVariation(p, component)
    End Function


    ''' <summary>
    ''' Polls the native only when more than 5000 have passed since the last detected arrest. It
    ''' returns True when the reported time since the last arrest lies strictly between 1000 and
    ''' 3000, and then restarts that window from Now. Example: a reading of 2000 returns True, and
    ''' polls in the following 5000 return False without calling the native.
    ''' </summary>
    Public Function playerWasArrested() As Boolean
        Dim ret As Boolean = False
        Dim diff As TimeSpan = Now.Subtract(Me.timerSinceLastPlayerArrest)
        Dim timeSpan As Integer
        If diff.TotalMilliseconds > 5000 Then
            timeSpan = GTA.Native.Function.Call(Of Integer)("GET_TIME_SINCE_LAST_ARREST")
            If timeSpan < 3000 AndAlso timeSpan > 1000 Then 'I don't wanna get excited with garbage values => paranoic thing
                Me.timerSinceLastPlayerArrest = Now
                ret = True
            End If
        End If
        Return ret
    End Function


    ''' <summary>
    ''' Returns True only when health goes from negative on the previous call to non-negative now.
    ''' The stored health is replaced on every call, so the change is reported on one call only.
    ''' </summary>
    Public Function playerRespawned() As Boolean
        Dim cHealth As Integer = Game.LocalPlayer.Character.Health
        Dim ret As Boolean = False
        If Me.playerPreviousHealth < 0 AndAlso cHealth >= 0 Then 'It has magically resurrected / respawned
            ret = True
        End If
        Me.playerPreviousHealth = cHealth
        Return ret
    End Function


    ''' <summary>
    ''' Values go to DRAW_RECT unchanged, in the same 0-to-1 screen units that drawRectX produces by
    ''' dividing pixels by the resolution.
    ''' </summary>
    Public Shared Sub drawRect(ByVal xPercent As Double, ByVal yPercent As Double, ByVal wPercent As Double, ByVal hPercent As Double, ByVal col As Color)
        GTA.Native.Function.Call("DRAW_RECT", xPercent, yPercent, wPercent, hPercent, col.R, col.G, col.B, col.A)
    End Sub


    Public Shared Sub drawRectX(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, ByVal col As Drawing.Color)
        ' Example: at 1280 by 720, x 640 and w 128 become 0.5 and 0.1.
        GTA.Native.Function.Call("DRAW_RECT", x / Game.Resolution.Width, y / Game.Resolution.Height, w / Game.Resolution.Width, h / Game.Resolution.Height, col.R, col.G, col.B, col.A)
    End Sub


    ''' <summary>
    ''' Scales text by the font's Height relative to 20, so a 40-high font doubles the base 0.19 by
    ''' 0.3 scale and no font keeps the base. The style calls come first so they apply to the
    ''' display call that follows.
    ''' </summary>
    Public Shared Sub drawText(ByVal sText As String, ByVal x As Double, ByVal y As Short, ByVal col As Color, Optional ByVal pFont As GTA.Font = Nothing)
        Dim scale As Double = 1
        If Not pFont Is Nothing Then
            scale = pFont.Height / 20
        End If
        GTA.Native.Function.Call("SET_TEXT_SCALE", 0.19 * scale, 0.3 * scale)
        GTA.Native.Function.Call("SET_TEXT_DROPSHADOW", False)
        GTA.Native.Function.Call("SET_TEXT_COLOUR", col.R, col.G, col.B, col.A)
        GTA.Native.Function.Call("DISPLAY_TEXT_WITH_LITERAL_STRING", x / Game.Resolution.Width, y / Game.Resolution.Height, "STRING", sText)
    End Sub


    ''' <summary>
    ''' At most once a second, it rebuilds tmpCarsToProtect and tmpPedsToProtect from vehicles and
    ''' peds within round * 3 of pos, leaving out the player's character; round 10 scans a radius of
    ''' 30. On every call it flags each cached entity not yet mission-required and records it for
    ''' release. Entities that were already mission-required are not recorded, so the release leaves
    ''' them flagged.
    ''' </summary>
    Public Shared Sub protectEntities(ByVal pos As Vector3, ByVal round As Double)
        Dim ts As TimeSpan
        ts = Now.Subtract(timeReloadProtectedVehicles)
        If ts.TotalMilliseconds > 1000 Then
            timeReloadProtectedVehicles = Now
            tmpCarsToProtect.Clear()
            tmpPedsToProtect.Clear()
            For Each v As Vehicle In World.GetVehicles(pos, round * 3)
                Try
                    If Not v Is Nothing Then tmpCarsToProtect.Add(v)
                Catch : End Try
            Next
            For Each p As Ped In World.GetPeds(pos, round * 3)
                Try
                    If Not p Is Nothing AndAlso p <> Game.LocalPlayer.Character Then tmpPedsToProtect.Add(p)
                Catch : End Try
            Next
        End If

        ' Runs on every call, not only on a rebuild, so a cached entity released by the other
        ' overload is flagged again until the cache is rebuilt.
        For Each v As Vehicle In tmpCarsToProtect
            Try
                If Not v Is Nothing AndAlso Not v.isRequiredForMission Then
                    v.isRequiredForMission = True
                    tmpProtectCarList.Add(v)
                End If
            Catch : End Try
        Next

        For Each p As Ped In tmpPedsToProtect
            Try
                If Not p Is Nothing AndAlso Not p.isRequiredForMission Then
                    p.isRequiredForMission = True
                    tmpProtectPedList.Add(p)
                End If
            Catch : End Try
        Next
    End Sub


    ''' <summary>
    ''' Clears the mission flag on every recorded vehicle and ped. The outer Try blocks make sure
    ''' both record lists are emptied even if a loop is interrupted, so each entity is released at
    ''' most once.
    ''' </summary>
    Public Shared Sub protectEntities()
        Try
            For Each v As Vehicle In tmpProtectCarList
                Try
                    If Not v Is Nothing Then v.isRequiredForMission = False
                Catch : End Try
            Next
        Catch : End Try
        tmpProtectCarList.Clear()
        Try
            For Each p As Ped In tmpProtectPedList
                Try
                    If Not p Is Nothing Then p.isRequiredForMission = False
                Catch : End Try
            Next
        Catch : End Try
        tmpProtectPedList.Clear()
    End Sub


    ''' <summary>
    ''' Joins the decimal text of five integer statistics end to end, parses the result and also
    ''' stores it in savegameID. Example: stats 12, 3, 0, 7 and 450 give 12307450. Any failure
    ''' returns 0 and leaves savegameID unchanged.
    ''' </summary>
    Public Shared Function getSaveGameID() As Double
        Try
            Dim basicStat As Integer = Game.GetIntegerStatistic(CType(481, GTA.IntegerStatistic))
            Dim helpStat As Integer = Game.GetIntegerStatistic(CType(80, GTA.IntegerStatistic))
            Dim GSuccess As Integer = GTA.Native.Function.Call(Of Integer)("get_int_stat", 257)
            Dim chance As Integer = GTA.Native.Function.Call(Of Integer)("get_int_stat", 261)
            Dim distance As Integer = GTA.Native.Function.Call(Of Integer)("get_int_stat", 44)
            savegameID = CDbl(basicStat & helpStat & GSuccess & chance & distance)
            Return savegameID
        Catch : End Try
        Return 0
    End Function


    Public Shared Function isVehExtraON(ByVal v As Vehicle, ByVal extraID As Short) As Boolean
        Return GTA.Native.Function.Call(Of Boolean)("IS_VEHICLE_EXTRA_TURNED_ON", v, extraID)
    End Function

End Class
