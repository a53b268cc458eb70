Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.AOReportMover.frmConnect
        End Sub

    End Class

End Namespace
