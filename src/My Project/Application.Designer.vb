Namespace My

    ' The compiler's My.Application (MyType WindowsForms) starts the program and opens this main form.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WindowsApplication1.MainForm
        End Sub

    End Class

End Namespace
