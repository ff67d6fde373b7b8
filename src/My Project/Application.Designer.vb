Namespace My

    Partial Friend Class MyApplication

        'The compiler's Sub Main runs the application, which shows this form and ends when it closes.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.dbUpdate.dbMain
        End Sub

    End Class

End Namespace
