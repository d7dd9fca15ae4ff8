Namespace My

    ''' <summary>
    ''' The VB application framework: frmMain is the main form, shown as its default instance.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Test_MF20.frmMain
        End Sub

    End Class

End Namespace
