' Stand-in for the game's script hook (ScriptHookDotNet): the enumerations the scripts name. Not the real host.

Namespace GTA

    Public Enum ColorIndex
        AgateGreen
        AlabasterSolid
        AntelopeBeige
        AnthraciteGrayPoly
        ArcticPearl
        ArcticWhite
        AscotGray
        BisqueFrostPoly
        BistonBrownPoly
        Black
        BlackPoly
        BlazeRed
        Blue
        BrightBluePoly
        BrightBluePoly2
        BrightBluePoly3
        BrightRed
        BrightRed2
        BrilliantRedPoly
        BrilliantRedPoly2
        CabernetRedPoly
        CherryRed
        ClassicRed
        ClearCrystalBlueFrostPoly
        ConcordBluePoly
        CopperBeige
        CrystalBluePoly
        CurrantBluePoly
        CurrantRedPoly
        CurrantRedSolid
        DarkBeechwoodPoly
        DarkGreenPoly
        DarkSablePoly
        DarkSapphireBluePoly
        DarkTitaniumPoly
        DeepJewelGreen
        DesertRed
        DesertRed2
        DesertTaupePoly
        DiamondBluePoly
        ElectricCurrantRedPoly
        Flax
        FormulaRed
        FrostWhite
        GarnetRedPoly
        GracefulRedMica
        GrayPoly
        Green
        Green2
        GunMetalPoly
        HarborBluePoly
        HoneyBeigePoly
        Hoods
        JasperGreenPoly
        LammyOrange
        LammyYellow
        LightBeechwoodPoly
        LightBlueGrey
        LightChampagnePoly
        LightCrystalBluePoly
        LightDriftwoodPoly
        LightIvory
        LightSapphireBluePoly
        LightSapphireBluePoly2
        LightTitaniumPoly
        MalachitePoly
        MarinerBlue
        MediumBeechwoodPoly
        MediumCabernetSolid
        MediumFlax
        MediumGarnetRedPoly
        MediumGrayPoly
        MediumGrayPoly2
        MediumMauiBluePoly
        MediumRedSolid
        MediumSandalwoodPoly
        MediumSapphireBlueFiremist
        MediumSapphireBluePoly
        MellowBurgundy
        MidnightBlue
        NassauBluePoly
        NauticalBluePoly
        OxfordWhiteSolid
        PastelAlabaster
        PastelAlabasterSolid
        PetrolBlueGreenPoly
        PewterGrayPoly
        PoliceCarBlue
        PoliceWhite
        PorcelainSilverPoly
        PuebloBeige
        RaceYellowSolid
        RioRed
        SandalwoodFrostPoly
        SaxonyBluePoly
        SeafoamPoly
        SeafoamPoly2
        SecuricorDarkGreen
        SecuricorDarkGreen2
        SecuricorLightGray
        ShadowSilverPoly
        SilverPoly
        SilverStonePoly
        SilverStonePoly2
        SlateGray
        SmokeSilverPoly
        SpinnakerBlueSolid
        SteelBluePoly
        SteelGrayPoly
        SteelGrayPoly2
        StrikingBlue
        SurfBlue
        TaxiYellow
        TaxiYellow2
        TempleCurtainPurple
        TitaniumFrostPoly
        TorchRed
        TorinoRedPearl
        TurismoRed
        TwilightBluePoly
        TwilightBluePoly2
        UltraBluePoly
        VermilionSolid
        VeryRed
        VeryWhite
    End Enum

    Public Enum Weapon
        Unarmed = 0
        Melee_BaseballBat = 1
        Melee_PoolCue = 2
        Melee_Knife = 3
        Thrown_Grenade = 4
        Thrown_Molotov = 5
        Handgun_Glock = 7
        Handgun_DesertEagle = 9
        Shotgun_Basic = 10
        Shotgun_Baretta = 11
        SMG_Uzi = 12
        SMG_MP5 = 13
        Rifle_AK47 = 14
        Rifle_M4 = 15
        SniperRifle_Basic = 16
        SniperRifle_M40A1 = 17
        Heavy_RocketLauncher = 18
    End Enum

    Public Enum GameKey
        MoveForward
        MoveBackward
        MoveLeft
        MoveRight
        Sprint
        Crouch
        Jump
        EnterCar
        Attack
        Aim
    End Enum

    Public Enum VehicleSeat
        None = -3
        Driver = -1
        RightFront = 0
        LeftRear = 1
        RightRear = 2
    End Enum

    ''' <summary>
    ''' Only one blip icon is declared here, while the game has many icons; any other icon number
    ''' can still be converted to this enum with CType and passed on.
    ''' </summary>
    Public Enum BlipIcon
        StuntJump = 75
    End Enum

    Public Enum BlipColor
        White = 0
    End Enum

    Public Enum AnimationFlags
        None = 0
        Unknown01 = 1
        Unknown05 = 16
    End Enum

    Public Enum Bone
        Head = 1205
        LeftHand = 1232
    End Enum

    ''' <summary>The scripts pass statistic numbers; an enum needs one member.</summary>
    Public Enum IntegerStatistic
        TimesBusted
    End Enum

    Public Enum ExplosionType
        [Default] = 0
        Rocket = 2
    End Enum

    Public Enum GroundType
        Highest
        Closest
    End Enum

    Public Enum PedType
        Cop = 1
    End Enum

    Public Enum RelationshipGroup
        Bum = 1
        Criminal
        Dealer
        Prostitute
    End Enum

    Public Enum FontScaling
        Pixel
        FontSize
    End Enum

    Public Enum FontEffect
        Shadow
        Outline
    End Enum

    Public Enum TextAlignment
        Center
    End Enum

    Public Enum Gender
        Male
        Female
    End Enum

End Namespace
