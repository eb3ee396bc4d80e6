Namespace My

    'Avvio del programma: Form1 è la finestra principale.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            'L'autenticazione Windows rende Thread.CurrentPrincipal un WindowsPrincipal, letto da Form1_Load.
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FindCAD.Form1
        End Sub
    End Class
End Namespace
