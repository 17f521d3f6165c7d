Public Class frmLoginNetResultDelete

    Private Sub frmLoginNetResult_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Both menu items are looked up by name; if NetMenu is missing, the cast yields Nothing
        ' and DropDownItems throws.
        SetControlProperty(_frmMain, CType(_frmMain.ms.Items("NetMenu"), ToolStripMenuItem).DropDownItems("EnterMusicWorldMenu"), "Enabled", True)

    End Sub

    Private Structure PARAFORMAT2
        Dim cbSize As Integer
        Dim wPad1 As Integer
        Dim dwMask As Long
        Dim wNumbering As Integer
        Dim wReserved As Integer
        Dim dxStartIndent As Long
        Dim dxRightIndent As Long
        Dim dxOffset As Long
        Dim wAlignment As Integer
        Dim cTabCount As Integer
        Dim lTabStops As Long()
        Dim dySpaceBefore As Long
        Dim dySpaceAfter As Long
        Dim dyLineSpacing As Long '行间距
        Dim sStyle As Integer
        Dim bLineSpacingRule As Byte
        Dim bCRC As Byte
        Dim wShadingWeight As Integer
        Dim wShadingStyle As Integer
        Dim wNumberingStart As Integer
        Dim wNumberingStyle As Integer
        Dim wNumberingTab As Integer
        Dim wBorderSpace As Integer
        Dim wBorderWidth As Integer
        Dim wBorders As Integer

        ''' <summary>
        ''' Len is the upper bound, so the array holds Len + 1 entries.
        ''' </summary>
        Public Sub New(ByVal Len As Integer)
            lTabStops = New Long(Len) {}
        End Sub
    End Structure

    Private Const WM_USER As Integer = &H400
    Private Const PFM_LINESPACING As Integer = &H100
    Private Const MAX_TAB_STOPS As Integer = 32
    Private Const EM_SETPARAFORMAT As Integer = (WM_USER + 71)

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Long, ByVal wMsg As Long, ByVal wParam As Long, ByVal lParam As PARAFORMAT2) As Long

    Private Sub rtxtLoginNetResult_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtxtLoginNetResult.TextChanged

        ' 31 gives 32 tab stops, matching MAX_TAB_STOPS.
        Dim ParaFormat As New PARAFORMAT2(31)

        ' EM_SETPARAFORMAT formats only the selected paragraphs, so the whole text is selected
        ' first.
        sender.SelStart = 0
        sender.SelLength = Len(sender.Text)
        ParaFormat.cbSize = Len(ParaFormat)
        ParaFormat.dwMask = PFM_LINESPACING
        ParaFormat.bLineSpacingRule = 5 '0=单倍 1=1.5倍 2=双倍 3=控件高度 5=多倍
        ' Under rule 5 the spacing in lines is dyLineSpacing / 20, so 60 gives three lines.
        ParaFormat.dyLineSpacing = 60   '120=2倍
        SendMessage(sender.hwnd, EM_SETPARAFORMAT, 0, ParaFormat)

    End Sub

End Class
