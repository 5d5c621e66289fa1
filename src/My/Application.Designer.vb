Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.tbWCRHelper.WeChatHelperMain
        End Sub
    End Class
End Namespace
