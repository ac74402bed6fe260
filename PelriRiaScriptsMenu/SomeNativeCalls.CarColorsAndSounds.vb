Imports GTA
Imports GTA.Native
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class SomeNativeCalls

    ''' <summary>
    ''' Matches the whole string against ColorIndex member names with VB's = operator. Case handling
    ''' therefore follows the project's Option Compare setting, and surrounding spaces are not
    ''' trimmed. For example, "Black" returns ColorIndex.Black, while " Black" or an unknown name
    ''' returns cDefault. Nothing compares as an empty string, which matches no member and also
    ''' returns cDefault. The first matching check wins.
    ''' </summary>
    Public Function strToCarColor(ByVal sString As String, ByVal cDefault As GTA.ColorIndex) As GTA.ColorIndex
        ' Each check turns one ColorIndex member into its name with ToString and compares the
        ' input with it, from top to bottom. A miss therefore runs every check before returning
        ' cDefault. Only names written out in this chain are recognised; a ColorIndex member with
        ' no check here also falls through to cDefault.
        If sString = GTA.ColorIndex.AgateGreen.ToString() Then
            Return GTA.ColorIndex.AgateGreen
        End If
        If sString = GTA.ColorIndex.AlabasterSolid.ToString() Then
            Return GTA.ColorIndex.AlabasterSolid
        End If
        If sString = GTA.ColorIndex.AntelopeBeige.ToString() Then
            Return GTA.ColorIndex.AntelopeBeige
        End If
        If sString = GTA.ColorIndex.AnthraciteGrayPoly.ToString() Then
            Return GTA.ColorIndex.AnthraciteGrayPoly
        End If
        If sString = GTA.ColorIndex.ArcticPearl.ToString() Then
            Return GTA.ColorIndex.ArcticPearl
        End If
        If sString = GTA.ColorIndex.ArcticWhite.ToString() Then
            Return GTA.ColorIndex.ArcticWhite
        End If
        If sString = GTA.ColorIndex.AscotGray.ToString() Then
            Return GTA.ColorIndex.AscotGray
        End If
        If sString = GTA.ColorIndex.BisqueFrostPoly.ToString() Then
            Return GTA.ColorIndex.BisqueFrostPoly
        End If
        If sString = GTA.ColorIndex.BistonBrownPoly.ToString() Then
            Return GTA.ColorIndex.BistonBrownPoly
        End If
        ' Equality is on the whole string, so the order of Black and BlackPoly does not matter.
        ' "BlackPoly" fails this check and is caught by the next one, and "Black" never gets that
        ' far.
        If sString = GTA.ColorIndex.Black.ToString() Then
            Return GTA.ColorIndex.Black
        End If
        If sString = GTA.ColorIndex.BlackPoly.ToString() Then
            Return GTA.ColorIndex.BlackPoly
        End If
        If sString = GTA.ColorIndex.BlazeRed.ToString() Then
            Return GTA.ColorIndex.BlazeRed
        End If
        If sString = GTA.ColorIndex.Blue.ToString() Then
            Return GTA.ColorIndex.Blue
        End If
        If sString = GTA.ColorIndex.BrightBluePoly.ToString() Then
            Return GTA.ColorIndex.BrightBluePoly
        End If
        ' Numbered variants are separate members, so the input must carry the digit exactly.
        ' "BrightBluePoly2" matches here, while "BrightBluePoly 2" or "BrightBluePoly02" matches
        ' nothing and gives cDefault.
        If sString = GTA.ColorIndex.BrightBluePoly2.ToString() Then
            Return GTA.ColorIndex.BrightBluePoly2
        End If
        If sString = GTA.ColorIndex.BrightBluePoly3.ToString() Then
            Return GTA.ColorIndex.BrightBluePoly3
        End If
        If sString = GTA.ColorIndex.BrightRed.ToString() Then
            Return GTA.ColorIndex.BrightRed
        End If
        If sString = GTA.ColorIndex.BrightRed2.ToString() Then
            Return GTA.ColorIndex.BrightRed2
        End If
        If sString = GTA.ColorIndex.BrilliantRedPoly.ToString() Then
            Return GTA.ColorIndex.BrilliantRedPoly
        End If
        If sString = GTA.ColorIndex.BrilliantRedPoly2.ToString() Then
            Return GTA.ColorIndex.BrilliantRedPoly2
        End If
        If sString = GTA.ColorIndex.CabernetRedPoly.ToString() Then
            Return GTA.ColorIndex.CabernetRedPoly
        End If
        If sString = GTA.ColorIndex.CherryRed.ToString() Then
            Return GTA.ColorIndex.CherryRed
        End If
        If sString = GTA.ColorIndex.ClassicRed.ToString() Then
            Return GTA.ColorIndex.ClassicRed
        End If
        If sString = GTA.ColorIndex.ClearCrystalBlueFrostPoly.ToString() Then
            Return GTA.ColorIndex.ClearCrystalBlueFrostPoly
        End If
        If sString = GTA.ColorIndex.ConcordBluePoly.ToString() Then
            Return GTA.ColorIndex.ConcordBluePoly
        End If
        If sString = GTA.ColorIndex.CopperBeige.ToString() Then
            Return GTA.ColorIndex.CopperBeige
        End If
        If sString = GTA.ColorIndex.CrystalBluePoly.ToString() Then
            Return GTA.ColorIndex.CrystalBluePoly
        End If
        If sString = GTA.ColorIndex.CurrantBluePoly.ToString() Then
            Return GTA.ColorIndex.CurrantBluePoly
        End If
        If sString = GTA.ColorIndex.CurrantRedPoly.ToString() Then
            Return GTA.ColorIndex.CurrantRedPoly
        End If
        If sString = GTA.ColorIndex.CurrantRedSolid.ToString() Then
            Return GTA.ColorIndex.CurrantRedSolid
        End If
        If sString = GTA.ColorIndex.DarkBeechwoodPoly.ToString() Then
            Return GTA.ColorIndex.DarkBeechwoodPoly
        End If
        If sString = GTA.ColorIndex.DarkGreenPoly.ToString() Then
            Return GTA.ColorIndex.DarkGreenPoly
        End If
        If sString = GTA.ColorIndex.DarkSablePoly.ToString() Then
            Return GTA.ColorIndex.DarkSablePoly
        End If
        If sString = GTA.ColorIndex.DarkSapphireBluePoly.ToString() Then
            Return GTA.ColorIndex.DarkSapphireBluePoly
        End If
        If sString = GTA.ColorIndex.DarkTitaniumPoly.ToString() Then
            Return GTA.ColorIndex.DarkTitaniumPoly
        End If
        If sString = GTA.ColorIndex.DeepJewelGreen.ToString() Then
            Return GTA.ColorIndex.DeepJewelGreen
        End If
        If sString = GTA.ColorIndex.DesertRed.ToString() Then
            Return GTA.ColorIndex.DesertRed
        End If
        If sString = GTA.ColorIndex.DesertRed2.ToString() Then
            Return GTA.ColorIndex.DesertRed2
        End If
        If sString = GTA.ColorIndex.DesertTaupePoly.ToString() Then
            Return GTA.ColorIndex.DesertTaupePoly
        End If
        If sString = GTA.ColorIndex.DiamondBluePoly.ToString() Then
            Return GTA.ColorIndex.DiamondBluePoly
        End If
        If sString = GTA.ColorIndex.ElectricCurrantRedPoly.ToString() Then
            Return GTA.ColorIndex.ElectricCurrantRedPoly
        End If
        If sString = GTA.ColorIndex.Flax.ToString() Then
            Return GTA.ColorIndex.Flax
        End If
        If sString = GTA.ColorIndex.FormulaRed.ToString() Then
            Return GTA.ColorIndex.FormulaRed
        End If
        If sString = GTA.ColorIndex.FrostWhite.ToString() Then
            Return GTA.ColorIndex.FrostWhite
        End If
        If sString = GTA.ColorIndex.GarnetRedPoly.ToString() Then
            Return GTA.ColorIndex.GarnetRedPoly
        End If
        If sString = GTA.ColorIndex.GracefulRedMica.ToString() Then
            Return GTA.ColorIndex.GracefulRedMica
        End If
        If sString = GTA.ColorIndex.GrayPoly.ToString() Then
            Return GTA.ColorIndex.GrayPoly
        End If
        If sString = GTA.ColorIndex.Green.ToString() Then
            Return GTA.ColorIndex.Green
        End If
        If sString = GTA.ColorIndex.Green2.ToString() Then
            Return GTA.ColorIndex.Green2
        End If
        If sString = GTA.ColorIndex.GunMetalPoly.ToString() Then
            Return GTA.ColorIndex.GunMetalPoly
        End If
        If sString = GTA.ColorIndex.HarborBluePoly.ToString() Then
            Return GTA.ColorIndex.HarborBluePoly
        End If
        If sString = GTA.ColorIndex.HoneyBeigePoly.ToString() Then
            Return GTA.ColorIndex.HoneyBeigePoly
        End If
        If sString = GTA.ColorIndex.Hoods.ToString() Then
            Return GTA.ColorIndex.Hoods
        End If
        If sString = GTA.ColorIndex.JasperGreenPoly.ToString() Then
            Return GTA.ColorIndex.JasperGreenPoly
        End If
        If sString = GTA.ColorIndex.LammyOrange.ToString() Then
            Return GTA.ColorIndex.LammyOrange
        End If
        If sString = GTA.ColorIndex.LammyYellow.ToString() Then
            Return GTA.ColorIndex.LammyYellow
        End If
        If sString = GTA.ColorIndex.LightBeechwoodPoly.ToString() Then
            Return GTA.ColorIndex.LightBeechwoodPoly
        End If
        ' The input must follow each member's spelling exactly. This one uses "Grey" where
        ' SlateGray and the other Gray entries use "Gray", so "LightBlueGray" gives cDefault.
        If sString = GTA.ColorIndex.LightBlueGrey.ToString() Then
            Return GTA.ColorIndex.LightBlueGrey
        End If
        If sString = GTA.ColorIndex.LightChampagnePoly.ToString() Then
            Return GTA.ColorIndex.LightChampagnePoly
        End If
        If sString = GTA.ColorIndex.LightCrystalBluePoly.ToString() Then
            Return GTA.ColorIndex.LightCrystalBluePoly
        End If
        If sString = GTA.ColorIndex.LightCrystalBluePoly.ToString() Then
            Return GTA.ColorIndex.LightCrystalBluePoly
        End If
        If sString = GTA.ColorIndex.LightDriftwoodPoly.ToString() Then
            Return GTA.ColorIndex.LightDriftwoodPoly
        End If
        If sString = GTA.ColorIndex.LightDriftwoodPoly.ToString() Then
            Return GTA.ColorIndex.LightDriftwoodPoly
        End If
        If sString = GTA.ColorIndex.LightIvory.ToString() Then
            Return GTA.ColorIndex.LightIvory
        End If
        If sString = GTA.ColorIndex.LightSapphireBluePoly.ToString() Then
            Return GTA.ColorIndex.LightSapphireBluePoly
        End If
        If sString = GTA.ColorIndex.LightSapphireBluePoly2.ToString() Then
            Return GTA.ColorIndex.LightSapphireBluePoly2
        End If
        If sString = GTA.ColorIndex.LightTitaniumPoly.ToString() Then
            Return GTA.ColorIndex.LightTitaniumPoly
        End If
        If sString = GTA.ColorIndex.MalachitePoly.ToString() Then
            Return GTA.ColorIndex.MalachitePoly
        End If
        If sString = GTA.ColorIndex.MarinerBlue.ToString() Then
            Return GTA.ColorIndex.MarinerBlue
        End If
        If sString = GTA.ColorIndex.MediumBeechwoodPoly.ToString() Then
            Return GTA.ColorIndex.MediumBeechwoodPoly
        End If
        If sString = GTA.ColorIndex.MediumCabernetSolid.ToString() Then
            Return GTA.ColorIndex.MediumCabernetSolid
        End If
        If sString = GTA.ColorIndex.MediumFlax.ToString() Then
            Return GTA.ColorIndex.MediumFlax
        End If
        If sString = GTA.ColorIndex.MediumGarnetRedPoly.ToString() Then
            Return GTA.ColorIndex.MediumGarnetRedPoly
        End If
        If sString = GTA.ColorIndex.MediumGrayPoly.ToString() Then
            Return GTA.ColorIndex.MediumGrayPoly
        End If
        If sString = GTA.ColorIndex.MediumGrayPoly2.ToString() Then
            Return GTA.ColorIndex.MediumGrayPoly2
        End If
        If sString = GTA.ColorIndex.MediumMauiBluePoly.ToString() Then
            Return GTA.ColorIndex.MediumMauiBluePoly
        End If
        If sString = GTA.ColorIndex.MediumRedSolid.ToString() Then
            Return GTA.ColorIndex.MediumRedSolid
        End If
        If sString = GTA.ColorIndex.MediumSandalwoodPoly.ToString() Then
            Return GTA.ColorIndex.MediumSandalwoodPoly
        End If
        If sString = GTA.ColorIndex.MediumSapphireBlueFiremist.ToString() Then
            Return GTA.ColorIndex.MediumSapphireBlueFiremist
        End If
        If sString = GTA.ColorIndex.MediumSapphireBluePoly.ToString() Then
            Return GTA.ColorIndex.MediumSapphireBluePoly
        End If
        If sString = GTA.ColorIndex.MellowBurgundy.ToString() Then
            Return GTA.ColorIndex.MellowBurgundy
        End If
        If sString = GTA.ColorIndex.MidnightBlue.ToString() Then
            Return GTA.ColorIndex.MidnightBlue
        End If
        If sString = GTA.ColorIndex.NassauBluePoly.ToString() Then
            Return GTA.ColorIndex.NassauBluePoly
        End If
        If sString = GTA.ColorIndex.NauticalBluePoly.ToString() Then
            Return GTA.ColorIndex.NauticalBluePoly
        End If
        If sString = GTA.ColorIndex.OxfordWhiteSolid.ToString() Then
            Return GTA.ColorIndex.OxfordWhiteSolid
        End If
        If sString = GTA.ColorIndex.PastelAlabaster.ToString() Then
            Return GTA.ColorIndex.PastelAlabaster
        End If
        If sString = GTA.ColorIndex.PastelAlabasterSolid.ToString() Then
            Return GTA.ColorIndex.PastelAlabasterSolid
        End If
        If sString = GTA.ColorIndex.PetrolBlueGreenPoly.ToString() Then
            Return GTA.ColorIndex.PetrolBlueGreenPoly
        End If
        If sString = GTA.ColorIndex.PewterGrayPoly.ToString() Then
            Return GTA.ColorIndex.PewterGrayPoly
        End If
        If sString = GTA.ColorIndex.PoliceCarBlue.ToString() Then
            Return GTA.ColorIndex.PoliceCarBlue
        End If
        If sString = GTA.ColorIndex.PoliceWhite.ToString() Then
            Return GTA.ColorIndex.PoliceWhite
        End If
        If sString = GTA.ColorIndex.PorcelainSilverPoly.ToString() Then
            Return GTA.ColorIndex.PorcelainSilverPoly
        End If
        If sString = GTA.ColorIndex.PuebloBeige.ToString() Then
            Return GTA.ColorIndex.PuebloBeige
        End If
        If sString = GTA.ColorIndex.RaceYellowSolid.ToString() Then
            Return GTA.ColorIndex.RaceYellowSolid
        End If
        If sString = GTA.ColorIndex.RioRed.ToString() Then
            Return GTA.ColorIndex.RioRed
        End If
        If sString = GTA.ColorIndex.SandalwoodFrostPoly.ToString() Then
            Return GTA.ColorIndex.SandalwoodFrostPoly
        End If
        If sString = GTA.ColorIndex.SaxonyBluePoly.ToString() Then
            Return GTA.ColorIndex.SaxonyBluePoly
        End If
        If sString = GTA.ColorIndex.SeafoamPoly.ToString() Then
            Return GTA.ColorIndex.SeafoamPoly
        End If
        If sString = GTA.ColorIndex.SeafoamPoly2.ToString() Then
            Return GTA.ColorIndex.SeafoamPoly2
        End If
        If sString = GTA.ColorIndex.SecuricorDarkGreen.ToString() Then
            Return GTA.ColorIndex.SecuricorDarkGreen
        End If
        If sString = GTA.ColorIndex.SecuricorDarkGreen2.ToString() Then
            Return GTA.ColorIndex.SecuricorDarkGreen2
        End If
        If sString = GTA.ColorIndex.SecuricorLightGray.ToString() Then
            Return GTA.ColorIndex.SecuricorLightGray
        End If
        If sString = GTA.ColorIndex.ShadowSilverPoly.ToString() Then
            Return GTA.ColorIndex.ShadowSilverPoly
        End If
        If sString = GTA.ColorIndex.SilverPoly.ToString() Then
            Return GTA.ColorIndex.SilverPoly
        End If
        If sString = GTA.ColorIndex.SilverStonePoly.ToString() Then
            Return GTA.ColorIndex.SilverStonePoly
        End If
        If sString = GTA.ColorIndex.SilverStonePoly2.ToString() Then
            Return GTA.ColorIndex.SilverStonePoly2
        End If
        If sString = GTA.ColorIndex.SlateGray.ToString() Then
            Return GTA.ColorIndex.SlateGray
        End If
        If sString = GTA.ColorIndex.SmokeSilverPoly.ToString() Then
            Return GTA.ColorIndex.SmokeSilverPoly
        End If
        If sString = GTA.ColorIndex.SpinnakerBlueSolid.ToString() Then
            Return GTA.ColorIndex.SpinnakerBlueSolid
        End If
        If sString = GTA.ColorIndex.SteelBluePoly.ToString() Then
            Return GTA.ColorIndex.SteelBluePoly
        End If
        If sString = GTA.ColorIndex.SteelGrayPoly.ToString() Then
            Return GTA.ColorIndex.SteelGrayPoly
        End If
        If sString = GTA.ColorIndex.SteelGrayPoly2.ToString() Then
            Return GTA.ColorIndex.SteelGrayPoly2
        End If
        If sString = GTA.ColorIndex.StrikingBlue.ToString() Then
            Return GTA.ColorIndex.StrikingBlue
        End If
        If sString = GTA.ColorIndex.SurfBlue.ToString() Then
            Return GTA.ColorIndex.SurfBlue
        End If
        If sString = GTA.ColorIndex.TaxiYellow.ToString() Then
            Return GTA.ColorIndex.TaxiYellow
        End If
        If sString = GTA.ColorIndex.TaxiYellow2.ToString() Then
            Return GTA.ColorIndex.TaxiYellow2
        End If
        If sString = GTA.ColorIndex.TempleCurtainPurple.ToString() Then
            Return GTA.ColorIndex.TempleCurtainPurple
        End If
        If sString = GTA.ColorIndex.TitaniumFrostPoly.ToString() Then
            Return GTA.ColorIndex.TitaniumFrostPoly
        End If
        If sString = GTA.ColorIndex.TorchRed.ToString() Then
            Return GTA.ColorIndex.TorchRed
        End If
        If sString = GTA.ColorIndex.TorinoRedPearl.ToString() Then
            Return GTA.ColorIndex.TorinoRedPearl
        End If
        If sString = GTA.ColorIndex.TurismoRed.ToString() Then
            Return GTA.ColorIndex.TurismoRed
        End If
        If sString = GTA.ColorIndex.TwilightBluePoly.ToString() Then
            Return GTA.ColorIndex.TwilightBluePoly
        End If
        If sString = GTA.ColorIndex.TwilightBluePoly2.ToString() Then
            Return GTA.ColorIndex.TwilightBluePoly2
        End If
        If sString = GTA.ColorIndex.UltraBluePoly.ToString() Then
            Return GTA.ColorIndex.UltraBluePoly
        End If
        If sString = GTA.ColorIndex.VermilionSolid.ToString() Then
            Return GTA.ColorIndex.VermilionSolid
        End If
        If sString = GTA.ColorIndex.VeryRed.ToString() Then
            Return GTA.ColorIndex.VeryRed
        End If
        If sString = GTA.ColorIndex.VeryWhite.ToString() Then
            Return GTA.ColorIndex.VeryWhite
        End If
        ' Reached for any string that matches none of the listed names.
        Return cDefault
    End Function


    ''' <summary>
    ''' Parses with the current culture and integer number style. Surrounding whitespace and a
    ''' leading sign are accepted, but decimals and thousands separators are not. Nothing, empty
    ''' input and out-of-range values return iDefault. For example, " -42 " gives -42, while "4.2"
    ''' and "3000000000" give iDefault.
    ''' </summary>
    Public Shared Function stringToInt32(ByVal s As String, ByVal iDefault As Int32) As Int32
        ' ret needs no starting value because TryParse always assigns it. On failure the zero it
        ' gets is thrown away in favour of iDefault.
        Dim ret As Int32
        If System.Int32.TryParse(s, ret) Then
            Return ret
        Else
            ' With iDefault 0, a caller cannot tell bad text from a real "0", since both return 0.
            ' Passing a default that valid input cannot produce keeps the two cases apart.
            Return iDefault
        End If
    End Function

    ''' <summary>
    ''' Parses with the current culture, which allows a decimal point, exponent and thousands
    ''' separators. The same text can therefore read differently on machines with different culture
    ''' settings. Under en-US, "1.5" gives 1.5 and "1,5" gives 15 because the comma is taken as a
    ''' group separator. Nothing or unparseable text returns dDefault.
    ''' </summary>
    Public Shared Function stringToDouble(ByVal s As String, ByVal dDefault As Double) As Double
        Dim ret As Double
        ' Trailing text makes the whole parse fail rather than giving a partial number. For
        ' example, "1.5m" returns dDefault, not 1.5.
        If System.Double.TryParse(s, ret) Then
            Return ret
        Else
            ' As in stringToInt32, a dDefault of 0.0 makes "0" and unparseable text look the same
            ' to the caller.
            Return dDefault
        End If
    End Function

    ''' <summary>
    ''' This is an instance method because it reads and writes the instance field gameCam. Each
    ''' SomeNativeCalls object keeps its own cached camera, and Shared members of the class cannot
    ''' reach that cache.
    ''' </summary>
    Public Function game_camera() As Camera

        ' The camera from GET_GAME_CAM is fetched once and cached in gameCam. Later calls return
        ' that same object without asking the game again.
        If Me.gameCam Is Nothing Then
            Dim ptr As Pointer = New Pointer(GetType(Camera))
            ' GET_GAME_CAM hands its result back through the pointer argument rather than as a
            ' return value. That is why Call is used here without a type parameter.
            [Function].Call("GET_GAME_CAM", ptr)
            ' The Pointer was created for the Camera type, so the native result can be cast to a
            ' Camera here.
            Me.gameCam = CType(ptr, Camera)

        End If
        ' If the cast gave Nothing, the cache stays empty. This call then falls back to
        ' Game.CurrentCamera, and the next call tries GET_GAME_CAM again.
        If Me.gameCam IsNot Nothing Then
            Return Me.gameCam
        End If

        ' Game.CurrentCamera is read again on every fallback call and is never stored in gameCam,
        ' so only a GET_GAME_CAM result is ever cached.
        Return GTA.Game.CurrentCamera
    End Function

    ''' <summary>
    ''' Stops the sound first so that an ID taken back out of the pool is never still playing. The
    ''' Contains check keeps each ID in the pool at most once; without it, two later getSoundID
    ''' calls could return the same handle to two callers. Contains is a linear scan, so the cost
    ''' grows with the pool size.
    ''' </summary>
    Public Shared Sub storeIdleSoundID(ByVal id As Int32)
        ' The stop runs even when the ID is already pooled. Storing the same ID twice costs one
        ' extra stop but does not add a second entry.
        stopSound(id)
        If Not idleSoundIDList.Contains(id) Then
            ' IDs are added at the end, while getSoundID takes them from the front, so they are
            ' reused first in, first out. Storing 5 and then 9 hands back 5 first, then 9.
            idleSoundIDList.Add(id)
        End If
    End Sub

    ''' <summary>
    ''' Reuses the oldest pooled ID first, taking from index 0. A new ID is requested from the game
    ''' only when the pool is empty, so the number of live handles stays bounded by what callers
    ''' have returned.
    ''' </summary>
    Public Shared Function getSoundID()
        ' The function has no As clause, so its result is typed as Object holding an Int32 in both
        ' branches. Callers that need an Int32 rely on a conversion.
        If idleSoundIDList.Count > 0 Then
            Dim id As Int32 = idleSoundIDList.Item(0)
            ' RemoveAt(0) moves every remaining item down one place, so taking from the front
            ' costs time in proportion to the pool size.
            idleSoundIDList.RemoveAt(0)
            ' Stops the sound again because something may have played on this ID after it was
            ' stored.
            stopSound(id)
            Return id
        Else
            ' A new ID from the game is not added to the pool here. It joins the pool only when a
            ' caller passes it to storeIdleSoundID.
            Return [Function].Call(Of Int32)("get_sound_id")
        End If
    End Function

    ''' <summary>
    ''' ID defaults to -1 and is passed to the native call unchanged, then the sound name.
    ''' </summary>
    Public Shared Sub playSound(ByVal SoundName As String, Optional ByVal ID As Integer = -1)
        ' The native takes the ID first and then the name, the reverse of this Sub's parameter
        ' order, and that order must be kept when editing. To stop the sound later, pass an ID
        ' from getSoundID, which storeIdleSoundID later stops and pools.
        [Function].Call("PLAY_SOUND", ID, SoundName)
    End Sub

    ''' <summary>
    ''' Five arguments in the order the native call takes them: ID, sound name, X, Y, Z.
    ''' </summary>
    Public Shared Sub playSoundFromPos(ByVal SoundName As String, ByVal pos As Vector3, Optional ByVal ID As Integer = -1)
        ' The Vector3 is split into X, Y and Z because the native takes three separate coordinates
        ' rather than a vector.
        [Function].Call("PLAY_SOUND_FROM_POSITION", ID, SoundName, pos.X, pos.Y, pos.Z)
    End Sub

    ''' <summary>
    ''' Three arguments: ID, sound name and the object the sound is played from.
    ''' </summary>
    Public Shared Sub playSoundFromObject(ByVal SoundName As String, ByVal obj As GTA.Object, Optional ByVal ID As Integer = -1)
        ' The ID-first order matches playSound and playSoundFromPos. The object goes last and is
        ' handed straight to the native call.
        [Function].Call("PLAY_SOUND_FROM_OBJECT", ID, SoundName, obj)

    End Sub

End Class
