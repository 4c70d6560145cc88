Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' Crea MainForm con la cabina del parametro "--cabina NOME", se presente.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Dim index As Integer = CommandLineArgs.IndexOf("--cabina")
            Me.MainForm = New MainForm(If(index >= 0 AndAlso index + 1 < CommandLineArgs.Count, CommandLineArgs(index + 1), Nothing))
        End Sub
    End Class
End Namespace
