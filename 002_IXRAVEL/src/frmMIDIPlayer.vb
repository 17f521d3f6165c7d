' Partial form class that declares the Direct3D, timer and menu state for a MIDI player window,
' and releases its designer component container on disposal; the constructor only runs
' InitializeComponent.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Threading
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing.Text

Imports Microsoft.DirectX.DirectSound

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally ensures the base form's Dispose still runs even if disposing the component
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose with a container present, not
            ' during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    Dim LockTimerShow As Integer

#Region "    Timer    "

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on thread-pool threads, not the UI thread, and WithEvents
    ''' lets Handles clauses attach to it.
    ''' </summary>
    Private WithEvents TimerShow As New System.Timers.Timer
    Private WithEvents TimerGetCPUSpeed As New System.Timers.Timer

#End Region

    Private _presentParameters As New PresentParameters

    Private _Font As Microsoft.DirectX.Direct3D.Font
    ''' <summary>
    ''' In Visual Basic, an array declared with bound 5 holds six elements, indices 0 through 5.
    ''' </summary>
    Private _textureWhite(5), _textureBlack(5) As Microsoft.DirectX.Direct3D.Texture
    Private _textureBack As Microsoft.DirectX.Direct3D.Texture
    Private _textureBarLine, _textureArrive As Microsoft.DirectX.Direct3D.Texture
    Private _textureWhiteNoteOn As Microsoft.DirectX.Direct3D.Texture
    Private _textureBlackNoteOn As Microsoft.DirectX.Direct3D.Texture

    Private _textureWhiteOrangeHit As Microsoft.DirectX.Direct3D.Texture
    Private _textureWhiteYellowHit As Microsoft.DirectX.Direct3D.Texture
    Private _textureWhiteRedHit As Microsoft.DirectX.Direct3D.Texture
    Private _textureBlackOrangeHit As Microsoft.DirectX.Direct3D.Texture
    Private _textureBlackYellowHit As Microsoft.DirectX.Direct3D.Texture
    Private _textureBlackRedHit As Microsoft.DirectX.Direct3D.Texture


    ''' <summary>
    ''' Also six elements, indices 0 through 5.
    ''' </summary>
    Private _textureDamperPedal(5) As Microsoft.DirectX.Direct3D.Texture

    Dim FingersMenu As New ContextMenuStrip

    Dim FingerSprite() As modMain.stucFingersSprite

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
