Namespace My

    ''' <summary>
    ''' The start: the compiler's own Sub Main runs FormMain as the main form.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.DWG_kontrollanten.FormMain
        End Sub

    End Class

End Namespace
