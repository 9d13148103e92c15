Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BelveTia.FrmHaupt
        End Sub

    End Class

End Namespace
