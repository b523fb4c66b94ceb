Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = New Global.OLK_Ninja.frmMain()
        End Sub

    End Class

End Namespace
