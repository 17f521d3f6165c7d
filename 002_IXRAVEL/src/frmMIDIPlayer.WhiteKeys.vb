' Declares the form's check-box fields, one for each note number from 48 to 95 whose steps run 2,
' 2, 1, 2, 2, 2, 1, as WithEvents fields so that any handler declared with Handles on them follows
' whichever control is assigned.
Imports System.Math

Partial Public Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Because these are WithEvents, assigning a new CheckBox to a field detaches handlers from the
    ''' old control and attaches them to the new one, and Public lets code outside the form read or
    ''' replace them.
    ''' </summary>
    Public WithEvents Note95 As System.Windows.Forms.CheckBox
    Public WithEvents Note93 As System.Windows.Forms.CheckBox
    Public WithEvents Note91 As System.Windows.Forms.CheckBox
    Public WithEvents Note89 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The step from 89 to 88 is one of the single steps, and the pattern repeats every 12 numbers,
    ''' so Note88 lines up with Note76, Note64 and Note52.
    ''' </summary>
    Public WithEvents Note88 As System.Windows.Forms.CheckBox
    Public WithEvents Note86 As System.Windows.Forms.CheckBox
    Public WithEvents Note84 As System.Windows.Forms.CheckBox
    Public WithEvents Note83 As System.Windows.Forms.CheckBox
    Public WithEvents Note81 As System.Windows.Forms.CheckBox
    Public WithEvents Note79 As System.Windows.Forms.CheckBox
    Public WithEvents Note77 As System.Windows.Forms.CheckBox
    Public WithEvents Note76 As System.Windows.Forms.CheckBox
    Public WithEvents Note74 As System.Windows.Forms.CheckBox
    Public WithEvents Note72 As System.Windows.Forms.CheckBox
    Public WithEvents Note71 As System.Windows.Forms.CheckBox
    Public WithEvents Note69 As System.Windows.Forms.CheckBox
    Public WithEvents Note67 As System.Windows.Forms.CheckBox
    Public WithEvents Note65 As System.Windows.Forms.CheckBox
    Public WithEvents Note64 As System.Windows.Forms.CheckBox
    Public WithEvents Note62 As System.Windows.Forms.CheckBox
    Public WithEvents Note60 As System.Windows.Forms.CheckBox
    Public WithEvents Note59 As System.Windows.Forms.CheckBox
    Public WithEvents Note57 As System.Windows.Forms.CheckBox
    Public WithEvents Note55 As System.Windows.Forms.CheckBox
    Public WithEvents Note53 As System.Windows.Forms.CheckBox
    Public WithEvents Note52 As System.Windows.Forms.CheckBox
    Public WithEvents Note50 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Note48 is the lowest number declared, and until something assigns it, this field, like every
    ''' other here, is Nothing, so using its members earlier throws a NullReferenceException.
    ''' </summary>
    Public WithEvents Note48 As System.Windows.Forms.CheckBox
#End Region

End Class
