''' <summary>
''' Result form with two jobs. When it closes, it re-enables the EnterMusicWorldMenu item under
''' NetMenu on _frmMain through SetControlProperty. Whenever the rich text box's text changes, it
''' selects all of the text and sends EM_SETPARAFORMAT with a PARAFORMAT2 whose mask covers line
''' spacing only. The handle, the message and the structure are passed to user32's SendMessage.
''' </summary>
Public Class frmLoginNetResultDelete

    Private Sub frmLoginNetResult_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        SetControlProperty(_frmMain, CType(_frmMain.ms.Items("NetMenu"), ToolStripMenuItem).DropDownItems("EnterMusicWorldMenu"), "Enabled", True)

    End Sub

    ''' <summary>
    ''' The native layout: WORD fields are Short, DWORD and LONG fields are Integer, and the tab
    ''' stops are an inline array of MAX_TAB_STOPS entries.
    ''' </summary>
    Private Structure PARAFORMAT2
        Dim cbSize As Short
        Dim wPad1 As Short
        Dim dwMask As Integer
        Dim wNumbering As Short
        Dim wReserved As Short
        Dim dxStartIndent As Integer
        Dim dxRightIndent As Integer
        Dim dxOffset As Integer
        Dim wAlignment As Short
        Dim cTabCount As Short
        ''' <summary>
        ''' SizeConst marshals exactly 32 entries, so the managed array must hold at least
        ''' MAX_TAB_STOPS elements before the structure is passed.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_TAB_STOPS)> Dim lTabStops As Integer()
        Dim dySpaceBefore As Integer
        Dim dySpaceAfter As Integer
        Dim dyLineSpacing As Integer '行间距
        Dim sStyle As Short
        Dim bLineSpacingRule As Byte
        Dim bCRC As Byte
        Dim wShadingWeight As Short
        Dim wShadingStyle As Short
        Dim wNumberingStart As Short
        Dim wNumberingStyle As Short
        Dim wNumberingTab As Short
        Dim wBorderSpace As Short
        Dim wBorderWidth As Short
        Dim wBorders As Short

        ''' <summary>
        ''' A VB array bound is the upper index, so New(31) allocates 32 elements, matching
        ''' SizeConst.
        ''' </summary>
        Public Sub New(ByVal Len As Integer)
            lTabStops = New Integer(Len) {}
        End Sub
    End Structure

    Private Const WM_USER As Integer = &H400
    Private Const PFM_LINESPACING As Integer = &H100
    Private Const MAX_TAB_STOPS As Integer = 32
    Private Const EM_SETPARAFORMAT As Integer = (WM_USER + 71)

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByRef lParam As PARAFORMAT2) As IntPtr

    Private Sub rtxtLoginNetResult_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtxtLoginNetResult.TextChanged

        Dim ParaFormat As New PARAFORMAT2(31)

        ' Paragraph formatting applies to the paragraphs in the current selection, so selecting
        ' everything restyles the whole text each time it changes.
        sender.SelectionStart = 0
        sender.SelectionLength = Len(sender.Text)
        ' cbSize must be the marshaled size, with the inline 32-entry tab array, not the managed
        ' size.
        ParaFormat.cbSize = Runtime.InteropServices.Marshal.SizeOf(ParaFormat)
        ' With only PFM_LINESPACING in the mask, the control reads just bLineSpacingRule and
        ' dyLineSpacing and ignores the other fields.
        ParaFormat.dwMask = PFM_LINESPACING
        ParaFormat.bLineSpacingRule = 5 '0=单倍 1=1.5倍 2=双倍 3=控件高度 5=多倍
        ParaFormat.dyLineSpacing = 60   '120=2倍
        ' sender is typed Object, so Handle is resolved at run time. The structure is passed
        ' ByRef, so it is marshaled as a pointer in lParam.
        SendMessage(sender.Handle, EM_SETPARAFORMAT, IntPtr.Zero, ParaFormat)

    End Sub

End Class
