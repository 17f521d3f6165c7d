' Stand-in for the SpeexCodec library, an outside library that can't be had here. Written from
' its callers (frmVoiceSetup.vb and the voice path of IXRAVEL); the coding itself is done by
' Debian's libspeex1 (libspeex.so.1), reached through DllImport.

Namespace SpeexCodec

    ''' <summary>The parts of libspeex's C interface (speex/speex.h, speex/speex_bits.h) used here.</summary>
    Friend NotInheritable Class SpeexNative
        Private Const SpeexLibrary As String = "libspeex.so.1"

        ' Requests for speex_encoder_ctl / speex_decoder_ctl (speex.h).
        Friend Const SPEEX_GET_FRAME_SIZE As Integer = 3
        Friend Const SPEEX_SET_QUALITY As Integer = 4

        ''' <summary>
        ''' SpeexBits is a pointer, seven ints and a pointer: 48 bytes on 64-bit, 36 on 32-bit. The
        ''' buffer handed to speex_bits_init is larger than either.
        ''' </summary>
        Friend Const SpeexBitsBytes As Integer = 128

        ''' <summary>Room for one encoded frame; the largest Speex frame is far smaller.</summary>
        Friend Const MaxEncodedFrameBytes As Integer = 2048

        Private Sub New()
        End Sub

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_lib_get_mode(ByVal mode As Integer) As IntPtr
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_encoder_init(ByVal mode As IntPtr) As IntPtr
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_encoder_ctl(ByVal state As IntPtr, ByVal request As Integer, ByRef value As Integer) As Integer
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_encode_int(ByVal state As IntPtr, ByVal input As Short(), ByVal bits As IntPtr) As Integer
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Sub speex_encoder_destroy(ByVal state As IntPtr)
        End Sub

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_decoder_init(ByVal mode As IntPtr) As IntPtr
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_decoder_ctl(ByVal state As IntPtr, ByVal request As Integer, ByRef value As Integer) As Integer
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_decode_int(ByVal state As IntPtr, ByVal bits As IntPtr, <[In], Out> ByVal output As Short()) As Integer
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Sub speex_decoder_destroy(ByVal state As IntPtr)
        End Sub

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Sub speex_bits_init(ByVal bits As IntPtr)
        End Sub

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Sub speex_bits_reset(ByVal bits As IntPtr)
        End Sub

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Function speex_bits_write(ByVal bits As IntPtr, <[In], Out> ByVal bytes As Byte(), ByVal maxLen As Integer) As Integer
        End Function

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Sub speex_bits_read_from(ByVal bits As IntPtr, ByVal bytes As IntPtr, ByVal len As Integer)
        End Sub

        <DllImport(SpeexLibrary, CallingConvention:=CallingConvention.Cdecl)>
        Friend Shared Sub speex_bits_destroy(ByVal bits As IntPtr)
        End Sub

        ''' <summary>The libspeex mode for a band; BandMode's values are libspeex's mode ids.</summary>
        Friend Shared Function Mode(ByVal band As BandMode) As IntPtr
            If band <> BandMode.Narrow AndAlso band <> BandMode.Wide AndAlso band <> BandMode.UltraWide Then
                Throw New ArgumentOutOfRangeException("mode", band, "Not a Speex band.")
            End If
            Dim p As IntPtr = speex_lib_get_mode(CInt(band))
            If p = IntPtr.Zero Then Throw New InvalidOperationException("libspeex has no mode " & band.ToString() & ".")
            Return p
        End Function

        ''' <summary>A SpeexBits in unmanaged memory, initialised.</summary>
        Friend Shared Function NewBits() As IntPtr
            Dim bits As IntPtr = Marshal.AllocHGlobal(SpeexBitsBytes)
            For i As Integer = 0 To SpeexBitsBytes - 1
                Marshal.WriteByte(bits, i, 0)
            Next
            speex_bits_init(bits)
            Return bits
        End Function

        Friend Shared Sub FreeBits(ByVal bits As IntPtr)
            If bits = IntPtr.Zero Then Return
            speex_bits_destroy(bits)
            Marshal.FreeHGlobal(bits)
        End Sub
    End Class

End Namespace
