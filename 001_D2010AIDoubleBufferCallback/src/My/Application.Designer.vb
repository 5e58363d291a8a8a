Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.D2010_AI_Double_Buffer_Callback.Form1
        End Sub
    End Class
End Namespace
