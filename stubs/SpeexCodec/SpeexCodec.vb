' Stand-in for the SpeexCodec library, an outside library that can't be had here. Written from
' its callers (frmVoiceSetup.vb and the voice path of IXRAVEL); the coding itself is done by
' Debian's libspeex1 (libspeex.so.1), reached through DllImport.
'
' Packet layout made by Encode and read by Decode: one record per frame, in order,
'   2 bytes  length of the encoded frame in bytes (unsigned, little-endian)
'   2 bytes  number of PCM samples the frame stands for (unsigned, little-endian)
'   n bytes  the frame as written by speex_bits_write
' Every frame but possibly the last stands for Frame_Size / 2 samples. A trailing part-frame is
' padded with silence for the coder and its true sample count kept, so Decode gives back exactly
' as many samples as were encoded. PCM is 16-bit signed little-endian mono.

Namespace SpeexCodec

    ''' <summary>Speex's three bands; the values are libspeex's mode ids.</summary>
    Public Enum BandMode
        Narrow = 0
        Wide = 1
        UltraWide = 2
    End Enum

    ''' <summary>Turns 16-bit mono PCM into Speex frames (layout at the top of this file).</summary>
    Public Class SpeexEncoder
        Private ReadOnly mGate As New Object
        Private mState As IntPtr
        Private mBits As IntPtr
        Private ReadOnly mFrameSamples As Integer

        ''' <summary>quality runs from 0 (smallest) to 10 (best).</summary>
        Public Sub New(ByVal mode As BandMode, ByVal quality As Integer)
            If quality < 0 OrElse quality > 10 Then
                Throw New ArgumentOutOfRangeException("quality", quality, "Speex quality runs from 0 to 10.")
            End If
            Dim speexMode As IntPtr = SpeexNative.Mode(mode)
            mState = SpeexNative.speex_encoder_init(speexMode)
            If mState = IntPtr.Zero Then Throw New InvalidOperationException("speex_encoder_init failed.")
            Dim q As Integer = quality
            SpeexNative.speex_encoder_ctl(mState, SpeexNative.SPEEX_SET_QUALITY, q)
            Dim samples As Integer = 0
            SpeexNative.speex_encoder_ctl(mState, SpeexNative.SPEEX_GET_FRAME_SIZE, samples)
            mFrameSamples = samples
            mBits = SpeexNative.NewBits()
        End Sub

        ''' <summary>
        ''' Bytes of 16-bit PCM in one Speex frame (twice the samples): 320 for Narrow, 640 for
        ''' Wide, 1280 for UltraWide. The voice devices size their buffers in bytes from it.
        ''' </summary>
        Public ReadOnly Property Frame_Size As Integer
            Get
                Return mFrameSamples * 2
            End Get
        End Property

        ''' <summary>
        ''' Encodes every whole sample of pcm (an odd last byte is dropped); Nothing or an empty
        ''' array gives an empty array. Safe to call from any thread, one call at a time.
        ''' </summary>
        Public Function Encode(ByVal pcm As Byte()) As Byte()
            If pcm Is Nothing OrElse pcm.Length < 2 Then Return New Byte() {}
            Dim totalSamples As Integer = pcm.Length \ 2
            Dim frame As Short() = New Short(mFrameSamples - 1) {}
            Dim coded As Byte() = New Byte(SpeexNative.MaxEncodedFrameBytes - 1) {}
            Dim output As New IO.MemoryStream(totalSamples \ 4 + 16)

            SyncLock mGate
                If mState = IntPtr.Zero Then Throw New ObjectDisposedException("SpeexEncoder")
                Dim done As Integer = 0
                While done < totalSamples
                    Dim count As Integer = Math.Min(mFrameSamples, totalSamples - done)
                    Buffer.BlockCopy(pcm, done * 2, frame, 0, count * 2)
                    If count < mFrameSamples Then Array.Clear(frame, count, mFrameSamples - count)

                    SpeexNative.speex_bits_reset(mBits)
                    SpeexNative.speex_encode_int(mState, frame, mBits)
                    Dim n As Integer = SpeexNative.speex_bits_write(mBits, coded, coded.Length)

                    output.WriteByte(CByte(n And &HFF))
                    output.WriteByte(CByte((n >> 8) And &HFF))
                    output.WriteByte(CByte(count And &HFF))
                    output.WriteByte(CByte((count >> 8) And &HFF))
                    output.Write(coded, 0, n)
                    done += count
                End While
            End SyncLock
            Return output.ToArray()
        End Function

        Protected Overrides Sub Finalize()
            Try
                SpeexNative.FreeBits(mBits)
                mBits = IntPtr.Zero
                If mState <> IntPtr.Zero Then SpeexNative.speex_encoder_destroy(mState)
                mState = IntPtr.Zero
            Finally
                MyBase.Finalize()
            End Try
        End Sub
    End Class

    ''' <summary>Turns Speex frames made by SpeexEncoder (same band) back into 16-bit mono PCM.</summary>
    Public Class SpeexDecoder
        Private ReadOnly mGate As New Object
        Private mState As IntPtr
        Private mBits As IntPtr
        Private ReadOnly mFrameSamples As Integer

        Public Sub New(ByVal mode As BandMode)
            Dim speexMode As IntPtr = SpeexNative.Mode(mode)
            mState = SpeexNative.speex_decoder_init(speexMode)
            If mState = IntPtr.Zero Then Throw New InvalidOperationException("speex_decoder_init failed.")
            Dim samples As Integer = 0
            SpeexNative.speex_decoder_ctl(mState, SpeexNative.SPEEX_GET_FRAME_SIZE, samples)
            mFrameSamples = samples
            mBits = SpeexNative.NewBits()
        End Sub

        ''' <summary>Bytes of 16-bit PCM in one Speex frame, as SpeexEncoder.Frame_Size.</summary>
        Public ReadOnly Property Frame_Size As Integer
            Get
                Return mFrameSamples * 2
            End Get
        End Property

        ''' <summary>
        ''' Decodes a packet from SpeexEncoder.Encode into as many samples as were encoded.
        ''' Nothing or an empty array gives an empty array; a damaged packet throws
        ''' InvalidDataException. Safe to call from any thread, one call at a time.
        ''' </summary>
        Public Function Decode(ByVal data As Byte()) As Byte()
            If data Is Nothing OrElse data.Length = 0 Then Return New Byte() {}
            Dim frame As Short() = New Short(mFrameSamples - 1) {}
            Dim output As New IO.MemoryStream(data.Length * 8)
            Dim pinned As GCHandle = GCHandle.Alloc(data, GCHandleType.Pinned)
            Try
                Dim basePtr As IntPtr = pinned.AddrOfPinnedObject()
                SyncLock mGate
                    If mState = IntPtr.Zero Then Throw New ObjectDisposedException("SpeexDecoder")
                    Dim pos As Integer = 0
                    While pos < data.Length
                        If data.Length - pos < 4 Then Throw New IO.InvalidDataException("Speex packet ends inside a frame header.")
                        Dim n As Integer = data(pos) Or (CInt(data(pos + 1)) << 8)
                        Dim count As Integer = data(pos + 2) Or (CInt(data(pos + 3)) << 8)
                        pos += 4
                        If n = 0 OrElse n > data.Length - pos Then Throw New IO.InvalidDataException("Speex frame length does not fit the packet.")
                        If count < 1 OrElse count > mFrameSamples Then Throw New IO.InvalidDataException("Speex frame sample count is out of range.")

                        SpeexNative.speex_bits_read_from(mBits, IntPtr.Add(basePtr, pos), n)
                        Dim result As Integer = SpeexNative.speex_decode_int(mState, mBits, frame)
                        If result <> 0 Then Throw New IO.InvalidDataException("libspeex could not decode a frame (" & result.ToString() & ").")

                        Dim bytes As Byte() = New Byte(count * 2 - 1) {}
                        Buffer.BlockCopy(frame, 0, bytes, 0, count * 2)
                        output.Write(bytes, 0, bytes.Length)
                        pos += n
                    End While
                End SyncLock
            Finally
                pinned.Free()
            End Try
            Return output.ToArray()
        End Function

        Protected Overrides Sub Finalize()
            Try
                SpeexNative.FreeBits(mBits)
                mBits = IntPtr.Zero
                If mState <> IntPtr.Zero Then SpeexNative.speex_decoder_destroy(mState)
                mState = IntPtr.Zero
            Finally
                MyBase.Finalize()
            End Try
        End Sub
    End Class

End Namespace
