Option Strict On
Option Explicit On

Namespace My

    ''' <summary>The application framework's start: frmPartSelection is the main form, and the
    ''' program ends when all forms have closed (heat treatment closes frmPartSelection after showing
    ''' the reading screen).</summary>
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ProRead.frmPartSelection
        End Sub
    End Class
End Namespace
