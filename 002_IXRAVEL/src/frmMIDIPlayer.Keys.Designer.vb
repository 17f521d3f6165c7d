Partial Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

    Public WithEvents Note104 As System.Windows.Forms.CheckBox
    Public WithEvents Note102 As System.Windows.Forms.CheckBox
    Public WithEvents Note99 As System.Windows.Forms.CheckBox
    Public WithEvents Note97 As System.Windows.Forms.CheckBox
    Public WithEvents Note94 As System.Windows.Forms.CheckBox
    Public WithEvents Note92 As System.Windows.Forms.CheckBox
    Public WithEvents Note90 As System.Windows.Forms.CheckBox
    Public WithEvents Note87 As System.Windows.Forms.CheckBox
    Public WithEvents Note56 As System.Windows.Forms.CheckBox
    Public WithEvents Note54 As System.Windows.Forms.CheckBox
    Public WithEvents Note51 As System.Windows.Forms.CheckBox
    Public WithEvents Note49 As System.Windows.Forms.CheckBox
    Public WithEvents Note46 As System.Windows.Forms.CheckBox
    Public WithEvents Note44 As System.Windows.Forms.CheckBox
    Public WithEvents Note42 As System.Windows.Forms.CheckBox
    Public WithEvents Note39 As System.Windows.Forms.CheckBox
    Public WithEvents Note37 As System.Windows.Forms.CheckBox
    Public WithEvents Note34 As System.Windows.Forms.CheckBox
    Public WithEvents Note32 As System.Windows.Forms.CheckBox
    Public WithEvents Note30 As System.Windows.Forms.CheckBox
    Public WithEvents Note27 As System.Windows.Forms.CheckBox
    Public WithEvents Note25 As System.Windows.Forms.CheckBox
    Public WithEvents Note22 As System.Windows.Forms.CheckBox
    Public WithEvents Note108 As System.Windows.Forms.CheckBox
    Public WithEvents Note107 As System.Windows.Forms.CheckBox
    Public WithEvents Note105 As System.Windows.Forms.CheckBox
    Public WithEvents Note103 As System.Windows.Forms.CheckBox
    Public WithEvents Note101 As System.Windows.Forms.CheckBox

End Class
