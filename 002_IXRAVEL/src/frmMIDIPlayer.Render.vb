' Draws one frame of a falling-note piano display with Direct3D sprites inside pbxMain: a dimmed
' background, bar lines with bar numbers, key highlights, falling notes with finger labels,
' damper-pedal bars, an arrival line and an optional scrolling staff strip. Bar lines, notes and
' pedals all take their vertical position from the same formula, which compares MidiPlayer.TickNum
' with each sprite's StartTime. In train mode the note loop also pauses playback while an unhit
' note sits at the arrival line and resumes it once none does. Notes that scroll past unscored are
' counted as missed. HSBToColor is a standalone colour helper, and _InitPresentParams fills the
' presentation settings for the device that RenderNote draws with.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts hue (degrees), saturation and brightness (both 0 to 1) to an RGB Color using the
    ''' six-sector HSV formula. Example: H 90, S 1, B 1 gives j 1.5, sector 1, f 0.5, p 0, q 0.5, so
    ''' R 0.5, G 1 and B 0, which becomes (128, 255, 0). A hue of 360 or more, or below 0, matches
    ''' no sector and yields black.
    ''' </summary>
    Private Function HSBToColor(ByVal H As Single, ByVal S As Single, ByVal B As Single) As Color
        Dim R, G, B1 As Double
        Dim vSwitch As Integer
        Dim f, p, q, t As Double

        R = 0 : G = 0 : B1 = 0

        ' With zero saturation every channel equals the brightness, giving a grey.
        If (S = 0.0F) Then
            R = B : G = B : B1 = B
        Else
            Dim j As Double = H / 60.0
            ' Floor gives a whole number, so the implicit conversion to Integer is exact. f is the
            ' fraction within the 60-degree sector.
            vSwitch = Math.Floor(j)
            f = j - vSwitch
            ' p, q and t are the low, falling and rising channel levels for the sector. The Select
            ' then assigns them to R, G and B by sector.
            p = B * (1.0 - S)
            q = B * (1 - S * f)
            t = B * (1 - S * (1 - f))
            Select Case vSwitch
                Case 0
                    R = B
                    G = t
                    B1 = p
                Case 1
                    R = q
                    G = B
                    B1 = p
                Case 2
                    R = p
                    G = B
                    B1 = t
                Case 3
                    R = p
                    G = q
                    B1 = B
                Case 4
                    R = t
                    G = p
                    B1 = B
                Case 5
                    R = B
                    G = p
                    B1 = q
            End Select
        End If
        ' Formatting to two decimals and parsing back uses the same current culture, and CInt then
        ' rounds to the nearest integer with ties going to even. For example, 127.5 becomes 128.
        R = CInt(Double.Parse(String.Format("{0:0.00}", R * 255)))
        G = CInt(Double.Parse(String.Format("{0:0.00}", G * 255)))
        B1 = CInt(Double.Parse(String.Format("{0:0.00}", B1 * 255)))
        ' Clamping keeps each channel in 0 to 255, because Color.FromArgb throws for values
        ' outside that range. That can happen when S or B lies outside 0 to 1.
        If R < 0 Then
            R = 0
        End If
        If R > 255 Then
            R = 255
        End If
        If G < 0 Then
            G = 0
        End If
        If G > 255 Then
            G = 255
        End If
        If B1 < 0 Then
            B1 = 0
        End If
        If B1 > 255 Then
            B1 = 255
        End If
        Return Color.FromArgb(R, G, B1)
    End Function

    ''' <summary>
    ''' Sets up a windowed device that draws into pbxMain. It uses one discarded back buffer and no
    ''' depth buffer, and presents immediately without waiting for vertical sync.
    ''' </summary>
    Protected Sub _InitPresentParams()
        With _presentParameters
            ' With no depth buffer, RenderNote clears only the render target.
            .EnableAutoDepthStencil = False
            .BackBufferCount = 1
            .DeviceWindow = Me.pbxMain
            .PresentationInterval = PresentInterval.Immediate
            .SwapEffect = SwapEffect.Discard
            .Windowed = True
            ' A zero size and Format.Unknown let windowed Direct3D take the back-buffer size from
            ' the window and the format from the current display mode.
            .BackBufferHeight = 0
            .BackBufferWidth = 0
            .BackBufferFormat = Microsoft.DirectX.Direct3D.Format.Unknown
        End With
    End Sub

    ''' <summary>
    ''' Layers are drawn back to front in this order: background, bar lines, key highlights, falling
    ''' notes, pedals, arrival line, then the staff, so later layers cover earlier ones. A single
    ''' Sprite is reused through many Begin/End pairs and is disposed at the end of the frame.
    ''' </summary>
    Private Sub RenderNote()

        Dim spriteNote As Sprite
        Dim noteTexture As Texture
        Dim playPosition As Boolean
        Dim sBarLineInfo As String
        Dim i As Integer

        ' Without a device there is nothing to draw into, so the frame is skipped.
        If IsNothing(_device) Then Return
        With _device
            .Clear(ClearFlags.Target, Color.FromArgb(48, 48, 48), 1.0F, 0)
            Try
                .BeginScene()
            Catch ex As Exception
                ' Nothing can be drawn outside a scene, so this frame is skipped.
                Return
            End Try

            '设置渲染模式
            .SetRenderState(RenderStates.AlphaBlendEnable, True)
            ' Standard alpha blending: the result is source times alpha plus destination times (1
            ' minus alpha).
            .SetRenderState(RenderStates.SourceBlend, Blend.SourceAlpha)
            .SetRenderState(RenderStates.DestinationBlend, Blend.InvSourceAlpha)
            .SetRenderState(RenderStates.AlphaTestEnable, False)
            sBarLineInfo = ""
            .VertexFormat = VertexFormats.Transformed Or VertexFormats.Diffuse
            spriteNote = New Sprite(_device)
            spriteNote.Begin(SpriteFlags.AlphaBlend)
            ' The tint &H80FFFFFF has alpha 0x80, so the background texture blends at about half
            ' strength over the dark grey clear colour.
            spriteNote.Draw2D(_textureBack, New Point(0, 0), 0, New Point(0, 0), &H80FFFFFF)
            spriteNote.End()

            For i = 0 To arrayBarLineSprite.Length - 1
                With arrayBarLineSprite(i)
                    If .show Then
                        If Not spriteNote Is Nothing Then
                            ' Y grows from 0 to the picture height as TickNum reaches StartTime.
                            ' Example: ShowToPlayTime 2000, speed parameter 1, height 600, tick
                            ' 1000 before StartTime gives (-1000 + 2000) / 2000 * 600 = 300,
                            ' halfway down.
                            .position.Y = (((MidiPlayer.TickNum - .StartTime) / MidiPlayer.PlaySpeedParameter + MidiPlayer.ShowToPlayTime) / MidiPlayer.ShowToPlayTime) * pbxMain.Height
                            ' A bar line is hidden once its top (Y minus height) is 25 px below
                            ' the bottom edge. Hidden entries are skipped on later frames.
                            If .position.Y - .height - 25 >= pbxMain.Height Then
                                .show = False
                            End If
                            If .show Then

                                spriteNote.Begin(SpriteFlags.None)
                                spriteNote.Draw2D(_textureBarLine, New Point(0, 0), 0, New Point(0, .position.Y), -1)

                                '绘制BarLine信息
                                With IXRAVELMidiInfo.MidiInfo
                                    ' The first bar always shows its Time1/Time2 label. A later
                                    ' bar shows it only when either value differs from the
                                    ' previous bar's, so the label appears only where it changes.
                                    If arrayBarLineSprite(i).eventID = 0 Then
                                        sBarLineInfo = "    " & .BarLine(arrayBarLineSprite(i).eventID).Time1 & "/" & .BarLine(arrayBarLineSprite(i).eventID).Time2 & " 拍"
                                    Else
                                        If .BarLine(arrayBarLineSprite(i).eventID).Time1 <> IXRAVELMidiInfo.MidiInfo.BarLine(arrayBarLineSprite(i).eventID - 1).Time1 Or .BarLine(arrayBarLineSprite(i).eventID).Time2 <> IXRAVELMidiInfo.MidiInfo.BarLine(arrayBarLineSprite(i).eventID - 1).Time2 Then
                                            sBarLineInfo = "    " & .BarLine(arrayBarLineSprite(i).eventID).Time1 & "/" & .BarLine(arrayBarLineSprite(i).eventID).Time2 & " 拍"
                                        Else
                                            sBarLineInfo = ""
                                        End If
                                    End If
                                    ' The bar number is printed counted from 1, followed by the
                                    ' optional label.
                                    _Font.DrawText(spriteNote, arrayBarLineSprite(i).eventID + 1 & sBarLineInfo, 6, -15, Color.White)
                                End With
                                spriteNote.End()
                            End If
                        Else
                            arrayBarLineSprite(i).show = False
                        End If
                    End If
                End With
            Next

            For i = 0 To arrayNoteOnSprite.Length - 1
                With arrayNoteOnSprite(i)
                    If .show Then
                        ' The texture depends on the key colour and hitType. Values 5, 4 and 3
                        ' each have their own hit texture, and any other value uses the plain
                        ' note-on texture.
                        If arrayNoteOnSprite(i).white Then
                            If arrayNoteOnSprite(i).hitType = 5 Then
                                noteTexture = _textureWhiteRedHit
                            ElseIf arrayNoteOnSprite(i).hitType = 4 Then
                                noteTexture = _textureWhiteYellowHit
                            ElseIf arrayNoteOnSprite(i).hitType = 3 Then
                                noteTexture = _textureWhiteOrangeHit
                            Else

                                noteTexture = _textureWhiteNoteOn
                            End If
                        Else
                            If arrayNoteOnSprite(i).hitType = 5 Then
                                noteTexture = _textureBlackRedHit
                            ElseIf arrayNoteOnSprite(i).hitType = 4 Then
                                noteTexture = _textureBlackYellowHit
                            ElseIf arrayNoteOnSprite(i).hitType = 3 Then
                                noteTexture = _textureBlackOrangeHit
                            Else

                                noteTexture = _textureBlackNoteOn
                            End If
                        End If
                        spriteNote.Begin(SpriteFlags.None)
                        ' Highlights sit at Y 0 along the top. The 2 px cut from the width and the
                        ' +2 X offset leave a gap between neighbouring keys.
                        spriteNote.Draw2D(noteTexture, _
                                          New Rectangle(0, 0, .width - 2, .height), _
                                          New Size(.width - 2, .height), _
                                          New Point(.position.X + 2, 0), _
                                          -1)
                        spriteNote.End()
                    End If
                End With
            Next
            ' Starts true; any unhit note held at the arrival line clears it. The check after the
            ' pedal loop then resumes a paused player only when it is still true.
            playPosition = True
            For i = 0 To arraySprite.Length - 1
                If i <= arraySprite.Length - 1 Then
                    If arraySprite(i).show Then
                        arraySprite(i).position.Y = (((MidiPlayer.TickNum - arraySprite(i).StartTime) / MidiPlayer.PlaySpeedParameter + MidiPlayer.ShowToPlayTime) / MidiPlayer.ShowToPlayTime) * pbxMain.Height

                        If MidiPlayer.TrainMode Then
                            Select Case MidiPlayer.PlayStatus
                                ' Stopped, status 4 and status 3 leave playback alone.
                                Case MidiPlayStatus.Stopped, 4
                                Case MidiPlayStatus.Playing
                                    ' While playing, a note whose lower edge is within 5 px of the
                                    ' bottom and whose hitType is still 1 or less pauses playback
                                    ' until it is hit.
                                    If Math.Abs(arraySprite(i).position.Y - pbxMain.Height) <= 5 Then
                                        If arraySprite(i).hitType <= 1 Then
                                            MidiPlayer.PlayStatus = MidiPlayStatus.Paused
                                            playPosition = False
                                        End If
                                    End If
                                Case MidiPlayStatus.Paused
                                    ' While paused, such a note between 0 and 10 px above the
                                    ' bottom keeps the pause in place.
                                    If pbxMain.Height - arraySprite(i).position.Y <= 10 And pbxMain.Height - arraySprite(i).position.Y >= 0 Then
                                        If arraySprite(i).show Then
                                            If arraySprite(i).hitType <= 1 Then
                                                playPosition = False
                                            End If
                                        End If
                                    End If
                                Case 3
                            End Select
                        End If

                        If i <= arraySprite.Length - 1 Then
                            If arraySprite(i).show Then
                                spriteNote.Begin(SpriteFlags.None)
                                With IXRAVELMidiInfo.MidiInfo
                                    With .TrackInfo(arraySprite(i).trackID)
                                        If arraySprite(i).white Then
                                            ' position.Y is the note's lower edge, and the height
                                            ' is passed negated; the removal tests below treat Y
                                            ' minus height as the top. The note texture is chosen
                                            ' by the track's colour index.
                                            spriteNote.Draw2D(_textureWhite(.color), New Rectangle(0, 0, arraySprite(i).width - 2, -arraySprite(i).height), New Size(arraySprite(i).width - 2, -arraySprite(i).height), New Point(0, 0), 0, New Point(arraySprite(i).position.X + 2, arraySprite(i).position.Y), Color.White)
                                            ' "0" means no finger label. Single digits 1 to 5 use
                                            ' one offset, and any other text is drawn 3 px further
                                            ' left. A gray copy 1 px down-right of the black text
                                            ' gives a shadow.
                                            If Not (arraySprite(i).fingers = "0") Then
                                                If arraySprite(i).fingers = "1" Or arraySprite(i).fingers = "2" Or arraySprite(i).fingers = "3" Or arraySprite(i).fingers = "4" Or arraySprite(i).fingers = "5" Then
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 7, -14, Color.Gray)
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 6, -15, Color.Black)
                                                Else
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 4, -14, Color.Gray)
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 3, -15, Color.Black)
                                                End If
                                            End If
                                        Else
                                            ' Black-key notes use the black texture set. Their
                                            ' labels sit 3 px left of the white-key positions.
                                            spriteNote.Draw2D(_textureBlack(.color), New Rectangle(0, 0, arraySprite(i).width - 2, -arraySprite(i).height), New Size(arraySprite(i).width - 2, -arraySprite(i).height), New Point(0, 0), 0, New Point(arraySprite(i).position.X + 2, arraySprite(i).position.Y), -1)

                                            If Not (arraySprite(i).fingers = "0") Then
                                                If arraySprite(i).fingers = "1" Or arraySprite(i).fingers = "2" Or arraySprite(i).fingers = "3" Or arraySprite(i).fingers = "4" Or arraySprite(i).fingers = "5" Then
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 4, -14, Color.Gray)
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 3, -15, Color.Black)
                                                Else
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 1, -14, Color.Gray)
                                                    _Font.DrawText(spriteNote, arraySprite(i).fingers, 0, -15, Color.Black)
                                                End If
                                            End If
                                        End If
                                    End With
                                End With
                                spriteNote.End()
                            End If
                        End If
                        If i <= arraySprite.Length - 1 Then
                            ' When the lower edge passes 25 px below the bottom, a note still at
                            ' hitType -1 is marked missed. Setting hitType to 0 makes this count
                            ' once: NotPlayCount rises by 1 and NotPlayScore drops by 5.
                            If arraySprite(i).position.Y - 25 >= pbxMain.Height Then
                                '漏拍，开始，超过屏幕范围之后就认定为漏拍，中止音头在屏幕内播放
                                If arraySprite(i).hitType = -1 Then
                                    arraySprite(i).hitType = 0
                                    MidiPlayer.HitedNoteInfo.NotPlayCount += 1
                                    MidiPlayer.HitedNoteInfo.NotPlayScore -= 5
                                End If
                                '漏拍，结束
                                If arraySprite(i).position.Y - arraySprite(i).height - 25 - 300 >= pbxMain.Height Then
                                    CloseNoteSprite(i)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            For i = 0 To arrayDamperPedalSprite.Length - 1
                If i <= arrayDamperPedalSprite.Length - 1 Then
                    If arrayDamperPedalSprite(i).show Then
                        ' Pedal bars use the same timing formula as notes and are tinted by their
                        ' track's colour index.
                        arrayDamperPedalSprite(i).position.Y = (((MidiPlayer.TickNum - arrayDamperPedalSprite(i).StartTime) / MidiPlayer.PlaySpeedParameter + MidiPlayer.ShowToPlayTime) / MidiPlayer.ShowToPlayTime) * pbxMain.Height
                        spriteNote.Begin(SpriteFlags.None)
                        With IXRAVELMidiInfo.MidiInfo
                            With .TrackInfo(arrayDamperPedalSprite(i).trackID)
                                spriteNote.Draw2D(_textureDamperPedal(.color), New Rectangle(0, 0, arrayDamperPedalSprite(i).width - 2, -arrayDamperPedalSprite(i).height), New Size(arrayDamperPedalSprite(i).width - 2, -arrayDamperPedalSprite(i).height), New Point(0, 0), 0, New Point(arrayDamperPedalSprite(i).position.X + 2, arrayDamperPedalSprite(i).position.Y), -1)
                            End With
                        End With
                        spriteNote.End()
                        ' Pedal bars are hidden under the same 25 px rule as bar lines, with no
                        ' scoring.
                        If arrayDamperPedalSprite(i).position.Y - arrayDamperPedalSprite(i).height - 25 >= pbxMain.Height Then
                            arrayDamperPedalSprite(i).show = False
                        End If
                    End If
                End If
            Next
            ' Train mode resumes playback once no unhit note holds the arrival line.
            If MidiPlayer.TrainMode Then
                If playPosition Then
                    If MidiPlayer.PlayStatus = MidiPlayStatus.Paused Then
                        MidiPlayer.PlayStatus = MidiPlayStatus.Playing
                    End If
                End If
            End If
            '绘制“到达线”
            spriteNote.Begin(SpriteFlags.None)
            ' The arrival line is drawn 10 px above the bottom, where the falling notes reach Y
            ' equal to the height.
            spriteNote.Draw2D(_textureArrive, New Point(0, 0), 0, New Point(0, pbxMain.Height - 10), -1)
            spriteNote.End()

            ' The staff strip is drawn only when its background texture exists and ShowStaff is
            ' set. And evaluates both operands.
            If (Not _texttureStaffBackImage Is Nothing) And MidiPlayer.ShowStaff Then
                spriteNote.Begin(SpriteFlags.None)
                spriteNote.Draw2D(_texttureStaffBackImage, New Point(0, 0), 0, New Point(0, 1), -1)
                spriteNote.End()
                spriteNote.Begin(SpriteFlags.None)
                ' The staff's current-position marker sits at one third of the width; integer
                ' division keeps the X whole.
                spriteNote.Draw2D(_texttureStaffArrive, New Point(0, 0), 0, New Point(pbxMain.Width * 1 \ 3, 1), -1)
                spriteNote.End()

                Dim NowBarID As Integer
                With IXRAVELMidiInfo
                    ' The bar being played drives the staff scroll. The first loop below positions
                    ' that bar, and the second places every other bar relative to it.
                    NowBarID = .PlayingBarID
                End With
                Dim intNowBarX As Integer
                Dim intStaffX As Integer
                Dim intStaffLength As Integer
                ' Finds the current bar's sprite and pins it at one third of the width plus the
                ' in-bar offset. If no sprite matches NowBarID, intNowBarX stays 0 and the other bars
                ' are laid out from X 0.
                For i = 0 To arrayBarStaffSprite.Length - 1
                    If arrayBarStaffSprite(i).eventID = NowBarID Then
                        With IXRAVELMidiInfo.MidiInfo
                            ' The X uses floating division; adding GetCurrentBarOffset moves the
                            ' bar left and right within its length.
                            arrayBarStaffSprite(i).position.X = pbxMain.Width * 1 / 3 + GetCurrentBarOffset(.BarLine(arrayBarStaffSprite(i).eventID).BarLineID)
                            arrayBarStaffSprite(i).position.Y = .BarLine(arrayBarStaffSprite(i).eventID).PositionInStaff.Y
                        End With
                        ' The very first bar is shifted 7 px further left.
                        If NowBarID = 0 Then
                            arrayBarStaffSprite(i).position.X = arrayBarStaffSprite(i).position.X - 7
                        End If
                        intNowBarX = arrayBarStaffSprite(i).position.X
                        Exit For
                    End If
                Next
                For i = 0 To arrayBarStaffSprite.Length - 1
                    If arrayBarStaffSprite(i).show Then
                        If Not spriteNote Is Nothing Then
                            ' The current bar keeps the position set in the first loop. Only the
                            ' other bars are moved here.
                            If arrayBarStaffSprite(i).eventID <> NowBarID Then
                                With IXRAVELMidiInfo.MidiInfo
                                    ' Places other bars relative to the current bar's X. Example:
                                    ' intNowBarX 300, current PositionInStaff.X 400 and width 120, bar
                                    ' at 520 with width 100 gives 300 + 120 - 100 + 120 = 440.
                                    arrayBarStaffSprite(i).position.X = intNowBarX + ((.BarLine(arrayBarStaffSprite(i).eventID).PositionInStaff.X - .BarLine(NowBarID).PositionInStaff.X) _
                                    - .BarLine(arrayBarStaffSprite(i).eventID).StaffWidth _
                                    + .BarLine(NowBarID).StaffWidth)
                                    ' Each bar's Y comes from its own PositionInStaff, as for the
                                    ' current bar.
                                    arrayBarStaffSprite(i).position.Y = .BarLine(arrayBarStaffSprite(i).eventID).PositionInStaff.Y
                                End With
                            End If
                            With IXRAVELMidiInfo.MidiInfo
                                ' A bar at or before the current one is hidden once intStaffX drops
                                ' below minus the current bar's width. Example: width 900 gives
                                ' 300; a bar 500 px behind gives -200, hidden if that width is
                                ' 150. Nothing here shows it again.
                                intStaffX = pbxMain.Width * 1 / 3 - (.BarLine(NowBarID).PositionInStaff.X - .BarLine(arrayBarStaffSprite(i).eventID).PositionInStaff.X)
                                intStaffLength = .BarLine(NowBarID).StaffWidth
                            End With
                            If arrayBarStaffSprite(i).eventID <= NowBarID And intStaffX < -intStaffLength Then
                                arrayBarStaffSprite(i).show = False
                            End If
                            If arrayBarStaffSprite(i).show Then
                                With IXRAVELMidiInfo
                                    With .MidiInfo
                                        ' The above-staff image is drawn at the top of the strip
                                        ' (Y 1). The below-staff image is drawn at the bar's own
                                        ' Y. Either may be absent.
                                        If Not .BarLine(arrayBarStaffSprite(i).eventID).AboveStaffTexture Is Nothing Then
                                            spriteNote.Begin(SpriteFlags.None)
                                            spriteNote.Draw2D(.BarLine(arrayBarStaffSprite(i).eventID).AboveStaffTexture, New Point(0, 0), 0, New Point(arrayBarStaffSprite(i).position.X, 1), -1)
                                            spriteNote.End()
                                        End If
                                    End With

                                    With .MidiInfo
                                        If Not .BarLine(arrayBarStaffSprite(i).eventID).BelowStaffTexture Is Nothing Then
                                            spriteNote.Begin(SpriteFlags.None)
                                            spriteNote.Draw2D(.BarLine(arrayBarStaffSprite(i).eventID).BelowStaffTexture, New Point(0, 0), 0, New Point(arrayBarStaffSprite(i).position.X, arrayBarStaffSprite(i).position.Y), -1)
                                            spriteNote.End()
                                        End If
                                    End With
                                End With
                            End If
                        Else
                            arrayBarStaffSprite(i).show = False
                        End If
                    End If
                Next
            End If

            ' The sprite is released every frame; the next call builds a new one.
            spriteNote.Dispose()
            spriteNote = Nothing
            Try
                ' Failures of EndScene and Present are ignored, so this method does not throw from
                ' them and the frame is simply lost.
                .EndScene()
            Catch ex As Exception
            End Try
            Try
                .Present()
            Catch ex As Exception
            End Try
        End With
    End Sub
End Class
