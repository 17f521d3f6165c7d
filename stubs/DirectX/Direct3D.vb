' Stand-in for Microsoft.DirectX.Direct3D (a renderer that can't be had here), written from the callers
' in 002_IXRAVEL/src (frmMIDIPlayer.Layout/.Textures/.Render.vb, frmMain.vb, frmSheetMusicTest.vb, modMain.vb).
' A Device draws with GDI+ into an off-screen bitmap the size of its target window; Present hands
' the finished frame to that window's UI thread, which paints it. Only what the callers use is here.

Namespace Microsoft.DirectX.Direct3D

    Public Enum DeviceType
        Hardware = 1
    End Enum

    <Flags()> Public Enum CreateFlags
        SoftwareVertexProcessing = 32
    End Enum

    Public Enum PresentInterval
        Immediate = 1
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum Format
        Unknown = 0
    End Enum

    Public Enum DepthFormat
        D16 = 80
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
    End Enum

    Public Enum RenderStates
        AlphaBlendEnable = 27
        SourceBlend = 19
        DestinationBlend = 20
        AlphaTestEnable = 15
    End Enum

    Public Enum Blend
        SourceAlpha = 5
        InvSourceAlpha = 6
    End Enum

    <Flags()> Public Enum VertexFormats
        Transformed = 4
        Diffuse = 64
    End Enum

    <Flags()> Public Enum SpriteFlags
        None = 0
        AlphaBlend = 16
    End Enum

    Public Enum Pool
        Managed = 1
    End Enum

    <Flags()> Public Enum Usage
        None = 0
    End Enum

    Public Enum Filter
        None = 1
    End Enum

    ''' <summary>Thrown when no window can be found to present to.</summary>
    Public Class NotAvailableException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PresentParameters
        Public Property EnableAutoDepthStencil As Boolean
        Public Property AutoDepthStencilFormat As DepthFormat
        Public Property BackBufferCount As Integer
        ''' <summary>The window Present paints on; when Nothing, the window whose handle the Device got.</summary>
        Public Property DeviceWindow As Control
        Public Property PresentationInterval As PresentInterval
        Public Property SwapEffect As SwapEffect
        Public Property Windowed As Boolean
        ''' <summary>0 takes the size of the window's client area.</summary>
        Public Property BackBufferHeight As Integer
        Public Property BackBufferWidth As Integer
        Public Property BackBufferFormat As Format
    End Class

    ''' <summary>
    ''' Frames are drawn on whatever thread the caller renders from (a timer thread here) into a back
    ''' bitmap. Present swaps it with the front bitmap and posts one paint to the window's UI thread
    ''' (BeginInvoke, never Invoke), so a busy UI thread only delays frames and a disposed window
    ''' just stops them. All bitmap work is done under one lock held only for single drawing calls.
    ''' GDI+ always blends source-over, which is what the callers' render states ask for.
    ''' </summary>
    Public Class Device
        Implements IDisposable

        Private ReadOnly _sync As New Object
        Private _target As Control
        Private _back, _front As Bitmap
        Private _backGraphics, _frontGraphics As Graphics
        Private _paintPending As Boolean
        Private _disposed As Boolean

        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindowHandle As IntPtr, ByVal behaviorFlags As CreateFlags, ByVal ParamArray presentationParameters() As PresentParameters)
            Dim pp As PresentParameters = Nothing
            If presentationParameters IsNot Nothing AndAlso presentationParameters.Length > 0 Then pp = presentationParameters(0)
            If pp IsNot Nothing Then _target = pp.DeviceWindow
            If _target Is Nothing Then _target = Control.FromHandle(renderWindowHandle)
            If _target Is Nothing OrElse _target.IsDisposed Then Throw New NotAvailableException("No window to present to.")
            Dim w As Integer = If(pp Is Nothing, 0, pp.BackBufferWidth)
            Dim h As Integer = If(pp Is Nothing, 0, pp.BackBufferHeight)
            If w <= 0 Then w = _target.ClientSize.Width
            If h <= 0 Then h = _target.ClientSize.Height
            _back = NewBuffer(w, h, _backGraphics)
            _front = NewBuffer(w, h, _frontGraphics)
            AddHandler _target.Paint, AddressOf OnTargetPaint
        End Sub

        Private Shared Function NewBuffer(ByVal w As Integer, ByVal h As Integer, ByRef g As Graphics) As Bitmap
            Dim b As New Bitmap(Math.Max(w, 1), Math.Max(h, 1), Imaging.PixelFormat.Format32bppArgb)
            g = Graphics.FromImage(b)
            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            Return b
        End Function

        ''' <summary>Stored only; see the class remarks.</summary>
        Public Property VertexFormat As VertexFormats

        Public Sub SetRenderState(ByVal state As RenderStates, ByVal value As Boolean)
        End Sub

        Public Sub SetRenderState(ByVal state As RenderStates, ByVal value As Blend)
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            If (flags And ClearFlags.Target) = 0 Then Return
            SyncLock _sync
                If _disposed Then Return
                _backGraphics.Clear(color)
            End SyncLock
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        ''' <summary>Draws the source rectangle of the image scaled to dest at pos; negative sizes extend up/left.
        ''' A source reaching outside the image repeats it (a one-pixel-high texture fills any height).</summary>
        Friend Sub DrawImage(ByVal image As Bitmap, ByVal src As Rectangle, ByVal dest As Size, ByVal pos As Point)
            Dim d As New Rectangle(pos, dest)
            If d.Width < 0 Then d.X += d.Width : d.Width = -d.Width
            If d.Height < 0 Then d.Y += d.Height : d.Height = -d.Height
            If src.Width < 0 Then src.X += src.Width : src.Width = -src.Width
            If src.Height < 0 Then src.Y += src.Height : src.Height = -src.Height
            If d.Width = 0 OrElse d.Height = 0 OrElse src.Width = 0 OrElse src.Height = 0 Then Return
            SyncLock _sync
                If _disposed Then Return
                If New Rectangle(Point.Empty, image.Size).Contains(src) Then
                    _backGraphics.DrawImage(image, d, src, GraphicsUnit.Pixel)
                Else
                    ' A tiling brush mapped so that the source rectangle lands on d.
                    Using brush As New TextureBrush(image, Drawing2D.WrapMode.Tile)
                        brush.TranslateTransform(d.X, d.Y)
                        brush.ScaleTransform(CSng(d.Width / src.Width), CSng(d.Height / src.Height))
                        brush.TranslateTransform(-src.X, -src.Y)
                        _backGraphics.FillRectangle(brush, d)
                    End Using
                End If
            End SyncLock
        End Sub

        Friend Sub DrawText(ByVal text As String, ByVal font As System.Drawing.Font, ByVal x As Integer, ByVal y As Integer, ByVal color As Color)
            SyncLock _sync
                If _disposed Then Return
                Using brush As New SolidBrush(color)
                    _backGraphics.DrawString(text, font, brush, x, y)
                End Using
            End SyncLock
        End Sub

        Public Sub Present()
            Dim target As Control
            SyncLock _sync
                If _disposed Then Return
                Dim b As Bitmap = _back : _back = _front : _front = b
                Dim g As Graphics = _backGraphics : _backGraphics = _frontGraphics : _frontGraphics = g
                If _paintPending Then Return
                _paintPending = True
                target = _target
            End SyncLock
            Try
                If target.IsDisposed OrElse Not target.IsHandleCreated Then Throw New ObjectDisposedException(target.Name)
                target.BeginInvoke(New MethodInvoker(AddressOf PaintFront))
            Catch ex As Exception
                SyncLock _sync
                    _paintPending = False
                End SyncLock
            End Try
        End Sub

        ' Runs on the window's UI thread.
        Private Sub PaintFront()
            Dim target As Control
            SyncLock _sync
                _paintPending = False
                target = _target
            End SyncLock
            If target Is Nothing OrElse target.IsDisposed Then Return
            Try
                Using g As Graphics = target.CreateGraphics()
                    DrawFront(g)
                End Using
            Catch ex As Exception
            End Try
        End Sub

        ' Repaints the last frame when the window itself is repainted.
        Private Sub OnTargetPaint(ByVal sender As Object, ByVal e As PaintEventArgs)
            DrawFront(e.Graphics)
        End Sub

        Private Sub DrawFront(ByVal g As Graphics)
            SyncLock _sync
                If _disposed Then Return
                g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                g.DrawImage(_front, 0, 0, _front.Width, _front.Height)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dim target As Control
            SyncLock _sync
                If _disposed Then Return
                _disposed = True
                _backGraphics.Dispose() : _frontGraphics.Dispose()
                _back.Dispose() : _front.Dispose()
                target = _target
                _target = Nothing
            End SyncLock
            RemoveHandler target.Paint, AddressOf OnTargetPaint
        End Sub
    End Class

    ''' <summary>A private 32-bit ARGB copy of the pixels it was made from.</summary>
    Public Class Texture
        Friend ReadOnly Image As Bitmap
        ' Tinted copies by colour, made once with a ColorMatrix; callers use only a couple of colours.
        Private ReadOnly _tints As New Dictionary(Of Integer, Bitmap)

        Friend Sub New(ByVal image As Bitmap)
            Me.Image = image
        End Sub

        Public Shared Function FromBitmap(ByVal device As Device, ByVal image As Bitmap, ByVal usage As Usage, ByVal pool As Pool) As Texture
            Return New Texture(CopyPixels(image))
        End Function

        Friend Shared Function CopyPixels(ByVal source As Bitmap) As Bitmap
            Dim r As New Rectangle(0, 0, source.Width, source.Height)
            Dim copy As New Bitmap(r.Width, r.Height, Imaging.PixelFormat.Format32bppArgb)
            Dim sd As Imaging.BitmapData = source.LockBits(r, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
            Try
                Dim dd As Imaging.BitmapData = copy.LockBits(r, Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppArgb)
                Try
                    Dim row(r.Width * 4 - 1) As Byte
                    For y As Integer = 0 To r.Height - 1
                        System.Runtime.InteropServices.Marshal.Copy(IntPtr.Add(sd.Scan0, y * sd.Stride), row, 0, row.Length)
                        System.Runtime.InteropServices.Marshal.Copy(row, 0, IntPtr.Add(dd.Scan0, y * dd.Stride), row.Length)
                    Next
                Finally
                    copy.UnlockBits(dd)
                End Try
            Finally
                source.UnlockBits(sd)
            End Try
            Return copy
        End Function

        ''' <summary>The image with each channel scaled by the colour's (-1, white, is the image itself).</summary>
        Friend Function Tinted(ByVal argb As Integer) As Bitmap
            If argb = -1 Then Return Image
            SyncLock _tints
                Dim b As Bitmap = Nothing
                If _tints.TryGetValue(argb, b) Then Return b
                Dim c As Color = Color.FromArgb(argb)
                Dim m As New Imaging.ColorMatrix()
                m.Matrix00 = c.R / 255.0F : m.Matrix11 = c.G / 255.0F : m.Matrix22 = c.B / 255.0F : m.Matrix33 = c.A / 255.0F
                b = New Bitmap(Image.Width, Image.Height, Imaging.PixelFormat.Format32bppArgb)
                Using attributes As New Imaging.ImageAttributes(), g As Graphics = Graphics.FromImage(b)
                    attributes.SetColorMatrix(m)
                    g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    g.DrawImage(Image, New Rectangle(0, 0, b.Width, b.Height), 0, 0, b.Width, b.Height, GraphicsUnit.Pixel, attributes)
                End Using
                _tints(argb) = b
                Return b
            End SyncLock
        End Function
    End Class

    Public Class TextureLoader
        Public Shared Function FromStream(ByVal device As Device, ByVal stream As IO.Stream) As Texture
            Using img As Image = Image.FromStream(stream)
                Return New Texture(Texture.CopyPixels(CType(img, Bitmap)))
            End Using
        End Function

        ''' <summary>Decodes the image as it is; the size, mip, format, filter and colour-key arguments are not applied.</summary>
        Public Shared Function FromStream(ByVal device As Device, ByVal stream As IO.Stream, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            Return FromStream(device, stream)
        End Function
    End Class

    ''' <summary>
    ''' Draws straight away into the device's back bitmap. Colours: -1 (white) draws the texture as
    ''' it is; any other colour scales its channels, so &amp;H80FFFFFF draws at half alpha. The
    ''' rotation arguments are not applied (the callers pass 0).
    ''' </summary>
    Public Class Sprite
        Implements IDisposable

        Private ReadOnly _device As Device
        ''' <summary>Position given to the last Draw2D; Font.DrawText places text relative to it.</summary>
        Friend LastPosition As Point

        Public Sub New(ByVal device As Device)
            _device = device
        End Sub

        Public Sub Begin(ByVal flags As SpriteFlags)
        End Sub

        Public Sub [End]()
        End Sub

        Public Sub Draw2D(ByVal srcTexture As Texture, ByVal rotationCenter As Point, ByVal rotationAngle As Single, ByVal position As Point, ByVal color As Integer)
            Draw2D(srcTexture, New Rectangle(0, 0, srcTexture.Image.Width, srcTexture.Image.Height), srcTexture.Image.Size, position, color)
        End Sub

        Public Sub Draw2D(ByVal srcTexture As Texture, ByVal srcRectangle As Rectangle, ByVal destinationSize As Size, ByVal position As Point, ByVal color As Integer)
            LastPosition = position
            _device.DrawImage(srcTexture.Tinted(color), srcRectangle, destinationSize, position)
        End Sub

        Public Sub Draw2D(ByVal srcTexture As Texture, ByVal srcRectangle As Rectangle, ByVal destinationSize As Size, ByVal rotationCenter As Point, ByVal rotationAngle As Single, ByVal position As Point, ByVal color As Integer)
            Draw2D(srcTexture, srcRectangle, destinationSize, position, color)
        End Sub

        Public Sub Draw2D(ByVal srcTexture As Texture, ByVal srcRectangle As Rectangle, ByVal destinationSize As Size, ByVal rotationCenter As Point, ByVal rotationAngle As Single, ByVal position As Point, ByVal color As Color)
            Draw2D(srcTexture, srcRectangle, destinationSize, position, color.ToArgb())
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Font
        Private ReadOnly _device As Device
        Private ReadOnly _font As System.Drawing.Font

        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font)
            _device = device
            _font = font
        End Sub

        ''' <summary>x, y are relative to the position of the sprite's last Draw2D.</summary>
        Public Sub DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Color)
            Dim origin As Point = If(sprite Is Nothing, Point.Empty, sprite.LastPosition)
            _device.DrawText(text, _font, origin.X + x, origin.Y + y, color)
        End Sub
    End Class

End Namespace
