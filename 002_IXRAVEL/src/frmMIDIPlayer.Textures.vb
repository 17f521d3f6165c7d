' Creates the Direct3D device on pbxMain and a font, then paints small GDI+ bitmaps and uploads
' each one as a managed texture. White keys use strips Note21.Width wide and black keys use strips
' Note22.Width wide, each with six colored variants. The note-on and hit textures are vertical
' gradients as tall as pbxMain, and a background texture draws guide lines at white-key positions
' read from the controls in panKey. Every upload first tries Texture.FromBitmap and falls back to
' TextureLoader.FromStream through FromBmpToStream. Last, it fills arrayNoteKeyInfo with each
' key's position, color and width, so panKey's layout must be final before this runs.
Option Explicit On
Imports System.Windows.Forms.ScrollBar
Imports Microsoft.DirectX.Direct3D
Imports D3D = Microsoft.DirectX.Direct3D
Partial Public Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must run after panKey holds controls named Note21 to Note108 and after _textureWhite,
    ''' _textureBlack and _textureDamperPedal are allocated, because it reads key positions and
    ''' writes into those arrays by index. Each call builds a new device, and every texture made
    ''' here belongs to that device.
    ''' </summary>
    Private Sub CreatTexture()
        Dim c As Color
        Dim r As Single
        Dim A1 As Byte
        Dim R1 As Byte
        Dim G1 As Byte
        Dim B1 As Byte
        Dim x As Integer
        Dim Bmp As Bitmap
        Dim Gra2d As Graphics
        Dim y As Integer
        ' The present parameters must be ready before the device is built, since the constructor
        ' below reads _presentParameters. The device renders into pbxMain's window and processes
        ' vertices in software.
        _InitPresentParams()
        _device = New Device(0, DeviceType.Hardware, pbxMain.Handle, CreateFlags.SoftwareVertexProcessing, New PresentParameters() {_presentParameters})
        ' The Direct3D font is bound to a device, so it can only be created once _device exists.
        _Font = New Microsoft.DirectX.Direct3D.Font(_device, New System.Drawing.Font("Times New Roman", 9))
        'N21w
        Bmp = New Bitmap(Note21.Width, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)
        Gra2d.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

        ' Makes one strip per slot of _textureWhite, each 1 pixel tall and a white key wide.
        ' Indices 0 to 5 get colored gradients; any higher index matches no Case and stays plain
        ' white.
        For y = 0 To _textureWhite.Length - 1
            ' The same bitmap is reused for every index, and clearing it keeps one strip's pixels
            ' from leaking into the next.
            Gra2d.Clear(Color.White)

            Select Case y
                Case 0
                    For x = 0 To Note21.Width - 1
                        ' Each column x gets a 1-pixel line. The first HSBToColor argument is
                        ' fixed per case, the second rises 0.02 per column, and the third falls
                        ' 0.01 every fifth of the key width. With Note21.Width = 20, x = 7 gives
                        ' 0.34, and CInt(7 / 4) = 2 gives 0.85 - 0.02 = 0.83.
                        Gra2d.DrawLine(New Pen(HSBToColor(211, 0.2 + (x * 0.02), 0.85 - CInt(x / (Note21.Width / 5)) * 0.01), 1), x, 0, x, 1)
                    Next
                Case 1
                    For x = 0 To Note21.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(92, 0.3 + (x * 0.02), 0.75 - CInt(x / (Note21.Width / 5)) * 0.01), 1), x, 0, x, 1)
                    Next
                Case 2
                    For x = 0 To Note21.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(359, 0.3 + (x * 0.02), 0.85 - CInt(x / (Note21.Width / 5)) * 0.01), 1), x, 0, x, 1)
                    Next
                Case 3
                    For x = 0 To Note21.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(36, 0.5 + (x * 0.02), 0.95 - CInt(x / (Note21.Width / 5)) * 0.01), 1), x, 0, x, 1)
                    Next
                Case 4
                    For x = 0 To Note21.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(295, 0.2 + (x * 0.02), 0.8 - CInt(x / (Note21.Width / 5)) * 0.01), 1), x, 0, x, 1)
                    Next
                Case 5
                    For x = 0 To Note21.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(55, 0.4 + (x * 0.02), 0.95 - CInt(x / (Note21.Width / 5)) * 0.01), 1), x, 0, x, 1)
                    Next
            End Select

            ' If FromBitmap throws, the bitmap is reloaded through a stream with its own width and
            ' height, one mip level, no usage flags and Format.Unknown so the format comes from
            ' the image data. It also uses no filtering and a color key of 0. Both paths use the
            ' managed pool, which Direct3D restores by itself after a device reset.
            Try
                _textureWhite(y) = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
            Catch ex As Exception
                _textureWhite(y) = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, Microsoft.DirectX.Direct3D.Filter.None, Microsoft.DirectX.Direct3D.Filter.None, 0)
            End Try

        Next
        'N22b
        Bmp = New Bitmap(Note22.Width, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)
        Gra2d.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

        ' Black-key strips use the narrower Note22.Width and their own six color sets, with the
        ' same clear-per-index rule.
        For y = 0 To _textureBlack.Length - 1
            Gra2d.Clear(Color.White)

            Select Case y
                Case 0
                    For x = 0 To Note22.Width - 1
                        ' Here the third argument drops 0.01 on every column rather than every
                        ' fifth of the width. With Note22.Width = 12, the last column x = 11 gives
                        ' 0.45 + 0.22 = 0.67 and 0.7 - 0.11 = 0.59.
                        Gra2d.DrawLine(New Pen(HSBToColor(214, 0.45 + (x * 0.02), 0.7 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 1
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(92, 0.4 + (x * 0.02), 0.9 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 2
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(359, 0.6 + (x * 0.02), 0.9 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 3
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(30, 0.75 + (x * 0.02), 0.95 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 4
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(289, 0.2 + (x * 0.02), 0.6 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 5
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(54, 0.75 + (x * 0.02), 0.9 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
            End Select

            Try
                _textureBlack(y) = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, D3D.Pool.Managed)
            Catch ex As Exception
                _textureBlack(y) = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
            End Try

        Next

        'Damper 22b
        Bmp = New Bitmap(Note22.Width, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        ' Damper-pedal strips repeat the black-key colors exactly, on a fresh Note22.Width bitmap
        ' without antialiasing.
        Gra2d = Graphics.FromImage(Bmp)

        ' The loop runs to _textureBlack.Length, so _textureDamperPedal needs at least that many
        ' slots. There is no Clear here, so an index past 5 would keep the previous index's
        ' columns.
        For y = 0 To _textureBlack.Length - 1

            Select Case y
                Case 0
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(214, 0.45 + (x * 0.02), 0.7 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 1
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(92, 0.4 + (x * 0.02), 0.9 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 2
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(359, 0.6 + (x * 0.02), 0.9 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 3
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(30, 0.75 + (x * 0.02), 0.95 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 4
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(289, 0.2 + (x * 0.02), 0.6 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
                Case 5
                    For x = 0 To Note22.Width - 1
                        Gra2d.DrawLine(New Pen(HSBToColor(54, 0.75 + (x * 0.02), 0.9 - (x * 0.01)), 1), x, 0, x, 1)
                    Next
            End Select

            Try
                _textureDamperPedal(y) = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, D3D.Pool.Managed)
            Catch ex As Exception
                _textureDamperPedal(y) = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
            End Try

        Next

        'Note On
        'W
        Bmp = New Bitmap(Note21.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        ' Note-on and hit textures are pbxMain.Height tall, so one texture spans a full column of
        ' the view.
        Gra2d = Graphics.FromImage(Bmp)

        ' r scales a row number into 0 to 255 and is reused by every gradient below, which holds
        ' only because each of them is also pbxMain.Height tall. Storing a Single in a Byte rounds
        ' it: with height 500, row 100 gives 100 * 0.51 = 51.
        r = 255 / Bmp.Height
        R1 = 0
        B1 = 255
        ' Each row is drawn once and independently, so the loop direction changes nothing. Row 0
        ' ends up fully transparent and the bottom rows approach alpha 255, with green rising
        ' alongside alpha toward an opaque cyan.
        For y = Bmp.Height To 0 Step -1
            A1 = y * r
            G1 = y * r
            ' Color.FromArgb takes alpha, red, green and blue. Here red is 0, blue is 255 and green
            ' rises with alpha.
            c = Color.FromArgb(A1, R1, G1, B1)
            ' A 1-pixel pen across the full width fills the whole row with a single color.
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note21.Width, y)
        Next
        Try
            _textureWhiteNoteOn = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, D3D.Pool.Managed)
        Catch ex As Exception
            _textureWhiteNoteOn = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        'W orange
        Bmp = New Bitmap(Note21.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)

        B1 = 0
        For y = Bmp.Height To 0 Step -1
            A1 = y * r
            ' Orange scales each channel by its own bottom value instead of by r. With height 500,
            ' row 100 gives red 239 * 100 / 500 = 47.8, stored as 48, green 36.4 stored as 36,
            ' blue 19.6 stored as 20, and alpha 51.
            R1 = y * 239 / Bmp.Height
            G1 = y * 182 / Bmp.Height
            B1 = y * 98 / Bmp.Height
            c = Color.FromArgb(A1, R1, G1, B1)
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note21.Width, y)
        Next
        Try
            _textureWhiteOrangeHit = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureWhiteOrangeHit = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        'W yellow
        Bmp = New Bitmap(Note21.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)

        B1 = 0
        For y = Bmp.Height To 0 Step -1
            ' For yellow, red and green climb with alpha while blue stays 0, so the bottom row is
            ' opaque 255, 255, 0.
            A1 = y * r
            R1 = y * r
            G1 = y * r
            c = Color.FromArgb(A1, R1, G1, B1)
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note21.Width, y)
        Next
        Try
            _textureWhiteYellowHit = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureWhiteYellowHit = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        'W red
        Bmp = New Bitmap(Note21.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)

        G1 = 0
        B1 = 0
        For y = Bmp.Height To 0 Step -1
            A1 = y * r
            ' Only red follows alpha here, with green and blue held at 0, so the bottom row is
            ' opaque pure red.
            R1 = y * r
            c = Color.FromArgb(A1, R1, G1, B1)
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note21.Width, y)
        Next
        Try
            _textureWhiteRedHit = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureWhiteRedHit = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        'b 
        R1 = 0
        ' Blue goes back to 255 because the hit loops left it at 0, and red is pinned to 0. This
        ' makes the black-key note-on the same ramp as the white-key one, with only alpha and
        ' green varying.
        B1 = 255
        Bmp = New Bitmap(Note22.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)
        ' The same ramp as the white-key note-on, only Note22.Width wide.
        For y = Bmp.Height To 0 Step -1
            A1 = y * r
            G1 = y * r
            c = Color.FromArgb(A1, R1, G1, B1)
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note22.Width, y)
        Next
        Try
            _textureBlackNoteOn = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureBlackNoteOn = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        'b orange
        Bmp = New Bitmap(Note22.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)

        B1 = 0
        For y = Bmp.Height To 0 Step -1
            A1 = y * r
            ' The same orange as the white-key hit: 239, 182 and 98 at the bottom.
            R1 = y * 239 / Bmp.Height
            G1 = y * 182 / Bmp.Height
            B1 = y * 98 / Bmp.Height
            c = Color.FromArgb(A1, R1, G1, B1)
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note22.Width, y)
        Next
        Try
            _textureBlackOrangeHit = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureBlackOrangeHit = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try


        'b yellow
        Bmp = New Bitmap(Note22.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)

        ' Green is set before red here, but both equal alpha, so their order does not matter.
        B1 = 0
        For y = Bmp.Height To 0 Step -1
            A1 = y * r
            G1 = y * r
            R1 = y * r
            c = Color.FromArgb(A1, R1, G1, B1)
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note22.Width, y)
        Next
        Try
            _textureBlackYellowHit = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureBlackYellowHit = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        'b red
        Bmp = New Bitmap(Note22.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)

        G1 = 0
        B1 = 0
        ' The black-key red hit uses a ramp identical to the white-key red hit.
        For y = Bmp.Height To 0 Step -1
            A1 = y * r
            R1 = y * r
            c = Color.FromArgb(A1, R1, G1, B1)
            Gra2d.DrawLine(New Pen(c, 1), 0, y, Note22.Width, y)
        Next
        Try
            _textureBlackRedHit = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureBlackRedHit = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try


        'back
        Bmp = New Bitmap(pbxMain.Width, pbxMain.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        ' A fresh bitmap the size of pbxMain. Only lines at white-key positions are drawn onto it,
        ' and everything else is left untouched.
        Gra2d = Graphics.FromImage(Bmp)

        For y = 21 To 108
            ' StrWhite holds the white-key MIDI numbers from 21 to 108. Every entry ends in a
            ' comma, so searching for y & "," matches whole entries, and within 21 to 108 no
            ' number's text is the tail of another entry. A range starting below 10 would break
            ' this, since "1," occurs inside "21,".
            If StrWhite.IndexOf(y & ",") >= 0 Then
                ' In MIDI numbering, y Mod 12 = 0 is a C and y Mod 12 = 5 is an F. A C gets a
                ' key-wide colored band, an F gets a 1-pixel red line at its left edge, and every
                ' other white key gets a 1-pixel white line.
                If y Mod 12 = 0 Then

                    ' C keys below middle C are blue of rising
                    ' strength: y = 24, 36, 48 give blue 100, 135, 170. Middle C (60) is pure
                    ' blue. Higher C keys add equal red and green with blue at 255: y = 72 gives
                    ' 70, y = 108 gives 175.
                    Select Case y \ 12
                        Case Is < 5
                            R1 = 0
                            G1 = R1
                            B1 = 100 + (y \ 12 - 2) * 35
                        Case 5
                            R1 = 0
                            G1 = 0
                            B1 = 255
                        Case Is > 5
                            R1 = 70 + (y \ 12 - 6) * 35
                            G1 = R1
                            B1 = 255
                    End Select

                    ' The band is centered at Left - 1 plus half the key width, and the pen is a
                    ' full key wide, so the band covers the key. With Left = 100 and width 20, x =
                    ' 109 and the band spans about 99 to 119. Controls are looked up by name, so a
                    ' missing NoteN returns Nothing and .Left throws.
                    Gra2d.DrawLine(New Pen(Color.FromArgb(255, R1, G1, B1), Note21.Width), panKey.Controls("Note" & y).Left - 1 + CInt(Note21.Width / 2), 0, panKey.Controls("Note" & y).Left - 1 + CInt(Note21.Width / 2), pbxMain.Height)
                ElseIf y Mod 12 = 5 Then

                    Gra2d.DrawLine(New Pen(Color.FromArgb(255, 255, 0, 0), 1), panKey.Controls("Note" & y).Left - 1, 0, panKey.Controls("Note" & y).Left - 1, pbxMain.Height)
                Else
                    Gra2d.DrawLine(New Pen(Color.White, 1), panKey.Controls("Note" & y).Left - 1, 0, panKey.Controls("Note" & y).Left - 1, pbxMain.Height)
                End If
                ' Keys only draw their left boundary, so the highest key, with no white key above
                ' it, also gets a closing line at its right edge.
                If y = 108 Then
                    Gra2d.DrawLine(New Pen(Color.White, 1), panKey.Controls("Note" & y).Left + Note21.Width - 1, 0, panKey.Controls("Note" & y).Left + Note21.Width - 1, pbxMain.Height)
                End If
            End If
        Next

        Try
            _textureBack = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureBack = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        ' The bar-line texture is a single row, and the 20-pixel pen centered on row 0 fills it
        ' with white at alpha 180.
        Bmp = New Bitmap(pbxMain.Width, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)
        Gra2d.DrawLine(New Pen(Color.FromArgb(180, 255, 255, 255), 20), 0, 0, pbxMain.Width, 0)
        Try
            _textureBarLine = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureBarLine = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try

        ' The bitmap is twenty rows tall, but the 20-pixel pen is centered on row 0. Roughly the
        ' top half gets light blue at alpha 200, and the lower rows stay transparent.
        Bmp = New Bitmap(pbxMain.Width, 20, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Gra2d = Graphics.FromImage(Bmp)
        Gra2d.DrawLine(New Pen(Color.FromArgb(200, 135, 206, 235), 20), 0, 0, pbxMain.Width, 0)
        Try
            _textureArrive = Microsoft.DirectX.Direct3D.Texture.FromBitmap(_device, Bmp, 0, Pool.Managed)
        Catch ex As Exception
            _textureArrive = TextureLoader.FromStream(_device, FromBmpToStream(Bmp), Bmp.Width, Bmp.Height, 1, 0, Microsoft.DirectX.Direct3D.Format.Unknown, Pool.Managed, D3D.Filter.None, D3D.Filter.None, 0)
        End Try


        ' Sized to 88 entries where index y stands for MIDI note y + 21, so 0 to 87 covers 21 to
        ' 108. Preserve keeps existing entries if the array already exists.
        ReDim Preserve arrayNoteKeyInfo(87)
        For y = 0 To 87
            ' x is the key control's left edge shifted 2 pixels left. The white flag uses the same
            ' comma-terminated StrWhite search as the background texture, and the width follows
            ' from that flag.
            arrayNoteKeyInfo(y).x = panKey.Controls("Note" & (y + 21)).Left - 2
            If StrWhite.IndexOf((y + 21) & ",") >= 0 Then
                arrayNoteKeyInfo(y).white = True
                arrayNoteKeyInfo(y).width = Note21.Width
            Else
                arrayNoteKeyInfo(y).white = False
                arrayNoteKeyInfo(y).width = Note22.Width
            End If
        Next
    End Sub
End Class
