Option Explicit On

''' <summary>
''' ファンクションパネル: the function keys (F1–F12 and Shift+F1–F12), the message line and the
''' progress bar.
''' </summary>
Public Class CntFP
    Inherits UserControl

    ''' <summary>
    ''' Indexed by key number 1 to 24 (1–12 are F1–F12, 13–24 are Shift+F1–F12); element 0 is never
    ''' read. Changes appear only at the next cntsubFP_Disp(1).
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean
    Public mcntFPstrL_NAME(24) As String
    Public mcntFPstrB_NAME(24) As String
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    Public mcntFPstrMsg As String
    ''' <summary>
    ''' 0 maximum, 1 value.
    ''' </summary>
    Public mcntFPintPbar(1) As Integer

    ''' <summary>
    ''' Raised when a function key button is clicked, with its number 1 to 24.
    ''' </summary>
    Public Event cntFP_Click(ByVal intKey As Integer)

    ''' <summary>
    ''' Element 0 stays Nothing; the constructor creates elements 1 to 24.
    ''' </summary>
    Private mbtnFunc(24) As Button
    Private mlblMsg As New Label
    Private mpbrBar As New ProgressBar

    Public Sub New()
        Dim intI As Integer

        Me.Height = 108
        mlblMsg.SetBounds(4, 2, 760, 22)
        mlblMsg.ForeColor = Color.Blue
        mpbrBar.SetBounds(770, 2, 240, 20)
        Me.Controls.Add(mlblMsg)
        Me.Controls.Add(mpbrBar)
        For intI = 1 To 24
            mbtnFunc(intI) = New Button
            ' Keys 1–12 form the first row and 13–24 the second: key 13 lands at x 4, y 67 (26 +
            ' 41), and key 12 at x 928 (4 + 11 × 84).
            mbtnFunc(intI).SetBounds(4 + ((intI - 1) Mod 12) * 84, 26 + ((intI - 1) \ 12) * 41, 82, 39)
            ' The Tag carries the key number, so the one shared click handler can raise it.
            mbtnFunc(intI).Tag = intI
            mbtnFunc(intI).TabStop = False
            AddHandler mbtnFunc(intI).Click, AddressOf subFunc_Click
            Me.Controls.Add(mbtnFunc(intI))
        Next
        Call mcntFP_Init()
    End Sub

    Public Sub mcntFP_Init()
        ' ReDim leaves every key disabled, unnamed and with empty colours, and the bar at 0 of 0;
        ' nothing is redrawn until cntsubFP_Disp.
        ReDim mcntFPintF_FUNC(24)
        ReDim mcntFPstrL_NAME(24)
        ReDim mcntFPstrB_NAME(24)
        ReDim mcntFPcolBColor(24)
        ReDim mcntFPcolFColor(24)
        ReDim mcntFPintPbar(1)
        mcntFPstrMsg = ""
    End Sub

    ''' <summary>
    ''' 1 shows the keys, 5 the message and 6 the progress bar.
    ''' </summary>
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Dim intI As Integer

        Select Case intMode
            Case 1
                For intI = 1 To 24
                    With mbtnFunc(intI)
                        .Text = mcntFPstrL_NAME(intI) & vbCrLf & mcntFPstrB_NAME(intI)
                        .Enabled = mcntFPintF_FUNC(intI)
                        ' An empty colour falls back to the system button colours.
                        .BackColor = IIf(mcntFPcolBColor(intI).IsEmpty, SystemColors.Control, mcntFPcolBColor(intI))
                        .ForeColor = IIf(mcntFPcolFColor(intI).IsEmpty, SystemColors.ControlText, mcntFPcolFColor(intI))
                    End With
                Next
            Case 5
                mlblMsg.Text = mcntFPstrMsg
            Case 6
                ' Maximum is at least 1 and the value is clamped into 0..Maximum: maximum 0 with
                ' value 5 shows as 1 of 1.
                mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 1)
                mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
        End Select
        ' Repaints at once, so the message or bar shows even while the caller is still busy on the
        ' UI thread.
        Me.Update()
    End Sub

    Private Sub subFunc_Click(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent cntFP_Click(CInt(CType(sender, Button).Tag))
    End Sub
End Class
