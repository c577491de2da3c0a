Namespace My

    Partial Friend Class MyApplication

        Public Delegate Sub ApplyHighDpiModeEventHandler(sender As Object, e As ApplyHighDpiModeEventArgs)

        Public Event ApplyHighDpiMode As ApplyHighDpiModeEventHandler

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = false
            Me.EnableVisualStyles = true
            Me.SaveMySettingsOnExit = true
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
            Me.UseCompatibleTextRendering = false
            Me.UseWaitCursor = false
        End Sub

        Protected Overrides Function OnInitialize(commandLineArgs As Global.System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            Dim eventArgs As New ApplyHighDpiModeEventArgs()

            eventArgs.HighDpiMode = Global.System.Windows.Forms.HighDpiMode.SystemAware
            RaiseEvent ApplyHighDpiMode(Me, eventArgs)
            Global.System.Windows.Forms.Application.SetHighDpiMode(eventArgs.HighDpiMode)

            Return MyBase.OnInitialize(commandLineArgs)
        End Function

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.image_exporter.Form1
        End Sub
    End Class

    Public Class ApplyHighDpiModeEventArgs
        Inherits Global.System.EventArgs

        Public Property HighDpiMode As Global.System.Windows.Forms.HighDpiMode
    End Class
End Namespace
