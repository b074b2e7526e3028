Namespace My

    ' The start: the application framework creates Form1 and runs it as the main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.PostUpdate.Form1
        End Sub
    End Class
End Namespace
