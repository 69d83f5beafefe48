Option Explicit On

Namespace My

    'メモ: このファイルは自動生成されました。直接変更しないでください。
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MT2171.mFrmMT2171
            ' Under Mono a disabled form ignores Close, so the host is enabled: the range dialog is
            ' modal over it all the same.
            Me.MainForm.Enabled = True
            AddHandler Me.MainForm.FormClosed, AddressOf subMain_Closed
        End Sub

        ''' <summary>
        ''' Under Mono the message loop does not end when the host is closed from inside the range
        ''' dialog's key handler, and a form closed in Load is still shown; the program ends once the
        ''' host has closed and saved its settings.
        ''' </summary>
        Private Sub subMain_Closed(ByVal sender As Object, ByVal e As Global.System.Windows.Forms.FormClosedEventArgs)
            End
        End Sub
    End Class
End Namespace
