Option Explicit On

''' <summary>
''' 画面ヘッダー: title, program name, version, store, terminal, staff and printer.
''' </summary>
Public Class CntHP
    Inherits UserControl

    ''' <summary>
    ''' Index 0 is the title; index 8 receives the staff number from the range dialog. Set the
    ''' names, then call mcntHP_Disp.
    ''' </summary>
    Public mcntHP_NAME(11) As String
    Private mlblName(11) As Label

    ''' <summary>
    ''' Position (x, y, width) of each name; 9 and 10 are not shown.
    ''' </summary>
    Private Shared ReadOnly mintPos(,) As Integer = {{0, 4, 1016}, {8, 48, 150}, {160, 48, 100}, {270, 48, 70}, {340, 48, 60}, _
        {410, 48, 70}, {480, 48, 60}, {550, 48, 60}, {610, 48, 70}, {0, 0, 0}, {0, 0, 0}, {700, 48, 310}}

    Public Sub New()
        Dim intI As Integer

        Me.Height = 76
        Me.BackColor = Color.Navy
        ' Every label is created, but a label whose width in mintPos is 0 stays hidden.
        For intI = 0 To 11
            mlblName(intI) = New Label
            With mlblName(intI)
                .ForeColor = Color.White
                .SetBounds(mintPos(intI, 0), mintPos(intI, 1), mintPos(intI, 2), 24)
                .Visible = mintPos(intI, 2) > 0
            End With
            Me.Controls.Add(mlblName(intI))
        Next
        ' The title label is enlarged after SetBounds, so its height of 36 replaces the 24 given
        ' above.
        mlblName(0).Font = New Font(Me.Font.FontFamily, 18, FontStyle.Bold)
        mlblName(0).Height = 36
        mlblName(0).TextAlign = ContentAlignment.MiddleCenter
    End Sub

    Public Sub mcntHP_Init()
        ' Clears the names only; the labels keep their text until mcntHP_Disp.
        ReDim mcntHP_NAME(11)
    End Sub

    Public Sub mcntHP_Disp()
        Dim intI As Integer

        For intI = 0 To 11
            mlblName(intI).Text = mcntHP_NAME(intI)
        Next
    End Sub
End Class
