Namespace My

    'The project's half of My.MyApplication; the compiler supplies the rest for MyType WindowsForms.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SyraLix.Form1
        End Sub
    End Class
End Namespace
