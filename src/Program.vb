Module Program
    <STAThread>
    Sub Main()
        ' The form shows itself only when it takes up monitoring; otherwise the program ends here.
        Dim form As New ooHoursMonForm
        If form.Visible Then Application.Run(form)
    End Sub
End Module
