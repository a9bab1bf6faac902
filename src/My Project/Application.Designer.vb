Namespace My

    ''' <summary>
    ''' The program's start: with MyType WindowsForms the compiler supplies Main, which runs this
    ''' application with frmNetFileClose as its main form.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.jalnoNex.frmNetFileClose
        End Sub

    End Class
End Namespace
