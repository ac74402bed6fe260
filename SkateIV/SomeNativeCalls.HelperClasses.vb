' Provides helper classes nested in the script: a sound player that drives either MCI command
' strings or an NAudio-based player, a wrapper that alternates two such players so a loop restarts
' without a gap, a timed on-screen message, a shaded text drawer and a weapon data record. The
' sound player picks its backend once in the constructor from the script's ini file, and every
' later call branches on that choice. Every sound method returns early, or returns 0, while
' bWorking is false. Looping is not done by either backend: the caller must invoke loopTick every
' game tick, which restarts the sound when its position nears the length cached at construction.
' TDisplayMsg likewise depends on Tick being called from a graphics event, and it hands the
' drawing to drawTextWithEffect.
Partial Public Class SomeNativeCalls
    Inherits GTA.Script

    Partial Public Class NIBSoundPlayer
        Public sAlias As String
        ''' <summary>
        ''' Set only once a backend has opened the file; every public method checks it first, so a
        ''' failed load turns the player into a no-op.
        ''' </summary>
        Private bWorking As Boolean = False
        ''' <summary>
        ''' Remembers that looping was requested, so resumeSound can restore loopingSound after
        ''' pauseSound clears it.
        ''' </summary>
        Private loopSound As Boolean = False
        Private loopingSound As Boolean = False
        ''' <summary>
        ''' Cached by the constructor; loopTick compares the position against this value instead of
        ''' querying the length each tick.
        ''' </summary>
        Public lenght As Integer
        Private nPlayer As NAudioPlayer
        Private bUseNaudio2 As Boolean = True
        ''' <summary>
        ''' Receives the MCI status reply, so it is filled with 128 spaces before each call to give
        ''' the native call room to write.
        ''' </summary>
        Private start_pos As String

        'sfile = original wav filename 
        'pAlias = the new unique name for the sound
        Public Sub New(ByVal sFile As String, ByVal pAlias As String)
            'does the sound actually exist?
            If IO.File.Exists(sFile) = False Then Throw New Exception("File not found: " & sFile)

            ' Any failure in here, including the ini handling or a missing alias list, is
            ' swallowed, which leaves bWorking false and the player silent.
            Try
                Dim iniFileName As String = IO.Path.GetFileName(Reflection.Assembly.GetExecutingAssembly().GetName().Name)
                ' Drops the last four characters of the assembly name and adds ".ini", so a name
                ' like "Abc.net" becomes "Abc.ini"; a name shorter than four characters throws and
                ' ends up in the outer Catch.
                iniFileName = iniFileName.Substring(0, iniFileName.Length - 4) & ".ini"
                Dim iniConfig = New CustomIniFile(".\Scripts\" & iniFileName)

                ' Both branches write "0" when the key is empty, so on a fresh ini the read below
                ' yields MCI mode unless the user sets it to "1".
                If iniConfig.ReadINI("bUseNaudio2", "general", "") = "" Then
                    Dim vecOSVer As Version
                    vecOSVer = Environment.OSVersion.Version
                    If vecOSVer.Major >= 6 AndAlso vecOSVer.Minor >= 1 Then
                        'If windows 7 or newer
                        iniConfig.WriteINI("bUseNaudio2", "general", "0")
                    Else
                        iniConfig.WriteINI("bUseNaudio2", "general", "0")
                    End If
                End If

                'Does the user prefer MCI sounds over XAudio2?
                bUseNaudio2 = iniConfig.ReadINI("bUseNaudio2", "general", "1") = "1"

                If iniConfig.ReadINI("NAudioVolume", "general", "") = "" Then
                    iniConfig.WriteINI("NAudioVolume", "general", "1.5")
                End If
                Dim nA2DefaultVolume As Double
                ' An unparsable volume is replaced by 1.5 both in memory and in the file, so the
                ' bad value is not read again.
                If Not Double.TryParse(iniConfig.ReadINI("NAudioVolume", "general", "1.5"), nA2DefaultVolume) Then
                    nA2DefaultVolume = 1.5
                    iniConfig.WriteINI("NAudioVolume", "general", "1.5")
                End If

                If bUseNaudio2 = False Then
                    'is the alias unique 
                    If NIBSoundAliasList.Contains(pAlias) = True Then Throw New Exception("Alias already exists: " & pAlias)

                    Me.sAlias = pAlias
                    ' From here on the alias names this device in every MCI command, which is why
                    ' a duplicate alias is rejected just above.
                    Call mciSendString(("Open """ & sFile & """ alias " & pAlias), 0, 0, 0)
                    bWorking = True
                Else
                    Try
                        nPlayer = New NAudioPlayer(sFile)
                        nPlayer.setVolume(nA2DefaultVolume)
                        bWorking = True
                    Catch
                        GTA.Game.Console.Print("Error loading NAudio player")
                    End Try
                End If

                NIBSoundAliasList.Add(sAlias)
                ' With MCI this goes through getLength's status query, so it needs the device to
                ' be open already; if the query fails the length is 0.
                Me.lenght = Me.getLength

            Catch
            End Try
        End Sub

        'play the sound, we can call PLAY over the top of itself without worry (it will be interrupted anyway)
        Public Sub play(Optional ByVal bFromBeginning As Boolean = True)
            If bWorking = False Then Exit Sub

            If bUseNaudio2 = True Then
                nPlayer.play(bFromBeginning)
            Else
                If bFromBeginning = True Then _
Call mciSendString(("seek " & Me.sAlias & " to start"), 0, 0, 0)
                Call mciSendString(("play " & sAlias), 0, 0, 0)
            End If
            ' Calling play after playLooping therefore cancels looping.
            loopSound = False
            loopingSound = False
        End Sub

        'fires a loop event which will loop the sound (retriggers the sound at (length - looptime))
        Public Sub playLooping(Optional ByVal bFromBeginning As Boolean = True)

            If bWorking = False Then Exit Sub

            If bUseNaudio2 = True Then
                nPlayer.play(bFromBeginning)
            Else
                If bFromBeginning = True Then _
Call mciSendString(("seek " & Me.sAlias & " to start"), 0, 0, 0)

                Call mciSendString(("play " & sAlias), 0, 0, 0)

            End If
            ' The MCI backend has no loop flag of its own, so looping exists only through these
            ' flags and loopTick.
            loopSound = True
            loopingSound = True

        End Sub

        'returns the track length of the sound
        Public Function getLength() As Integer
            If bWorking = False Then Return 0

            If bUseNaudio2 = True Then Return nPlayer.length

            Try
                Dim rString As String = Space(128)
                Call mciSendString(("status " & Me.sAlias & " length"), rString, 128, 0)
                ' Integer.Parse on the trimmed reply throws if the reply is not a number, and the
                ' Catch turns that into 0.
                getLength = Integer.Parse(rString.Trim)
            Catch
                Return 0
            End Try
        End Function

        Public Function getPosition() As Integer
            If bWorking = False Then Return 0

            If bUseNaudio2 = True Then Return nPlayer.getPosition()

            Try

                start_pos = Space(128)
                ' Sets the time format before every position query so the value is read in
                ' milliseconds.
                Call mciSendString(("set " & Me.sAlias & " time format milliseconds"), 0, 0, 0)
                Call mciSendString(("status " & Me.sAlias & " position"), start_pos, 128, 0)

                getPosition = Integer.Parse(start_pos.Trim)

            Catch
                Return 0
            End Try
        End Function

        ' sample: soundplayer.looptick() call every tick
        Public Sub loopTick()
            If bWorking = False Then Exit Sub

            If loopingSound = True Then
                ' Restarts once the position is within 15 of the length: with lenght 4000 and
                ' position 3990, 3990 − 4000 = −10, which is greater than −15, so playLooping
                ' starts the sound again from the beginning and keeps both loop flags set.
                If (getPosition() - lenght) > -15 Then Me.playLooping()
            End If

        End Sub

        Public Sub stopSound()
            'stop - we can use this to stop a sound
            If bWorking = False Then Exit Sub
            loopSound = False
            loopingSound = False

            If bUseNaudio2 = True Then
                nPlayer.stopPlay()
            Else
                Call mciSendString(("stop " & sAlias), 0, 0, 0)
            End If
        End Sub

        Public Sub pauseSound()
            'pause 
            If bWorking = False Then Exit Sub

            If bUseNaudio2 = True Then
                nPlayer.pausePlay()
            Else
                Call mciSendString(("pause " & sAlias), 0, 0, 0)
            End If
            ' loopSound is kept, so resumeSound can bring looping back.
            loopingSound = False
        End Sub

        Public Sub resumeSound()
            'resume play after pause
            If bWorking = False Then Exit Sub

            If bUseNaudio2 = True Then
                nPlayer.play(False)
            Else
                Call mciSendString("resume " & sAlias, 0, 0, 0)
            End If
            loopingSound = loopSound 'loop if loop flag is set true
        End Sub

        'seeks to the given position in the sound
        Public Sub seek(ByVal iPosition As Integer)
            If bWorking = False Then Exit Sub

            If bUseNaudio2 = True Then
                nPlayer.seek(iPosition)
            Else
                Call mciSendString(("seek " & sAlias & " to " & (iPosition)), 0, 0, 0)
            End If
        End Sub

        'stops and deletes the object.
        Public Sub delete()
            If bWorking = False Then Exit Sub
            ' The MCI path closes the device and frees the alias. In NAudio mode the player and its
            ' file are closed, and the player stops working.
            If bUseNaudio2 = False Then
                Call mciSendString(("close " & sAlias), 0, 0, 0)
                NIBSoundAliasList.Remove(sAlias)
            Else
                nPlayer.Dispose()
                bWorking = False
            End If

            loopingSound = False
            loopSound = False
        End Sub

    End Class

    '#############################################################################
    Public Class TSmoothSoundChange
        ''' <summary>
        ''' The two players hold separate copies of the loop; while one plays its tail, the other
        ''' starts from the beginning.
        ''' </summary>
        Private playerOne As NIBSoundPlayer
        Private playerTwo As NIBSoundPlayer
        Public actualPlayer, oldPlayer As NIBSoundPlayer
        Private bUsingPlayerOne As Boolean = True
        Public looping As Boolean = False

        ''' <summary>
        ''' Must run every tick while looping; when the current player is within timeChange of its
        ''' cached length (default 15, so 3990 for a length of 4000), the roles swap and the other
        ''' player starts from the beginning while the old one finishes.
        ''' </summary>
        Public Sub loopTick(Optional ByVal timeChange As Short = 15)
            If looping = False Then Exit Sub
            If actualPlayer.getPosition > (actualPlayer.lenght - timeChange) Then
                Me.switchPlayer()
                actualPlayer.play(True)
            End If
        End Sub


        Public Sub playLooping(Optional ByVal seekPos As Short = 0)
            actualPlayer.seek(seekPos)
            ' play(False) keeps the position set by the seek; the looping flag is this wrapper's
            ' own, because NIBSoundPlayer.play clears the player's flags.
            actualPlayer.play(False)
            looping = True
        End Sub

        Public Sub stopAll()
            actualPlayer.seek(0)
            actualPlayer.stopSound()
            oldPlayer.seek(0)
            oldPlayer.stopSound()
            looping = False
        End Sub

        Public Sub switchPlayer()
            ' Only moves the references and flips the flag; neither player is stopped, which lets
            ' the old one finish its tail.
            If bUsingPlayerOne = True Then
                actualPlayer = playerTwo
                oldPlayer = playerOne
            Else
                actualPlayer = playerOne
                oldPlayer = playerTwo
            End If
            bUsingPlayerOne = Not bUsingPlayerOne
        End Sub


        Public Sub New(ByVal sFile1 As String, ByVal sFile2 As String, ByVal sAlias1 As String, ByVal sAlias2 As String)
            If sFile2 = "" Then
                ' An empty second file reuses the first, but the aliases must still differ,
                ' because the MCI backend rejects an alias that already exists.
                sFile2 = sFile1
            End If
            playerOne = New NIBSoundPlayer(sFile1, sAlias1)
            playerTwo = New NIBSoundPlayer(sFile2, sAlias2)
            ' Setting the flag false before switchPlayer makes playerOne the actual player and
            ' playerTwo the old one, and leaves bUsingPlayerOne true.
            bUsingPlayerOne = False
            Me.switchPlayer()
        End Sub
    End Class

#Region "display text"
    Public Class TDisplayMsg
        Private sMsg As String = ""
        Private time As Double = 3000
        Private timeCount As Double = 0
        Private bDisplay As Boolean = False
        Private x As Short
        Public bCenter As Boolean = True
        Public YPos As Double = 950

        ''' <summary>
        ''' Restarts the timer on every call, so a new message replaces the current one and gets its
        ''' full display time.
        ''' </summary>
        Public Sub Display(ByVal sMessage As String, Optional ByVal display_time As Double = 3000)
            bDisplay = False
            time = display_time
            timeCount = 0
            sMsg = sMessage & "    " 'store the message and pad it with spaces
            ' Only a message with visible characters is shown; an empty or blank message turns
            ' display off.
            bDisplay = sMsg.Trim.Length > 0
            ' Centres around 840 at about 10 units per character: 20 trimmed characters give 840 −
            ' 100 = 740; the Double result is rounded into the Short.
            x = 840 - (sMsg.Trim.Length / 2 * 10)
        End Sub

        Public Sub Tick(ByVal e As GTA.GraphicsEventArgs)
            If bDisplay = True AndAlso sMsg.Length > 0 AndAlso timeCount < time Then
                ' Counts a fixed 20 per call rather than measured time, so the default 3000 lasts
                ' 150 calls to Tick.
                timeCount = timeCount + 20
                If bCenter = True Then
                    drawTextWithEffect.drawCentered(e.Graphics, sMsg, YPos)
                Else
                    drawTextWithEffect.draw(e.Graphics, sMsg, x, YPos)
                End If

            End If

        End Sub
    End Class

    Private Class TDrawTextWithEffect
        Public backGroundColor As Drawing.Color = Drawing.Color.FromArgb(100, 0, 0, 0)
        Public textShadowColor As Drawing.Color = Drawing.Color.Black
        Public textColor As Drawing.Color = Drawing.Color.FromArgb(255, 200, 200, 200)

        ''' <summary>
        ''' Read once when the object is built, so a later resolution change does not move centred
        ''' text.
        ''' </summary>
        Private w As Double = GTA.Game.Resolution.Width
        Private font As New GTA.Font(20, GTA.FontScaling.FontSize)

        Public Sub drawCentered(ByVal g As GTA.Graphics, ByVal text As String, y As Double)
            ' The 3000-wide band reaches past the screen edges, so the background covers the whole
            ' row for any resolution; the +11 offset and height 29 line the band up with the text,
            ' and both are scaled by height_Coef.
            g.DrawRectangle(w * 0.5, (y + 11) * height_Coef, 3000, 29 * height_Coef, backGroundColor)
            ' The font object is shared by both draw methods, so the effect is set again on every
            ' call.
            font.Effect = GTA.FontEffect.Shadow
            font.EffectColor = textShadowColor
            g.DrawText(text, New Drawing.RectangleF(0, y * height_Coef, w, 30), GTA.TextAlignment.Center, textColor, font)
        End Sub

        Public Sub draw(ByVal g As GTA.Graphics, ByVal text As String, x As Double, y As Double)
            ' Unlike the centred version, this scales x and the band width by width_Coef, using
            ' 840 and 1680 as the reference positions.
            g.DrawRectangle(840 * width_Coef, (y + 11) * height_Coef, 1680 * width_Coef, 29 * height_Coef, backGroundColor)
            font.Effect = GTA.FontEffect.Shadow
            font.EffectColor = textShadowColor
            g.DrawText(text, x * width_Coef, y * height_Coef, textColor, font)
        End Sub
    End Class
#End Region

#Region "mouse"
#End Region

#Region "weapon data"
    ''' <summary>
    ''' Plain per-weapon record; nothing in this class fills or checks its fields.
    ''' </summary>
    Public Class TWeaponsCfg
        Public name As String
        Public sModel As String
        Public mModel As GTA.Model
        Public timeShots As Double
        Public animSet As String
        Public PTFXMuzzle As String
        Public PTFXShell As String
        Public bOk As Boolean
        Public gunDimension As GTA.Vector3
    End Class
#End Region

End Class
