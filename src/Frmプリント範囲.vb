Imports Oracle.DataAccess.Client

Namespace Global.Frmプリント範囲

    ''' <summary>One field of the screen definition (Name, Flag, position, range, message).</summary>
    Public Structure udt項目Data
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        ''' <summary>
        ''' PosX/PosY place the From box; Load puts the label 170 px to its left and the To box to
        ''' its right.
        ''' </summary>
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        ''' <summary>
        ''' A value of 2 marks a date field: Load fills both boxes with today's date and the input
        ''' check requires IsDate instead of IsNumeric.
        ''' </summary>
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        ''' <summary>
        ''' Only 1 shows the To box; a hidden To box is skipped by the input check.
        ''' </summary>
        Public mintToTxtFlag As Integer
        ''' <summary>
        ''' The string start values are used only for field C_品番; every other non-date field takes
        ''' mlngInitFrom/mlngInitTo.
        ''' </summary>
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        ''' <summary>
        ''' Sets both MaxLength and the box width: 8 gives 8 * 10 + 16 = 96 px.
        ''' </summary>
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        ''' <summary>
        ''' Memo1 is the message-line text shown when a box of this field gets focus and when its
        ''' value fails the check.
        ''' </summary>
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    ''' <summary>One comma-separated field of the command line.</summary>
    Public Structure udtCommandData
        ''' <summary>
        ''' Shown reads indexes 1 to 4, so the array must reach at least 4.
        ''' </summary>
        Public mstrConnand As String
    End Structure

    ''' <summary>A check-box or radio group of the screen definition.</summary>
    Public Structure udtBox項目Data
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm7Flag As Boolean
        Public mintchkNm7_X As Integer
        Public mintchkNm7_Y As Integer
        Public mstrchkNm7 As String
        Public mblnchkNm8Flag As Boolean
        Public mintchkNm8_X As Integer
        Public mintchkNm8_Y As Integer
        Public mstrchkNm8 As String
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6_Chk As Boolean
        Public mblnchkNm7_Chk As Boolean
        Public mblnchkNm8_Chk As Boolean
    End Structure

    ''' <summary>
    ''' Print-range dialog: header panel, one labelled From (and To) box per field of gudt項目Data
    ''' with Flag 1, and the function panel. F1–F12 and Shift+F1–F12 (13–24), by key or by a click
    ''' on the panel, raise Frmプリント範囲_Out(n) when Fkey(n) is True.
    ''' </summary>
    Public Class Frmプリント範囲
        Inherits Form

        ''' <summary>
        ''' ShownGo is raised last in Shown, after the command line has been applied, so its
        ''' handlers see those values.
        ''' </summary>
        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        ''' <summary>
        ''' TxtIn, Lost and Txtchg carry only the field index from the box's Tag, which is the same
        ''' for From and To, so a handler cannot tell the two boxes apart from the argument.
        ''' </summary>
        Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
        Public Event Frmプリント範囲_Lost(ByVal e As Integer)
        Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
        ' The check-box and radio groups are not shown (Flag 0 in this program's definition), so
        ' these are never raised.
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

        Public mcnnMate As OracleConnection
        Public gobjCommDB As H1114YS.clsCommDB.mclsCommDB
        Public mstr画面定義_File As String
        ''' <summary>
        ''' Shown reads elements 1 to 4 of gudtCommandData and never element 0.
        ''' </summary>
        Public gudtCommandData() As udtCommandData
        Public gudtチェックボックス項目Data() As udtBox項目Data
        Public gudtラジオボックス項目Data() As udtBox項目Data
        ''' <summary>
        ''' Index 0 is unused. Load lays out indexes 1 to min(27, upper bound). The handlers and the
        ''' check read an entry only for boxes Load has shown, so a shorter array is not indexed
        ''' past its end.
        ''' </summary>
        Public gudt項目Data() As udt項目Data
        ''' <summary>
        ''' Indexes 1 to 24 match the key numbers; subFkey_Out tests this array for keyboard and
        ''' panel keys alike, and subFkey_Function copies it onto the buttons.
        ''' </summary>
        Public Fkey(24) As Boolean
        ''' <summary>
        ''' True lets F12 raise Out without running fnc入力チェック.
        ''' </summary>
        Public mblnChk_Cancel As Boolean
        ''' <summary>
        ''' Set in Shown from command field 1 or from the settings, and again whenever F13 is
        ''' entered.
        ''' </summary>
        Public glngIni担当者 As Long

        Public WithEvents CntHP As New cntHeaderPanel
        Public WithEvents CntFP As New cntFunctionPanel

        ''' <summary>
        ''' Slot 0 of each box array is unused, since the loops run from 1 to 27, and a field index
        ''' above 27 gets no box.
        ''' </summary>
        Private mlblName(27) As Label
        Private mtxtFrom(27) As H1114YS.NnsTextBox.NnsTextBox
        Private mtxtTo(27) As H1114YS.NnsTextBox.NnsTextBox

        ''' <summary>
        ''' Each constant is a field index into gudt項目Data and into the box arrays, so these fields
        ''' must sit at those positions in the definition.
        ''' </summary>
        Private Const C_店舗 As Integer = 1
        Private Const C_日付 As Integer = 3
        Private Const C_仕入先 As Integer = 7
        ''' <summary>
        ''' C_品番 gets its start values from the string fields and is exempt from the numeric check.
        ''' </summary>
        Private Const C_品番 As Integer = 16

        ''' <summary>
        ''' These properties expose fixed fields by name so that callers and Shown need no array
        ''' indexes.
        ''' </summary>
        Public ReadOnly Property txt店舗From As H1114YS.NnsTextBox.NnsTextBox
            Get
                Return mtxtFrom(C_店舗)
            End Get
        End Property
        Public ReadOnly Property txt店舗To As H1114YS.NnsTextBox.NnsTextBox
            Get
                Return mtxtTo(C_店舗)
            End Get
        End Property
        Public ReadOnly Property txt日付From As H1114YS.NnsTextBox.NnsTextBox
            Get
                Return mtxtFrom(C_日付)
            End Get
        End Property
        Public ReadOnly Property txt日付To As H1114YS.NnsTextBox.NnsTextBox
            Get
                Return mtxtTo(C_日付)
            End Get
        End Property
        Public ReadOnly Property txt仕入先From As H1114YS.NnsTextBox.NnsTextBox
            Get
                Return mtxtFrom(C_仕入先)
            End Get
        End Property
        Public ReadOnly Property txt仕入先To As H1114YS.NnsTextBox.NnsTextBox
            Get
                Return mtxtTo(C_仕入先)
            End Get
        End Property

        Public Sub New()
            Dim intI As Integer

            Me.ClientSize = New Size(1000, 640)
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.KeyPreview = True
            Me.BackColor = Color.FromArgb(224, 224, 224)
            ' All 27 label/box pairs are created hidden here. Load only positions and shows the
            ' fields with Flag 1, so unused pairs stay invisible and fnc入力チェック skips them.
            For intI = 1 To 27
                mlblName(intI) = New Label With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleRight, .Visible = False}
                ' The Tag holds the field index that the shared handlers read back; From and To
                ' share it.
                mtxtFrom(intI) = New H1114YS.NnsTextBox.NnsTextBox With {.Tag = intI, .Visible = False}
                mtxtTo(intI) = New H1114YS.NnsTextBox.NnsTextBox With {.Tag = intI, .Visible = False}
                ' One handler per event serves all 54 boxes.
                AddHandler mtxtFrom(intI).Enter, AddressOf subTxt_Enter
                AddHandler mtxtTo(intI).Enter, AddressOf subTxt_Enter
                AddHandler mtxtFrom(intI).Leave, AddressOf subTxt_Leave
                AddHandler mtxtTo(intI).Leave, AddressOf subTxt_Leave
                AddHandler mtxtFrom(intI).TextChanged, AddressOf subTxt_TextChanged
                AddHandler mtxtTo(intI).TextChanged, AddressOf subTxt_TextChanged
                Me.Controls.AddRange(New Control() {mlblName(intI), mtxtFrom(intI), mtxtTo(intI)})
            Next
            Me.Controls.Add(CntHP)
            Me.Controls.Add(CntFP)
        End Sub

        ''' <summary>Lays out every field with Flag 1 at PosX/PosY with its starting values.</summary>
        Private Sub Frmプリント範囲_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            Dim intI As Integer

            ' Math.Min stops the loop at 27 boxes and at the end of a shorter definition array;
            ' entries past 27 are ignored.
            For intI = 1 To Math.Min(27, gudt項目Data.GetUpperBound(0))
                With gudt項目Data(intI)
                    If .mintFlag <> 1 Then
                        Continue For
                    End If
                    mlblName(intI).Text = Trim(.mstrName)
                    ' The label is 160 px wide and ends 10 px before the box: PosX 300 puts it at
                    ' 130–290.
                    mlblName(intI).SetBounds(.mintPosX - 170, .mintPosY, 160, 22)
                    mtxtFrom(intI).SetBounds(.mintPosX, .mintPosY, .mintNnsMaxByte * 10 + 16, 22)
                    ' The To box starts 30 px right of the From box and has the same width: From
                    ' at 300, width 96, ends at 396, so To starts at 426.
                    mtxtTo(intI).SetBounds(mtxtFrom(intI).Right + 30, .mintPosY, mtxtFrom(intI).Width, 22)
                    mtxtFrom(intI).MaxLength = .mintNnsMaxByte
                    mtxtTo(intI).MaxLength = .mintNnsMaxByte
                    If .mintNoteFlag = 2 Then                   '日付: 本日
                        ' For a date field, today's date is used whatever Init values the
                        ' definition holds.
                        mtxtFrom(intI).Text = Format(Today, "yyyy/MM/dd")
                        mtxtTo(intI).Text = Format(Today, "yyyy/MM/dd")
                    ElseIf intI = C_品番 Then
                        mtxtFrom(intI).Text = Trim(.mstrInitFrom)
                        ' Only the From value is trimmed here; the To value is used as stored.
                        mtxtTo(intI).Text = .mstrInitTo
                    Else
                        ' Long start values appear as plain digits, so 0 shows as "0".
                        mtxtFrom(intI).Text = CStr(.mlngInitFrom)
                        mtxtTo(intI).Text = CStr(.mlngInitTo)
                    End If
                    mlblName(intI).Visible = True
                    mtxtFrom(intI).Visible = True
                    mtxtTo(intI).Visible = (.mintToTxtFlag = 1)
                End With
            Next
        End Sub

        ''' <summary>
        ''' Applies the command line: (1) operator, (2) date To, (3)/(4) store From/To; then raises
        ''' Frmプリント範囲_ShownGo.
        ''' </summary>
        Private Sub Frmプリント範囲_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
            ' A blank field 1 takes the operator from the settings without updating the header. A
            ' non-blank field goes through CLng and sub担当者_Set, which also redraws the header.
            If Trim(gudtCommandData(1).mstrConnand) <> "" Then
                Call sub担当者_Set(CLng(gudtCommandData(1).mstrConnand))
            Else
                glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
            End If
            If Trim(gudtCommandData(2).mstrConnand) <> "" Then
                ' The integer is formatted with a 0000/00/00 mask, which puts slashes after the
                ' fourth and sixth digits. Only the To date is replaced; the From date keeps the
                ' value Load gave it.
                txt日付To.Text = Format(CInt(gudtCommandData(2).mstrConnand), "0000/00/00")
            End If
            If Trim(gudtCommandData(3).mstrConnand) <> "" Then
                txt店舗From.Text = Trim(gudtCommandData(3).mstrConnand)
            End If
            If Trim(gudtCommandData(4).mstrConnand) <> "" Then
                txt店舗To.Text = Trim(gudtCommandData(4).mstrConnand)
            End If
            ' Raised after all four command fields are handled, whichever of them were blank.
            RaiseEvent Frmプリント範囲_ShownGo()
        End Sub

        ''' <summary>Enables the panel keys as Fkey says.</summary>
        Public Sub subFkey_Function()
            Dim intI As Integer
            For intI = 1 To 24
                ' This sets only Enabled; button visibility comes from cntsubFP_Disp(1).
                ' subFkey_Out checks Fkey again, so keyboard keys follow the same switches.
                CntFP.mbtnF(intI).Enabled = Fkey(intI)
            Next
        End Sub

        Private Sub Frmプリント範囲_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
            ' KeyPreview in the constructor lets the form see function keys before the focused box
            ' does, and Handled keeps the box from also processing them.
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
                e.Handled = True
                ' F1–F12 are consecutive key codes, so F3 gives 3, and Shift adds 12, so Shift+F3
                ' gives 15.
                Call subFkey_Out(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
            End If
        End Sub

        Private Sub CntFP_cntFP_Click(ByVal intKey As Integer) Handles CntFP.cntFP_Click
            Call subFkey_Out(intKey)
        End Sub

        ''' <summary>
        ''' Raises Frmプリント範囲_Out(intKey) when the key is enabled. 13 first asks for the new
        ''' operator; 12 runs only when every shown box holds a valid value.
        ''' </summary>
        Private Sub subFkey_Out(ByVal intKey As Integer)
            ' A disabled key does nothing at all: no event, no prompt and no check.
            If Fkey(intKey) = False Then
                Exit Sub
            End If
            ' 13 is Shift+F1. The prompt defaults to the current operator in five digits. A
            ' cancelled or non-numeric answer keeps the operator, but Out(13) is still raised.
            If intKey = 13 Then
                Dim strTanto As String = InputBox("担当者番号を入力してください。", "担当者", Format(glngIni担当者, "00000"))
                If IsNumeric(strTanto) Then
                    Call sub担当者_Set(CLng(strTanto))
                End If
            End If
            ' 12 is plain F12. A failed check leaves focus and message on the first bad box and
            ' raises nothing.
            If intKey = 12 AndAlso mblnChk_Cancel = False AndAlso fnc入力チェック() = False Then
                Exit Sub
            End If
            RaiseEvent Frmプリント範囲_Out(intKey)
        End Sub

        Private Sub sub担当者_Set(ByVal lng担当者 As Long)
            glngIni担当者 = lng担当者
            ' Slot 8 holds the operator value in the header; 42 shows as "00042" once mcntHP_Disp
            ' redraws.
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            Call CntHP.mcntHP_Disp()
        End Sub

        ''' <summary>
        ''' An empty or invalid shown box (a date that is no date, a number that is no number) gets
        ''' its Memo1 in the message line and the focus; False then.
        ''' </summary>
        Private Function fnc入力チェック() As Boolean
            Dim intI As Integer
            ' Fields are scanned in index order with From before To, so the first bad box on that
            ' order gets focus and the message.
            For intI = 1 To 27
                For Each txt As H1114YS.NnsTextBox.NnsTextBox In New H1114YS.NnsTextBox.NnsTextBox() {mtxtFrom(intI), mtxtTo(intI)}
                    If txt.Visible = False Then
                        Continue For
                    End If
                    Dim strText As String = Trim(txt.Text)
                    ' Rejects an empty box, a date field that IsDate refuses, and any other field
                    ' except C_品番 that IsNumeric refuses; C_品番 only needs to be non-empty.
                    If strText = "" OrElse
                       (gudt項目Data(intI).mintNoteFlag = 2 AndAlso IsDate(strText) = False) OrElse
                       (gudt項目Data(intI).mintNoteFlag <> 2 AndAlso intI <> C_品番 AndAlso IsNumeric(strText) = False) Then
                        ' Focus can raise Enter, which writes the same Memo1 and raises TxtIn; the
                        ' message is set again below either way.
                        txt.Focus()
                        CntFP.mcntFPstrMsg = Trim(gudt項目Data(intI).mstrMemo1)
                        Call CntFP.cntsubFP_Disp(5)
                        Return False
                    End If
                Next
            Next
            Return True
        End Function

        Private Sub subTxt_Enter(sender As Object, e As EventArgs)
            ' The Tag set in the constructor gives the field index.
            Dim intI As Integer = CInt(CType(sender, Control).Tag)
            CntFP.mcntFPstrMsg = Trim(gudt項目Data(intI).mstrMemo1)
            Call CntFP.cntsubFP_Disp(5)
            RaiseEvent Frmプリント範囲_TxtIn(intI)
        End Sub

        Private Sub subTxt_Leave(sender As Object, e As EventArgs)
            RaiseEvent Frmプリント範囲_Lost(CInt(CType(sender, Control).Tag))
        End Sub

        Private Sub subTxt_TextChanged(sender As Object, e As EventArgs)
            RaiseEvent Frmプリント範囲_Txtchg(CInt(CType(sender, Control).Tag))
        End Sub

    End Class

    ''' <summary>
    ''' Header panel: title (0), program id (1), version (2), then store, terminal and operator
    ''' captions and values (3–8), spare (9, 10) and printer (11).
    ''' </summary>
    Public Class cntHeaderPanel
        Inherits Panel

        ''' <summary>
        ''' Callers fill slots 0 to 11 and then call mcntHP_Disp, which copies them onto the labels.
        ''' </summary>
        Public mcntHP_NAME(11) As String
        Friend mlblHP(11) As Label

        Public Sub New()
            Dim intI As Integer
            Me.Dock = DockStyle.Top
            Me.Height = 70
            For intI = 0 To 11
                mlblHP(intI) = New Label With {.AutoSize = True}
                Me.Controls.Add(mlblHP(intI))
            Next
            ' Only the title gets a fixed place; mcntHP_Disp lays out labels 1 to 11 on one row.
            mlblHP(0).Font = New Font(Me.Font.FontFamily, 16, FontStyle.Bold)
            mlblHP(0).Location = New Point(10, 6)
        End Sub

        Public Sub mcntHP_Init()
            Me.BackColor = Color.Navy
            Me.ForeColor = Color.White
            ' ReDim leaves every slot Nothing, so a following mcntHP_Disp blanks all labels.
            ReDim mcntHP_NAME(11)
        End Sub

        Public Sub mcntHP_Disp()
            Dim intI As Integer
            Dim intX As Integer = 10
            For intI = 0 To 11
                mlblHP(intI).Text = mcntHP_NAME(intI)
                If intI > 0 Then
                    mlblHP(intI).Location = New Point(intX, 44)
                    ' After an odd index the gap is 2 px, after an even one 24 px, so pairs 1–2,
                    ' 3–4 and so on sit together. A label 1 at x 10 with width 50 puts label 2 at
                    ' 62.
                    intX = intX + mlblHP(intI).PreferredWidth + If(intI Mod 2 = 0, 24, 2)
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Function panel: message line (5), progress bar (6) and the keys F1–F12, Shift+F1–F12 (1).
    ''' mcntFPintPbar(0) is the maximum, (1) the value.
    ''' </summary>
    Public Class cntFunctionPanel
        Inherits Panel

        ''' <summary>
        ''' Carries the key number 1 to 24 from the button's Tag.
        ''' </summary>
        Public Event cntFP_Click(ByVal intKey As Integer)

        ''' <summary>
        ''' Per-key arrays use indexes 1 to 24; index 0 is unused.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean
        Public mcntFPstrL_NAME(24) As String
        Public mcntFPstrB_NAME(24) As String
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPintPbar(1) As Integer
        Public mcntFPstrMsg As String
        Friend mbtnF(24) As Button
        Friend mlblMsg As New Label With {.Location = New Point(10, 4), .Size = New Size(960, 20)}
        Friend mpbrBar As New ProgressBar With {.Location = New Point(10, 26), .Size = New Size(960, 14)}

        Public Sub New()
            Dim intI As Integer
            Me.Dock = DockStyle.Bottom
            Me.Height = 130
            Me.Controls.Add(mlblMsg)
            Me.Controls.Add(mpbrBar)
            For intI = 1 To 24
                ' Keys fill two rows of 12: key n sits in column (n-1) Mod 12 and row (n-1) \ 12,
                ' so key 14 is column 1, row 1, at x 90, y 84.
                mbtnF(intI) = New Button With {.Tag = intI, .Visible = False, .Size = New Size(78, 40),
                                               .Location = New Point(10 + ((intI - 1) Mod 12) * 80, 42 + ((intI - 1) \ 12) * 42)}
                AddHandler mbtnF(intI).Click, AddressOf subBtn_Click
                Me.Controls.Add(mbtnF(intI))
            Next
        End Sub

        Public Sub mcntFP_Init()
            ' ReDim resets every name to Nothing, so the next cntsubFP_Disp(1) hides all buttons.
            ReDim mcntFPintF_FUNC(24)
            ReDim mcntFPstrL_NAME(24)
            ReDim mcntFPstrB_NAME(24)
            ReDim mcntFPcolBColor(24)
            ReDim mcntFPcolFColor(24)
            ReDim mcntFPintPbar(1)
            mcntFPstrMsg = ""
        End Sub

        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Dim intI As Integer
            Select Case intMode
                Case 1                  'キー
                    For intI = 1 To 24
                        mbtnF(intI).Text = mcntFPstrL_NAME(intI) & vbCrLf & mcntFPstrB_NAME(intI)
                        mbtnF(intI).BackColor = mcntFPcolBColor(intI)
                        mbtnF(intI).ForeColor = mcntFPcolFColor(intI)
                        ' A button shows only when its upper name is non-empty; VB compares
                        ' Nothing as "", so Nothing hides it too.
                        mbtnF(intI).Visible = (mcntFPstrL_NAME(intI) <> "")
                    Next
                Case 5                  'メッセージ
                    mlblMsg.Text = mcntFPstrMsg
                Case 6                  'プログレスバー
                    ' Both values are clamped into the range ProgressBar allows: a negative
                    ' maximum becomes 0, and with maximum 100 a value of 150 becomes 100.
                    mpbrBar.Maximum = Math.Max(0, mcntFPintPbar(0))
                    mpbrBar.Value = Math.Min(Math.Max(0, mcntFPintPbar(1)), mpbrBar.Maximum)
            End Select
        End Sub

        Private Sub subBtn_Click(sender As Object, e As EventArgs)
            RaiseEvent cntFP_Click(CInt(CType(sender, Button).Tag))
        End Sub
    End Class

End Namespace
