Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WavConverter.FormMain
        End Sub

    End Class

End Namespace
