Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' The default instance, the same one ProgramRun reaches through My.Forms.Main.
            Me.MainForm = Global.StockMateFileTransfer.Main
        End Sub
    End Class
End Namespace
