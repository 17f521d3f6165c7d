Partial Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

End Class
