Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.DMS_Control.Main
        End Sub

    End Class

End Namespace
