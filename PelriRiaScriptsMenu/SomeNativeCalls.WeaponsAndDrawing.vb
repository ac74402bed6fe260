' Helpers for weapon data, ped clothing variations, on-screen drawing, entity protection and a few
' game-state checks, mostly thin wrappers around native calls. LoadWeaponCfg fills the shared
' weaponsConfig list by passing one or more weaponinfo XML files to readXML, which turns each
' weapon element into a TWeaponsCfg entry. The ped variation setter reads the current drawable and
' the valid texture range before changing anything. The two protectEntities overloads work as a
' pair: the one with a position flags nearby vehicles and peds as required for mission and records
' them, and the parameterless one releases the recorded entities and empties the records.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Drawing
Imports System.Drawing.Imaging
Imports GTA
Imports GTA.Native
Imports System.Reflection
Imports System.Text
Imports System.Xml

Partial Public Class SomeNativeCalls

  ''' <summary>
  ''' Returns the first object in objectList whose attached-to ped equals p. A missing list, null
  ''' entries and objects whose native query throws are skipped, and Nothing is returned if none
  ''' match.
  ''' </summary>
  Public Function getPedWeaponObject(ByVal p As Ped, Optional objectList() As GTA.Object = Nothing) As GTA.Object
    If Not objectList Is Nothing Then
      For Each o As GTA.Object In objectList
        Try
          If Not o Is Nothing Then
            If Native.Function.Call(Of Ped)("GET_PED_OBJECT_IS_ATTACHED_TO", o) = p Then
              Return o
            End If
          End If
        Catch
        End Try
      Next
    End If
    Return Nothing
  End Function

  Public Sub LoadWeaponCfg()
    ' Runs only while weaponsConfig is empty, so later calls do nothing once something has loaded.
    ' If no file yields a valid entry, the list stays empty and the next call reads the files
    ' again.
    If weaponsConfig.Count = 0 Then
      'load file here
      Dim strFile As String = ".\common\data\weaponinfo.xml"
      If Not System.IO.File.Exists(strFile) Then
        'store XML to disk if doesnt exists
        strFile = ".\scripts\tmpweaponinfo.xml"
        Try
          If Not System.IO.File.Exists(strFile) Then
            Dim tmpWriter As IO.StreamWriter = New IO.StreamWriter(strFile)
            tmpWriter.Write(My.Resources.WeaponInfo)
            tmpWriter.Close()
            tmpWriter.Dispose()
          End If
        Catch exx As Exception
          Call debugMsg("Error creating auxiliar weaponInfo file: " + exx.Message, 5000, True, True, "")
          Exit Sub
        End Try
      End If
      ' The base file is read first, then any weaponinfo.xml under the tbogt and tlad folders.
      ' Their entries are appended, so the same model can appear more than once in weaponsConfig.
      readXML(strFile)

      'addon weapons??? (TLA)
      If IO.File.Exists(".\tbogt\common\data\weaponinfo.xml") Then readXML(".\tbogt\common\data\weaponinfo.xml")
      If IO.File.Exists(".\tlad\common\data\weaponinfo.xml") Then readXML(".\tlad\common\data\weaponinfo.xml")
    End If
  End Sub


  ''' <summary>
  ''' Streams the XML, collecting attributes from the child elements of each weapon element in
  ''' locals, and builds one TWeaponsCfg when the closing weapon tag is reached. An entry is kept
  ''' only if it had an assets model, a non-negative time between shots, and TWeaponsCfg reports
  ''' bOk.
  ''' </summary>
  Private Sub readXML(ByVal sFile As String)
    Dim w As XmlTextReader
    Dim tmpW As TWeaponsCfg = Nothing
    ' -1 means no usable fire rate has been seen yet. The end-of-weapon check rejects the entry
    ' while it stays negative.
    Dim dTimeBetweenShots As Double = -1
    Dim sModelName As String = ""
    Dim sGroup As String = ""
    Dim sFxMuzzle As String = ""
    Dim sFxShell As String = ""
    Dim sName As String = ""
    Try
      w = New XmlTextReader(sFile)
      Do While w.Read()
        ' Errors on a single node are swallowed, so one malformed entry does not stop the rest of
        ' the file from loading.
        Try
          If w.NodeType = XmlNodeType.Element Then
            If w.Name = "weapon" Then
              If w.MoveToAttribute("type") Then sName = w.Value
            ElseIf w.Name = "data" Then
              ' A parseable timebetweenshots attribute is used as given. A data element without
              ' that attribute but with slot THROWN gets a fixed 1000 ms. An unparseable value
              ' leaves -1, so the weapon is dropped.
              If w.MoveToAttribute("timebetweenshots") Then
                If Not Double.TryParse(w.Value, dTimeBetweenShots) Then
                  dTimeBetweenShots = -1
                  Continue Do
                End If
                w.MoveToFirstAttribute()
              ElseIf w.MoveToAttribute("slot") Then
                If w.Value.ToUpper = "THROWN" Then
                  dTimeBetweenShots = 1000 '1sec
                  w.MoveToFirstAttribute()
                End If
              End If
            ElseIf w.Name = "assets" Then
              If w.MoveToAttribute("model") Then sModelName = w.Value
            ElseIf w.Name = "anim" Then
              If w.MoveToAttribute("group") Then sGroup = w.Value
            ElseIf w.Name = "muzzle" Then
              If w.MoveToAttribute("fx") Then sFxMuzzle = w.Value
            ElseIf w.Name = "shell" Then
              If w.MoveToAttribute("fx") Then sFxShell = w.Value
            End If
          End If

          ' The closing tag is matched case-insensitively, unlike the opening element names above.
          If w.NodeType = XmlNodeType.EndElement AndAlso w.Name.ToLower = "weapon" Then
            If sModelName <> "" AndAlso dTimeBetweenShots >= 0 Then
              tmpW = New TWeaponsCfg(sModelName, dTimeBetweenShots, sGroup)
              tmpW.PTFXMuzzle = sFxMuzzle
              tmpW.PTFXShell = sFxShell
              tmpW.name = sName
              If tmpW.bOk Then weaponsConfig.Add(tmpW)
            Else
              '--->missing info for weapon entry sModelName
            End If
            ' Every accumulator is reset after each weapon, kept or not, so values cannot leak
            ' into the next entry.
            sModelName = ""
            dTimeBetweenShots = -1
            sGroup = ""
            sFxMuzzle = ""
            sFxShell = ""
            sName = ""
          End If
        Catch ex As Exception
        End Try
      Loop
    Catch ex As Exception
      ' A failure to open or read the file is shown on screen. Entries added before the failure
      ' stay in weaponsConfig.
      Call debugMsg("Error while reading weapon info: " + ex.Message, 5000, True, True, "")
    Finally
      If w IsNot Nothing Then w.Close()
    End Try
  End Sub

  Public Shared Function getCharDrawableVariation(ByVal p As Ped, ByVal component As Integer) As Integer
    Return Native.Function.Call(Of Integer)("GET_CHAR_DRAWABLE_VARIATION", p, component)
  End Function

  Public Shared Function getCharTextureVar(ByVal p As Ped, ByVal component As Integer) As Integer
    Return Native.Function.Call(Of Integer)("GET_CHAR_TEXTURE_VARIATION", p, component)
  End Function

  ''' <summary>
  ''' Returns the highest valid texture index for a drawable: the count minus one, floored at 0.
  ''' With compVar left at -1, the ped's current drawable is used. For example, 3 texture variations
  ''' give 2, and none gives 0.
  ''' </summary>
  Public Shared Function getCharMaxTetureVar(ByVal p As Ped, ByVal component As Integer, Optional ByVal compVar As Integer = -1) As Integer
    Dim d As Integer
    If compVar = -1 Then
      d = getCharDrawableVariation(p, component)
    Else
      d = compVar
    End If
    Dim r As Integer = Native.Function.Call(Of Integer)("GET_NUMBER_OF_CHAR_TEXTURE_VARIATIONS", p, component, d) - 1
    If r < 0 Then r = 0
    Return r
  End Function

  ''' <summary>
  ''' Highest drawable index for the component, so 4 variations give 3. A count of 0 is also clamped
  ''' to 0, which means callers cannot tell one variation from none.
  ''' </summary>
  Public Shared Function getCharMaxDrawableVar(ByVal p As Ped, ByVal component As Integer) As Integer
    Dim r As Integer = Native.Function.Call(Of Integer)("GET_NUMBER_OF_CHAR_DRAWABLE_VARIATIONS", p, component) - 1
    If r < 0 Then r = 0
    Return r
  End Function

  ''' <summary>
  ''' Reads the prop index through an out pointer and reports negative results as 0.
  ''' </summary>
  Public Shared Function getCharPropIndex(ByVal p As Ped, ByVal component As Integer) As Integer
    Dim ptr As New Native.Pointer(GetType(Integer))
    Native.Function.Call("GET_CHAR_PROP_INDEX", p, component, ptr)
    If ptr.Value < 0 Then
      ptr.SetValue(0)
    End If
    Return CInt(ptr.Value)
  End Function

  Public Shared Function setCharPropIndex(ByVal p As Ped, ByVal component As Integer, ByVal index As Integer)
    Native.Function.Call("SET_CHAR_PROP_INDEX", p, component, index)
  End Function

  ''' <summary>
  ''' Applies drawable compVar with texture texVar. Returns True only if the drawable read after the
  ''' native call differs from the one read before. For example, current drawable 2 and compVar 2
  ''' return False even if the texture changed.
  ''' </summary>
  Public Shared Function setCharDrawableVar(ByVal p As Ped, ByVal component As Integer, ByVal compVar As Integer, ByVal texVar As Integer) As Boolean
    Dim changedFlag As Integer = getCharDrawableVariation(p, component)

    ' The texture range comes from the new drawable; an out-of-range texture falls back to 0.
    Dim uVar As Integer = getCharMaxTetureVar(p, component, compVar)
    If texVar <= uVar Then
      uVar = texVar
    Else
      uVar = 0
    End If
    Native.Function.Call("SET_CHAR_COMPONENT_VARIATION", p, component, compVar, uVar)
    Return changedFlag <> getCharDrawableVariation(p, component)
  End Function

  ''' <summary>
  ''' Returns True at most once per arrest. The native timer must be between 1 and 3 seconds, and a
  ''' hit stamps timerSinceLastPlayerArrest, so calls within the next 5 seconds return False while
  ''' the timer is still in range.
  ''' </summary>
  Public Function playerWasArrested() As Boolean
    Dim r As Boolean = False
    If Now.Subtract(timerSinceLastPlayerArrest).TotalMilliseconds > 5000 Then
      Dim iTime As Integer = Native.Function.Call(Of Integer)("GET_TIME_SINCE_LAST_ARREST")
      If iTime < 3000 AndAlso iTime > 1000 Then
        timerSinceLastPlayerArrest = Now
        r = True
      End If
    End If
    Return r
  End Function

  ''' <summary>
  ''' Edge detector meant to be called repeatedly. It is True only on the call where health moves
  ''' from negative at the previous call to zero or more now, with playerPreviousHealth holding the
  ''' last value.
  ''' </summary>
  Public Function playerRespawned() As Boolean
    Dim r As Boolean = False
    Dim currentHealth As Integer = Game.LocalPlayer.Character.Health
    If playerPreviousHealth < 0 AndAlso currentHealth >= 0 Then
      r = True
    End If
    playerPreviousHealth = currentHealth
    Return r
  End Function

  Public Shared Sub drawRect(ByVal xPercent As Double, ByVal yPercent As Double, ByVal wPercent As Double, ByVal hPercent As Double, ByVal col As System.Drawing.Color)
    Native.Function.Call("DRAW_RECT", xPercent, yPercent, wPercent, hPercent, col.R, col.G, col.B, col.A)
  End Sub

  ''' <summary>
  ''' Pixel version of drawRect: each value is divided by the game resolution, so x 640 on a
  ''' 1280-wide screen becomes 0.5.
  ''' </summary>
  Public Shared Sub drawRectX(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, ByVal col As System.Drawing.Color)

    Native.Function.Call("DRAW_RECT", x / Game.Resolution.Width, y / Game.Resolution.Height, w / Game.Resolution.Width, h / Game.Resolution.Height, col.R, col.G, col.B, col.A)
  End Sub

  ''' <summary>
  ''' Text scale follows the font's height relative to 20. A font of height 30 gives zoom 1.5 and a
  ''' scale of 0.285 by 0.45. The x and y values are pixels converted to screen fractions.
  ''' </summary>
  Public Shared Sub drawText(ByVal sText As String, ByVal x As Double, ByVal y As Short, ByVal col As System.Drawing.Color, Optional ByVal pFont As GTA.Font = Nothing)
    Dim zoom As Double = 1
    If Not pFont Is Nothing Then zoom = pFont.Height / 20.0F
    Native.Function.Call("SET_TEXT_SCALE", 0.19 * zoom, 0.3 * zoom)
    Native.Function.Call("SET_TEXT_DROPSHADOW", False)
    Native.Function.Call("SET_TEXT_COLOUR", col.R, col.G, col.B, col.A)
    Native.Function.Call("DISPLAY_TEXT_WITH_LITERAL_STRING", x / Game.Resolution.Width, CDbl(y / Game.Resolution.Height), "STRING", sText)
  End Sub

  ''' <summary>
  ''' At most once per second, the candidate lists are rebuilt from vehicles and peds within three
  ''' times round of pos, leaving out the player's character. On every call, each candidate not yet
  ''' required for mission is flagged and recorded. Entities already flagged elsewhere are never
  ''' recorded, so the parameterless overload leaves them alone.
  ''' </summary>
  Public Shared Sub protectEntities(ByVal pos As Vector3, ByVal round As Double)
    If Now.Subtract(timeReloadProtectedVehicles).TotalMilliseconds > 1000 Then
      timeReloadProtectedVehicles = Now
      tmpCarsToProtect.Clear()
      tmpPedsToProtect.Clear()
      For Each c As Vehicle In World.GetVehicles(pos, round * 3)
        Try
          If Not c Is Nothing Then tmpCarsToProtect.Add(c)
        Catch
        End Try
      Next
      For Each c As Ped In World.GetPeds(pos, round * 3)
        Try
          If Not c Is Nothing AndAlso c <> Game.LocalPlayer.Character Then tmpPedsToProtect.Add(c)
        Catch
        End Try
      Next
    End If
    For Each v As Vehicle In tmpCarsToProtect
      Try
        If Not v Is Nothing AndAlso Not v.isRequiredForMission Then
          v.isRequiredForMission = True
          tmpProtectCarList.Add(v)
        End If
      Catch
      End Try
    Next
    For Each p As Ped In tmpPedsToProtect
      Try
        If Not p Is Nothing AndAlso Not p.isRequiredForMission Then
          p.isRequiredForMission = True
          tmpProtectPedList.Add(p)
        End If
      Catch
      End Try
    Next
  End Sub

  ''' <summary>
  ''' Clears the flag on each entity recorded by the overload above, then empties both lists.
  ''' Exceptions are ignored per item so one bad entity does not stop the rest.
  ''' </summary>
  Public Shared Sub protectEntities()
    Try
      For Each v As Vehicle In tmpProtectCarList
        Try
          If Not v Is Nothing Then v.isRequiredForMission = False
        Catch
        End Try
      Next
    Catch
    End Try
    tmpProtectCarList.Clear()
    Try
      For Each p As Ped In tmpProtectPedList
        Try
          If Not p Is Nothing Then p.isRequiredForMission = False
        Catch
        End Try
      Next
    Catch
    End Try
    tmpProtectPedList.Clear()
  End Sub

  ''' <summary>
  ''' Builds an identifier by concatenating the decimal text of five statistics and parsing it as
  ''' Double. For example, values 1, 23, 0, 4 and 5 give 123045. The result is also stored in
  ''' savegameID, while any error returns 0 and leaves savegameID unchanged.
  ''' </summary>
  Public Shared Function getSaveGameID() As Double
    Try
      Dim v As Integer = Game.GetIntegerStatistic(CType(481, IntegerStatistic))
      Dim w As Integer = Game.GetIntegerStatistic(CType(80, IntegerStatistic))
      Dim x As Integer = Native.Function.Call(Of Integer)("get_int_stat", 257)
      Dim y As Integer = Native.Function.Call(Of Integer)("get_int_stat", 261)
      Dim z As Integer = Native.Function.Call(Of Integer)("get_int_stat", 44)
      savegameID = CDbl(v & w & x & y & z)
      Return savegameID
    Catch
    End Try
    Return 0 'else default
  End Function

  Public Shared Function isVehExtraON(ByVal v As Vehicle, ByVal extraID As Short) As Boolean
    Return Native.Function.Call(Of Boolean)("IS_VEHICLE_EXTRA_TURNED_ON", v, extraID)
  End Function

  ''' <summary>
  ''' Changes the extra only if its current state differs from the requested one, where bOFF True
  ''' means off. IDs of 0 or below are ignored.
  ''' </summary>
  Public Shared Sub safeToggleExtraOff(ByVal v As Vehicle, ByVal extraID As Short, ByVal bOFF As Boolean)
    If extraID <= 0 Then Exit Sub
    Dim bState As Boolean = isVehExtraON(v, extraID)
    If bOFF AndAlso Not bState Then Exit Sub
    If Not bOFF AndAlso bState Then Exit Sub

    ' The burst state of tyres 0, 1, 4 and 5 and the three health values are captured before the
    ' toggle and written back after it, so the vehicle keeps the same damage as before.
    Dim bFT, bFR, bRT, bRR As Boolean
    bFT = Native.Function.Call(Of Boolean)("IS_CAR_TYRE_BURST", v, 0)
    bFR = Native.Function.Call(Of Boolean)("IS_CAR_TYRE_BURST", v, 1)
    bRT = Native.Function.Call(Of Boolean)("IS_CAR_TYRE_BURST", v, 4)
    bRR = Native.Function.Call(Of Boolean)("IS_CAR_TYRE_BURST", v, 5)

    Dim iHealth As Double = v.Health
    Dim sngEngHealth As Double = v.EngineHealth
    Dim sngTankHealth As Double = v.PetrolTankHealth

    Native.Function.Call("TURN_OFF_VEHICLE_EXTRA", v, extraID, bOFF)

    v.Health = CInt(iHealth)
    v.EngineHealth = CSng(sngEngHealth)
    v.PetrolTankHealth = CSng(sngTankHealth)
    If bFT Then Native.Function.Call("BURST_CAR_TYRE", v, 0)
    If bFR Then Native.Function.Call("BURST_CAR_TYRE", v, 1)
    If bRT Then Native.Function.Call("BURST_CAR_TYRE", v, 4)
    If bRR Then Native.Function.Call("BURST_CAR_TYRE", v, 5)
  End Sub

  ''' <summary>
  ''' Returns the follow-vehicle camera submode, but reports 5 whenever a cinematic camera exists,
  ''' so callers see one value for both. Returns -1 if a native call throws.
  ''' </summary>
  Public Shared Function getCamSubMode() As Short
    Try
      Dim p As New Native.Pointer(GetType(Integer))
      Native.Function.Call("GET_FOLLOW_VEHICLE_CAM_SUBMODE", p)
      If p.Value <> 5 Then
        'check for cinecamera and force cinefix
        Dim o As New Native.Pointer(GetType(Camera))
        Native.Function.Call("GET_CINEMATIC_CAM", o)
        If o.Value IsNot Nothing Then
          p.SetValue(5)
        End If
      End If
      Return CShort(p.Value)
    Catch
    End Try
    Return -1
  End Function

  ''' <summary>
  ''' Copies the screen into a bitmap and saves it as a JPEG at quality 100, returning whether the
  ''' file exists afterwards. In windowed mode, the size shrinks by 5.8% in width and 9.5% in
  ''' height, starting 5.5% in from the corner. With rounding on conversion, 1280x720 gives a
  ''' 1206x652 region taken from (70, 40).
  ''' </summary>
  Public Shared Function TakeScreenShot(ByVal bWindowed As Boolean, ByVal path As String) As Boolean
    Dim h As Size
    Dim w, h2 As Integer
    If bWindowed = True Then
      w = Game.Resolution.Width - Game.Resolution.Width * 0.058
      h2 = Game.Resolution.Height - Game.Resolution.Height * 0.095
    Else
      w = Game.Resolution.Width
      h2 = Game.Resolution.Height
    End If
    h = New Size(w, h2)
    Dim bmp As New Bitmap(w, h2)
    Dim g = System.Drawing.Graphics.FromImage(bmp)
    If bWindowed = True Then
      g.CopyFromScreen(New Point(Game.Resolution.Width * 0.055, Game.Resolution.Height * 0.055), New Point(0, 0), h)
    Else
      g.CopyFromScreen(New Point(0, 0), New Point(0, 0), h)
    End If

    Dim myImageCodecInfo As ImageCodecInfo = GetEncoder(ImageFormat.Jpeg)
    Dim myEncoder As Imaging.Encoder = Imaging.Encoder.Quality
    Dim myEncoderParameters As New EncoderParameters(1)
    Dim myEncoderParameter As New EncoderParameter(myEncoder, 100L)
    myEncoderParameters.Param(0) = myEncoderParameter
    bmp.Save(path, myImageCodecInfo, myEncoderParameters)
    g.Dispose()
    bmp.Dispose()

    Return IO.File.Exists(path)
  End Function

  ''' <summary>
  ''' Returns the entry from GetImageDecoders whose FormatID matches the format's GUID, or Nothing
  ''' if there is no match.
  ''' </summary>
  Public Shared Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo
    Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()

    Dim codec As ImageCodecInfo
    For Each codec In codecs
      If codec.FormatID = format.Guid Then
        Return codec
      End If
    Next codec
    Return Nothing
  End Function

  ''' <summary>
  ''' Keeps debugList as a rolling log of the last 20 messages by dropping the oldest entry when a
  ''' 21st arrives.
  ''' </summary>
  Public Shared Sub debugListAdd(ByVal sMsg As String)
    debugList.Add(sMsg)
    If debugList.Count > 20 Then debugList.RemoveAt(0)
  End Sub

  Public Shared Sub debugListClear()
    debugList.Clear()
  End Sub


End Class
