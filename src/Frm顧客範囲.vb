Option Explicit On

''' <summary>
''' 顧客範囲: the range dialog. Its items, check groups and radio groups are built from the
''' definition arrays that the caller hands over before it is shown; its function keys are raised
''' to the caller through Frm顧客範囲_Out.
''' </summary>
Public Class Frm顧客範囲
    Inherits Form

    ''' <summary>
    ''' Raised with the key number 1 to 24 for every enabled function key, whether it was pressed or
    ''' clicked.
    ''' </summary>
    Public Event Frm顧客範囲_Out(ByVal e As Integer)
    ''' <summary>
    ''' Raised at the start of Shown, so the caller can still change gudt項目Data and the store
    ''' setting before the dialog applies them.
    ''' </summary>
    Public Event Frm顧客範囲_ShownGo()

    Public CntHP As New CntHP
    ''' <summary>
    ''' WithEvents lets CntFP_cntFP_Click receive the panel's button clicks.
    ''' </summary>
    Public WithEvents CntFP As New CntFP

    ''' <summary>
    ''' Each From/To pair is one item; mtxtFrom and mtxtTo list the pairs in item number order 1 to
    ''' 14, matching the gudt項目Data index.
    ''' </summary>
    Public txt店舗From As New NnsTextBox.NnsTextBox, txt店舗To As New NnsTextBox.NnsTextBox
    Public txt年月From As New NnsTextBox.NnsTextBox, txt年月To As New NnsTextBox.NnsTextBox
    Public txt日付From As New NnsTextBox.NnsTextBox, txt日付To As New NnsTextBox.NnsTextBox
    Public txt分類From As New NnsTextBox.NnsTextBox, txt分類To As New NnsTextBox.NnsTextBox
    Public txt部門From As New NnsTextBox.NnsTextBox, txt部門To As New NnsTextBox.NnsTextBox
    Public txt商品From As New NnsTextBox.NnsTextBox, txt商品To As New NnsTextBox.NnsTextBox
    Public txt得意先From As New NnsTextBox.NnsTextBox, txt得意先To As New NnsTextBox.NnsTextBox
    Public txt誕生基準日From As New NnsTextBox.NnsTextBox, txt誕生基準日To As New NnsTextBox.NnsTextBox
    Public txt年齢From As New NnsTextBox.NnsTextBox, txt年齢To As New NnsTextBox.NnsTextBox
    Public txt生年月日From As New NnsTextBox.NnsTextBox, txt生年月日To As New NnsTextBox.NnsTextBox
    Public txt地区From As New NnsTextBox.NnsTextBox, txt地区To As New NnsTextBox.NnsTextBox
    Public txtランクFrom As New NnsTextBox.NnsTextBox, txtランクto As New NnsTextBox.NnsTextBox
    Public txt郵便From As New NnsTextBox.NnsTextBox, txt郵便To As New NnsTextBox.NnsTextBox
    Public txt順位From As New NnsTextBox.NnsTextBox, txt順位To As New NnsTextBox.NnsTextBox

    ''' <summary>
    ''' Aliases of group 1's boxes in mchkBox and mrbnBox, so the caller can read their state.
    ''' </summary>
    Public chk1_1, chk1_2 As CheckBox
    Public rbn1_1, rbn1_2, rbn1_3, rbn1_4 As RadioButton

    ''' <summary>
    ''' Indexed by key number; a key whose flag is False is ignored from the keyboard as well as
    ''' from the panel.
    ''' </summary>
    Public Fkey(24) As Boolean
    Public mblnChk_Cancel As Boolean
    ''' <summary>
    ''' True while an entry is invalid.
    ''' </summary>
    Public mblnERR_On As Boolean
    ''' <summary>
    ''' Copied from modMT2171 on Load and replaced after a successful staff change.
    ''' </summary>
    Public glngIni担当者 As Long
    Public gobjCommDB As ClsCommDB
    Public mcnnMate As Npgsql.NpgsqlConnection
    Public mstr画面定義_File As String

    ''' <summary>
    ''' The definition arrays are used from index 1; element 0 is never read here.
    ''' </summary>
    Public gudt項目Data(14) As udt項目Data
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudtCommandData(5) As udtCommandData

    ''' <summary>
    ''' The index is the item number; element 0 is Nothing.
    ''' </summary>
    Private mtxtFrom(14), mtxtTo(14) As NnsTextBox.NnsTextBox
    ''' <summary>
    ''' Indexed (group, box) from 1: two check groups and three radio groups, each of six boxes.
    ''' </summary>
    Private mchkBox(2, 6) As CheckBox
    Private mrbnBox(3, 6) As RadioButton

    ''' <summary>
    ''' The mintNoteFlag value that marks a date item.
    ''' </summary>
    Private Const C_日付項目 As Integer = 2
    ''' <summary>
    ''' Shift+F1, since Shift adds 12 to the F-key number.
    ''' </summary>
    Private Const C_担当者 As Integer = 13

    Public Sub New()
        Dim intG, intN As Integer

        Me.Text = gstrPGMID
        Me.ClientSize = New Size(1016, 740)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        ' Lets the form's KeyDown see the F-keys even while a text box has the focus.
        Me.KeyPreview = True
        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)

        mtxtFrom = New NnsTextBox.NnsTextBox() {Nothing, txt店舗From, txt年月From, txt日付From, txt分類From, txt部門From, txt商品From, _
            txt得意先From, txt誕生基準日From, txt年齢From, txt生年月日From, txt地区From, txtランクFrom, txt郵便From, txt順位From}
        mtxtTo = New NnsTextBox.NnsTextBox() {Nothing, txt店舗To, txt年月To, txt日付To, txt分類To, txt部門To, txt商品To, _
            txt得意先To, txt誕生基準日To, txt年齢To, txt生年月日To, txt地区To, txtランクto, txt郵便To, txt順位To}
        ' All boxes exist before Load, so the aliases below and subGroup_Set always find them,
        ' even in groups that are never shown.
        For intN = 1 To 6
            For intG = 1 To 2
                mchkBox(intG, intN) = New CheckBox
            Next
            For intG = 1 To 3
                mrbnBox(intG, intN) = New RadioButton
            Next
        Next
        chk1_1 = mchkBox(1, 1)
        chk1_2 = mchkBox(1, 2)
        rbn1_1 = mrbnBox(1, 1)
        rbn1_2 = mrbnBox(1, 2)
        rbn1_3 = mrbnBox(1, 3)
        rbn1_4 = mrbnBox(1, 4)
    End Sub

    ''' <summary>
    ''' Builds the screen from the definition arrays: items with mintFlag other than 0, and the
    ''' check and radio groups whose mintFlag is 1.
    ''' </summary>
    Private Sub Frm顧客範囲_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intI, intG As Integer
        Dim lblName, lblKara As Label
        ' gobjCommDB.mintSYSDATE must already hold an eight-digit yyyymmdd value, or ParseExact
        ' throws.
        Dim dteSys As Date = Date.ParseExact(gobjCommDB.mintSYSDATE.ToString, "yyyyMMdd", Nothing)

        glngIni担当者 = modMT2171.glngIni担当者

        ' Controls are built for all 14 items; mintFlag only decides visibility.
        For intI = 1 To 14
            With gudt項目Data(intI)
                lblName = New Label
                lblName.Text = .mstrName.Trim
                ' The caption sits right-aligned in the 190 pixels to the left of the From box.
                lblName.SetBounds(.mintPosX - 190, .mintPosY + 3, 185, 20)
                lblName.TextAlign = ContentAlignment.MiddleRight
                lblName.Visible = .mintFlag <> 0
                Me.Controls.Add(lblName)

                mtxtFrom(intI).MaxByte = .mintNnsMaxByte
                ' The width follows the byte length, with a floor of 10: MaxByte 5 gives 102
                ' pixels (10 × 9 + 12), and MaxByte 13 gives 129.
                mtxtFrom(intI).SetBounds(.mintPosX, .mintPosY, Math.Max(.mintNnsMaxByte, 10) * 9 + 12, 22)
                mtxtTo(intI).MaxByte = .mintNnsMaxByte
                ' The To box starts 30 pixels right of the From box, with the tilde label placed
                ' in the gap at +5.
                mtxtTo(intI).SetBounds(mtxtFrom(intI).Right + 30, .mintPosY, mtxtFrom(intI).Width, 22)
                lblKara = New Label
                lblKara.Text = "～"
                lblKara.SetBounds(mtxtFrom(intI).Right + 5, .mintPosY + 3, 20, 20)
                lblKara.Visible = .mintFlag <> 0 And .mintToTxtFlag = 1
                ' The tilde label is kept in Tag, so Shown can hide or show it together with its
                ' To box.
                mtxtTo(intI).Tag = lblKara
                Me.Controls.Add(lblKara)

                If .mintNoteFlag = C_日付項目 Then
                    ' Item 2 (年月) shows year and month, and other date items show the full date;
                    ' both ends start at the system date.
                    mtxtFrom(intI).Text = Format(dteSys, IIf(intI = 2, "yyyy/MM", "yyyy/MM/dd"))
                    mtxtTo(intI).Text = mtxtFrom(intI).Text
                Else
                    ' Non-date items start at the definition's limits, the same values
                    ' fncItem_Check enforces, so untouched entries pass.
                    mtxtFrom(intI).Text = .mlngInitFrom.ToString
                    mtxtTo(intI).Text = .mlngInitTo.ToString
                End If
                ' From gets the even tab index and To the odd one: mintIndex 3 gives 6 and 7.
                mtxtFrom(intI).TabIndex = .mintIndex * 2
                mtxtTo(intI).TabIndex = .mintIndex * 2 + 1
                mtxtFrom(intI).Visible = .mintFlag <> 0
                mtxtTo(intI).Visible = .mintFlag <> 0 And .mintToTxtFlag = 1
                Me.Controls.Add(mtxtFrom(intI))
                Me.Controls.Add(mtxtTo(intI))
                ' Handlers are attached after the initial texts are set, so Load's own assignments
                ' raise no checks; one explicit check follows at the end.
                AddHandler mtxtFrom(intI).TextChanged, AddressOf subInput_Changed
                AddHandler mtxtTo(intI).TextChanged, AddressOf subInput_Changed
                AddHandler mtxtFrom(intI).Enter, AddressOf subInput_Enter
                AddHandler mtxtTo(intI).Enter, AddressOf subInput_Enter
                AddHandler mtxtFrom(intI).Leave, AddressOf subInput_Leave
                AddHandler mtxtTo(intI).Leave, AddressOf subInput_Leave
            End With
        Next

        For intG = 1 To 2
            Call subGroup_Set(gudtチェックボックス項目Data(intG), mchkBox, intG)
        Next
        For intG = 1 To 3
            Call subGroup_Set(gudtラジオボックス項目Data(intG), mrbnBox, intG)
        Next

        CntHP.mcntHP_Disp()
        Call subInput_Check()
    End Sub

    ''' <summary>
    ''' One check or radio group: caption, location, size, and the boxes whose flag is on.
    ''' </summary>
    Private Sub subGroup_Set(ByVal udtGroup As udtボックス項目Data, ByVal objBoxes As Object, ByVal intG As Integer)
        Dim gbxGroup As GroupBox
        Dim intN As Integer
        Dim btnBox As ButtonBase

        ' A group whose mintFlag is not 1 is never added to the form, so its boxes are not on
        ' screen.
        If udtGroup.mintFlag <> 1 Then Exit Sub
        gbxGroup = New GroupBox
        With udtGroup
            gbxGroup.Text = .mstrGbxNm
            gbxGroup.SetBounds(.mintLocationX, .mintLocationY, .mintSizeWidth, .mintSizeHeight)
            For intN = 1 To 6
                ' objBoxes is an Object, so the same loop serves both the CheckBox array and the
                ' RadioButton array.
                btnBox = objBoxes(intG, intN)
                Select Case intN
                    Case 1 : Call subBox_Set(btnBox, .mblnchkNm1Flag, .mintchkNm1_X, .mintchkNm1_Y, .mstrchkNm1, .mblnchkNm1_Chk)
                    Case 2 : Call subBox_Set(btnBox, .mblnchkNm2Flag, .mintchkNm2_X, .mintchkNm2_Y, .mstrchkNm2, .mblnchkNm2_Chk)
                    Case 3 : Call subBox_Set(btnBox, .mblnchkNm3Flag, .mintchkNm3_X, .mintchkNm3_Y, .mstrchkNm3, .mblnchkNm3_Chk)
                    Case 4 : Call subBox_Set(btnBox, .mblnchkNm4Flag, .mintchkNm4_X, .mintchkNm4_Y, .mstrchkNm4, .mblnchkNm4_Chk)
                    Case 5 : Call subBox_Set(btnBox, .mblnchkNm5Flag, .mintchkNm5_X, .mintchkNm5_Y, .mstrchkNm5, .mblnchkNm5_Chk)
                    Case 6 : Call subBox_Set(btnBox, .mblnchkNm6Flag, .mintchkNm6_X, .mintchkNm6_Y, .mstrchkNm6, .mblnchkNm6_Chk)
                End Select
                ' Hidden boxes are added too; their coordinates are relative to the group box.
                gbxGroup.Controls.Add(btnBox)
            Next
        End With
        Me.Controls.Add(gbxGroup)
    End Sub

    Private Sub subBox_Set(ByVal btnBox As ButtonBase, ByVal blnFlag As Boolean, ByVal intX As Integer, ByVal intY As Integer, _
                           ByVal strName As String, ByVal blnChk As Boolean)
        btnBox.Visible = blnFlag
        btnBox.Text = Trim(strName)
        btnBox.SetBounds(intX, intY, 140, 22)
        ' A check box takes the flag either way, but a radio button is only ever set to True,
        ' because checking it clears its siblings in the group box; with several flags on, the
        ' last one wins.
        If TypeOf btnBox Is CheckBox Then
            CType(btnBox, CheckBox).Checked = blnChk
        ElseIf blnChk Then
            CType(btnBox, RadioButton).Checked = True
        End If
    End Sub

    ''' <summary>
    ''' After the caller's ShownGo handler, the store item follows what it set: with a fixed store
    ''' the store box holds that store and is locked.
    ''' </summary>
    Private Sub Frm顧客範囲_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim intI As Integer

        ' The caller's handler runs first. The loop below then re-reads gudt項目Data, so its changes
        ' to mintFlag or mintToTxtFlag reach the To boxes and tilde labels, while captions and
        ' From boxes keep their Load visibility.
        RaiseEvent Frm顧客範囲_ShownGo()

        For intI = 1 To 14
            mtxtTo(intI).Visible = gudt項目Data(intI).mintFlag <> 0 And gudt項目Data(intI).mintToTxtFlag = 1
            CType(mtxtTo(intI).Tag, Label).Visible = gudt項目Data(intI).mintFlag <> 0 And gudt項目Data(intI).mintToTxtFlag = 1
        Next
        ' Any store other than 99999 fixes the processing store: the store is written into the
        ' box, and the box is locked.
        If gintIni処理店舗 <> 99999 Then
            txt店舗From.Text = gintIni処理店舗.ToString
            txt店舗From.Enabled = False
            ' Input starts at the date item, and the entries are checked again with the new store
            ' text.
            txt日付From.Focus()
            Call subInput_Check()
        ElseIf gudt項目Data(1).mintFlag <> 0 Then
            txt店舗From.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Under Mono the dialogs that the keys showed keep this form as their owner, and their
    ''' finalizers lay it out again when the program ends, after its fonts are freed: a closed range
    ''' dialog is laid out no more.
    ''' </summary>
    Private Sub Frm顧客範囲_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Me.SuspendLayout()
    End Sub

    ''' <summary>
    ''' Enables the function key buttons as Fkey says.
    ''' </summary>
    Public Sub subFkey_Function()
        Dim intI As Integer

        ' Element 0 is skipped; mode 1 then redraws the text, colours and enabled state of every
        ' key.
        For intI = 1 To 24
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

    Private Sub Frm顧客範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' The key number is the F-key number, plus 12 with Shift: Shift+F3 gives 15. Handled keeps
        ' the key from reaching the text box.
        If e.KeyCode >= Keys.F1 And e.KeyCode <= Keys.F12 Then
            e.Handled = True
            Call subFunc(e.KeyCode - Keys.F1 + 1 + IIf(e.Shift, 12, 0))
        End If
    End Sub

    ''' <summary>
    ''' A panel click takes the same path as the keyboard.
    ''' </summary>
    Private Sub CntFP_cntFP_Click(ByVal intKey As Integer) Handles CntFP.cntFP_Click
        Call subFunc(intKey)
    End Sub

    Private Sub subFunc(ByVal intKey As Integer)
        ' The panel disables its buttons, but keystrokes need this check.
        If Not Fkey(intKey) Then Exit Sub
        ' The caller handles the key first.
        RaiseEvent Frm顧客範囲_Out(intKey)
        ' The staff change runs after the host, which clears the message line for every key.
        If intKey = C_担当者 Then Call sub担当者変更()
        ' Under Mono the keyboard focus does not come back by itself after a dialog of the key.
        If Me.Visible AndAlso Me.ActiveControl IsNot Nothing Then Me.ActiveControl.Focus()
    End Sub

    ''' <summary>
    ''' Shift+F1 担当者: a staff number found in the staff master becomes glngIni担当者 and is shown
    ''' in the header.
    ''' </summary>
    Private Sub sub担当者変更()
        Dim strInput As String

        ' The current staff number is offered zero-padded to five digits: 123 shows as 00123.
        strInput = InputBox("担当者番号を入力してください。", Me.Text, Format(glngIni担当者, "00000"))
        ' Cancel or an empty entry leaves everything unchanged.
        If strInput = "" Then Exit Sub
        If IsNumeric(strInput) Then
            ' The lookup runs on the shared gobjTanto with the company from the settings.
            gobjTanto.mintKaisya = gintIni会社
            gobjTanto.mlngCd = CLng(strInput)
            If gobjTanto.fncTanto_Check() Then
                glngIni担当者 = CLng(strInput)
                ' Header slot 8 shows the staff number.
                CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                CntHP.mcntHP_Disp()
                CntFP.mcntFPstrMsg = gobjTanto.mstrTanto_Name
                CntFP.cntsubFP_Disp(5)
                Exit Sub
            End If
        End If
        ' A non-numeric or unknown number shows message 17; if that message is missing, the line
        ' keeps its previous text.
        If gobjCommDB.FncGET_MSG(17, 17) Then CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
        CntFP.cntsubFP_Disp(5)
    End Sub

    Private Sub subInput_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' Selecting all lets the first keystroke replace the entry.
        CType(sender, TextBox).SelectAll()
    End Sub

    ''' <summary>
    ''' A date item typed as yyyymmdd (or yyyymm) is shown as yyyy/MM/dd (or yyyy/MM).
    ''' </summary>
    Private Sub subInput_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim intI As Integer = fncItem_Index(sender)
        Dim strText As String = CType(sender, TextBox).Text

        ' Only digit-only entries are reformatted, so text that already holds slashes is left
        ' alone: 12345678 becomes 1234/56/78. The split does not check the date; fncItem_Check
        ' does.
        If gudt項目Data(intI).mintNoteFlag <> C_日付項目 Or Not IsNumeric(strText) Then Exit Sub
        If strText.Length = 8 Then
            CType(sender, TextBox).Text = strText.Substring(0, 4) & "/" & strText.Substring(4, 2) & "/" & strText.Substring(6, 2)
        ElseIf strText.Length = 6 Then
            CType(sender, TextBox).Text = strText.Substring(0, 4) & "/" & strText.Substring(4, 2)
        End If
    End Sub

    Private Sub subInput_Changed(ByVal sender As Object, ByVal e As EventArgs)
        Call subInput_Check()
    End Sub

    Private Function fncItem_Index(ByVal objBox As Object) As Integer
        Dim intI As Integer

        For intI = 1 To 14
            ' Is compares identity, so the item is found whether its From or its To box raised the
            ' event; any other control gives 0.
            If objBox Is mtxtFrom(intI) Or objBox Is mtxtTo(intI) Then Return intI
        Next
        Return 0
    End Function

    ''' <summary>
    ''' mblnERR_On is True while a shown entry is not numeric, is outside its definition's range,
    ''' has From above To, or (date items) is not a date; the item's mstrMemo1 is then shown.
    ''' </summary>
    Private Sub subInput_Check()
        Dim intI As Integer
        Dim blnErr As Boolean = False

        For intI = 1 To 14
            ' Hidden items are skipped; the first failing item in item order wins, and only its
            ' memo is shown.
            If gudt項目Data(intI).mintFlag <> 0 AndAlso Not fncItem_Check(intI) Then
                blnErr = True
                CntFP.mcntFPstrMsg = gudt項目Data(intI).mstrMemo1.Trim
                Exit For
            End If
        Next
        ' The line is cleared only when an error has just gone away, so messages such as the staff
        ' name are not wiped at every keystroke.
        If Not blnErr And mblnERR_On Then CntFP.mcntFPstrMsg = ""
        mblnERR_On = blnErr
        CntFP.cntsubFP_Disp(5)
    End Sub

    Private Function fncItem_Check(ByVal intI As Integer) As Boolean
        ' Hyphens are dropped from both ends before any test.
        Dim strFrom As String = Replace(mtxtFrom(intI).Text, "-", "")
        Dim strTo As String = Replace(mtxtTo(intI).Text, "-", "")
        ' The To entry counts only when the definition shows it.
        Dim blnTo As Boolean = gudt項目Data(intI).mintToTxtFlag = 1

        With gudt項目Data(intI)
            If .mintNoteFlag = C_日付項目 Then
                If Not IsDate(strFrom) Then Return False
                If blnTo AndAlso Not IsDate(strTo) Then Return False
                ' True when there is no To entry, or when the From date is not later than the To
                ' date.
                Return Not blnTo OrElse CDate(strFrom) <= CDate(strTo)
            End If
            ' Slashes are ignored in numeric items, so 12/3 is read as 123.
            strFrom = Replace(strFrom, "/", "")
            strTo = Replace(strTo, "/", "")
            ' Decimal keeps long digit strings comparable, and From must lie within
            ' mlngInitFrom..mlngInitTo: with limits 1..99999, both 0 and 100000 fail.
            If Not IsNumeric(strFrom) OrElse CDec(strFrom) < .mlngInitFrom OrElse CDec(strFrom) > .mlngInitTo Then Return False
            If Not blnTo Then Return True
            If Not IsNumeric(strTo) OrElse CDec(strTo) < .mlngInitFrom OrElse CDec(strTo) > .mlngInitTo Then Return False
            Return CDec(strFrom) <= CDec(strTo)
        End With
    End Function

End Class
