' Stand-in for the game's natives: the ones the scripts' jobs need, acting on the tiny world. Not the
' real game. Any other name returns its type's default.
Imports GTA.Native

Namespace GTA

    Friend Module Natives
        Private ReadOnly table As New Dictionary(Of String, Func(Of System.Object(), System.Object))(StringComparer.OrdinalIgnoreCase)
        Private blipIter As New Queue(Of Blip)
        Private soundIds As Integer = 0

        Function Convert(ByVal v As System.Object, ByVal t As Type) As System.Object
            If v Is Nothing OrElse TypeOf v Is Parameter AndAlso DirectCast(v, Parameter).Value Is Nothing Then
                Return If(t.IsValueType, Activator.CreateInstance(t), Nothing)
            End If
            If t.IsInstanceOfType(v) Then Return v
            If t Is GetType(Model) Then Return New Model(CInt(v))
            If t.IsEnum Then Return [Enum].ToObject(t, System.Convert.ToInt32(v))
            If t Is GetType(System.Object) Then Return v
            Return System.Convert.ChangeType(v, t, Globalization.CultureInfo.InvariantCulture)
        End Function

        Private Sub Add(ByVal name As String, ByVal f As Func(Of System.Object(), System.Object))
            table(name) = f
        End Sub
        Private Sub Add(ByVal name As String, ByVal f As Action(Of System.Object()))
            table(name) = Function(a)
                              f(a)
                              Return Nothing
                          End Function
        End Sub

        Private Sub SetOut(ByVal a As System.Object(), ByVal i As Integer, ByVal v As System.Object)
            DirectCast(a(i), Pointer).SetValue(v)
        End Sub
        Private Function Num(ByVal a As System.Object(), ByVal i As Integer) As Single
            Return System.Convert.ToSingle(a(i))
        End Function
        Private Function Ent(Of T As HandleObject)(ByVal a As System.Object(), ByVal i As Integer) As T
            If TypeOf a(i) Is Player Then Return TryCast(DirectCast(a(i), Player).Character, T)
            Return TryCast(a(i), T)
        End Function
        Private Function Wanted() As Player
            Return World.player
        End Function

        Function Run(ByVal name As String, ByVal args() As Parameter) As System.Object
            If table.Count = 0 Then Fill()
            Dim f As Func(Of System.Object(), System.Object) = Nothing
            If Not table.TryGetValue(name, f) Then Return Nothing
            Dim a() As System.Object = If(args, New Parameter() {}).Select(Function(p) If(p Is Nothing, Nothing, p.Value)).ToArray()
            Return f(a)
        End Function

        Private Sub Fill()
            ' loading always reports ready
            For Each n As String In {"HAS_MODEL_LOADED", "HAVE_ANIMS_LOADED", "HAS_SCRIPT_LOADED"}
                Add(n, Function(a) True)
            Next
            Add("IS_NETWORK_SESSION", Function(a) Game.NetworkSession)
            Add("GET_GAME_VIEWPORT_ID", Sub(a) SetOut(a, 0, 1))
            Add("LOAD_TXD", Function(a) 1)
            Add("GET_TEXTURE", Function(a) 1)

            ' screen text
            Add("PRINT_STRING_WITH_LITERAL_STRING_NOW", Sub(a) Host.Out("[screen] " & CStr(a(1))))
            Add("DISPLAY_TEXT_WITH_LITERAL_STRING", Sub(a) Graphics.Drawn(CStr(a(3))))

            ' ground
            Add("GET_GROUND_Z_FOR_3D_COORD", Sub(a) SetOut(a, 3, World.GroundZ))
            ' GET_WATER_HEIGHT always returns False here and never writes the out height, so every
            ' point counts as dry. In the game it reports whether there is water at the point and
            ' writes that water's height.
            Add("GET_WATER_HEIGHT", Function(a) False)

            ' blips
            Add("ADD_BLIP_FOR_COORD", Sub(a) SetOut(a, 3, New Blip(New Vector3(Num(a, 0), Num(a, 1), Num(a, 2)))))
            Add("GET_FIRST_BLIP_INFO_ID", Function(a)
                                              blipIter = New Queue(Of Blip)(World.entities.OfType(Of Blip)().Where(Function(b) CInt(b.Icon) = CInt(a(0))))
                                              Return If(blipIter.Count > 0, blipIter.Dequeue(), Nothing)
                                          End Function)
            Add("GET_NEXT_BLIP_INFO_ID", Function(a) If(blipIter.Count > 0, blipIter.Dequeue(), Nothing))

            ' damage and wanted level
            Add("DAMAGE_CHAR", Sub(a)
                                   Dim p As Ped = Ent(Of Ped)(a, 0)
                                   p.Health -= CInt(a(1))
                                   If p.Health <= 0 Then p.isRagdoll = True
                               End Sub)
            ' The wanted-level natives here ignore their player argument a(0) and always act on
            ' the one local player. In the game they act on the player passed in.
            Add("ALTER_WANTED_LEVEL", Sub(a) Wanted().wanted = CInt(a(1)))
            Add("ALTER_WANTED_LEVEL_NO_DROP", Sub(a) Wanted().wanted = System.Math.Max(Wanted().wanted, CInt(a(1))))
            Add("IS_WANTED_LEVEL_GREATER", Function(a) Wanted().wanted > CInt(a(1)))
            ' This stub always writes 6, whatever maximum has been set. The game writes the
            ' current limit.
            Add("GET_MAX_WANTED_LEVEL", Sub(a) SetOut(a, 0, 6))
            Add("SMASH_CAR_WINDOW", Sub(a) Ent(Of Vehicle)(a, 0).windowsSmashed.Add(CInt(a(1))))
            Add("BURST_CAR_TYRE", Sub(a) Ent(Of Vehicle)(a, 0).tyresBurst.Add(CInt(a(1))))
            Add("IS_CAR_TYRE_BURST", Function(a) Ent(Of Vehicle)(a, 0).tyresBurst.Contains(CInt(a(1))))

            ' attachments
            Add("GET_PED_OBJECT_IS_ATTACHED_TO", Function(a) TryCast(Ent(Of HandleObject)(a, 0).attachedTo, Ped))
            Add("ATTACH_PED_TO_OBJECT", Sub(a) Ent(Of Ped)(a, 0).AttachTo(Ent(Of HandleObject)(a, 1), New Vector3(Num(a, 3), Num(a, 4), Num(a, 5))))
            Add("ATTACH_OBJECT_TO_OBJECT", Sub(a) Ent(Of HandleObject)(a, 0).AttachTo(Ent(Of HandleObject)(a, 1), New Vector3(Num(a, 3), Num(a, 4), Num(a, 5))))
            Add("ATTACH_OBJECT_TO_OBJECT_PHYSICALLY", Sub(a) Ent(Of HandleObject)(a, 0).AttachTo(Ent(Of HandleObject)(a, 1), New Vector3(Num(a, 3), Num(a, 4), Num(a, 5))))
            Add("SET_OBJECT_INITIAL_VELOCITY", Sub(a) Ent(Of HandleObject)(a, 0).Velocity = New Vector3(Num(a, 1), Num(a, 2), Num(a, 3)))
            Add("WARP_CHAR_INTO_CAR", Sub(a) Ent(Of Ped)(a, 0).Task.WarpIntoVehicle(Ent(Of Vehicle)(a, 1), VehicleSeat.Driver))

            ' animations
            Add("PLAY_OBJECT_ANIM", Sub(a) World.PlayAnim(Ent(Of HandleObject)(a, 0), CStr(a(2)), CStr(a(1)), 1, CBool(If(a.Length > 4, a(4), False))))
            Add("IS_CHAR_PLAYING_ANIM", Function(a) World.IsPlayingAnim(Ent(Of Ped)(a, 0), CStr(a(1)), CStr(a(2))))
            Add("GET_CHAR_ANIM_CURRENT_TIME", Sub(a) SetOut(a, 3, CSng(World.AnimTime(Ent(Of Ped)(a, 0), CStr(a(1)), CStr(a(2))))))
            Add("SET_CHAR_ANIM_CURRENT_TIME", Sub(a) World.FindAnim(Ent(Of Ped)(a, 0), CStr(a(1)), CStr(a(2)))?.SetTime(Num(a, 3)))
            Add("SET_CHAR_ANIM_SPEED", Sub(a) SetSpeed(World.FindAnim(Ent(Of Ped)(a, 0), CStr(a(1)), CStr(a(2))), Num(a, 3)))
            Add("SET_CHAR_ALL_ANIMS_SPEED", Sub(a)
                                                For Each an As PlayingAnim In Ent(Of Ped)(a, 0).anims.Values
                                                    SetSpeed(an, Num(a, 1))
                                                Next
                                            End Sub)
            Add("GET_OBJECT_ANIM_CURRENT_TIME", Sub(a) SetOut(a, 3, CSng(World.AnimTime(Ent(Of HandleObject)(a, 0), CStr(a(2)), CStr(a(1))))))
            Add("SET_OBJECT_ANIM_CURRENT_TIME", Sub(a) World.FindAnim(Ent(Of HandleObject)(a, 0), CStr(a(2)), CStr(a(1)))?.SetTime(Num(a, 3)))
            Add("SET_OBJECT_ANIM_SPEED", Sub(a) SetSpeed(World.FindAnim(Ent(Of HandleObject)(a, 0), CStr(a(2)), CStr(a(1))), Num(a, 3)))

            Add("IS_OBJECT_PLAYING_ANIM", Function(a) World.IsPlayingAnim(Ent(Of HandleObject)(a, 0), CStr(a(2)), CStr(a(1))))
            Add("SET_OBJECT_INITIAL_ROTATION_VELOCITY", Sub(a) Ent(Of HandleObject)(a, 0).angVel = New Vector3(CSng(Helper.RadianToDegree(Num(a, 1))), CSng(Helper.RadianToDegree(Num(a, 2))), CSng(Helper.RadianToDegree(Num(a, 3)))))

            Add("SET_ANIM_GROUP_FOR_CHAR", Sub(a) Ent(Of Ped)(a, 0).animGroup = CStr(a(1)))
            Add("GET_ANIM_GROUP_FROM_CHAR", Function(a) Ent(Of Ped)(a, 0).animGroup)

            Add("SET_OBJECT_RECORDS_COLLISIONS", Sub(a)
                                                     Dim e As HandleObject = Ent(Of HandleObject)(a, 0)
                                                     e.recordCollisions = CBool(a(1))
                                                     e.hasCollided = False
                                                 End Sub)
            Add("HAS_OBJECT_COLLIDED_WITH_ANYTHING", Function(a) Ent(Of HandleObject)(a, 0).hasCollided)
            Add("DAMAGE_CAR", Sub(a) Ent(Of Vehicle)(a, 0).Health -= CInt(Num(a, 5)))
            Add("GET_SOUND_ID", Function(a)
                                    soundIds += 1
                                    Return soundIds
                                End Function)

            ' weapons
            Add("IS_CHAR_ARMED", Function(a) Ent(Of Ped)(a, 0).Weapons.CurrentType <> Weapon.Unarmed)
            Add("GIVE_DELAYED_WEAPON_TO_CHAR", Sub(a)
                                                   Dim p As Ped = Ent(Of Ped)(a, 0)
                                                   p.Weapons(CType(CInt(a(1)), Weapon)).Ammo = CInt(a(2))
                                                   p.Weapons.CurrentType = CType(CInt(a(1)), Weapon)
                                               End Sub)
            ' the weapon models that getPedWeaponConfig looks up: the stand-in knows the glock's and the
            ' grenade's, any other weapon has no model
            Add("GET_WEAPONTYPE_MODEL", Sub(a)
                                            Select Case CType(CInt(a(0)), Weapon)
                                                Case Weapon.Handgun_Glock : SetOut(a, 1, New Model("w_glock"))
                                                Case Weapon.Thrown_Grenade : SetOut(a, 1, New Model("w_grenade"))
                                                Case Else : SetOut(a, 1, New Model(0))
                                            End Select
                                        End Sub)
        End Sub

        Private Sub SetSpeed(ByVal an As PlayingAnim, ByVal speed As Single)
            If an Is Nothing Then Return
            Dim t As Double = an.CurrentTime()
            an.Speed = speed
            an.SetTime(t)
        End Sub
    End Module

End Namespace
