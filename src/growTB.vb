''' <summary>
''' Resizes a text box along with its form: the constructor records both starting sizes, and each
''' update adds the form's size change since then to the text box's starting size.
''' </summary>
Public Class growTB

    Private fh As Integer = 0
    Private fw As Integer = 0
    Private tbh As Integer = 0
    Private tbw As Integer = 0

    Private thisForm As Form = Nothing
    Private thisTB As TextBox

    Public Sub New(ByRef f As Form, ByRef tb As TextBox)
        thisForm = f
        thisTB = tb

        fh = f.Height
        fw = f.Width
        tbh = tb.Height
        tbw = tb.Width


    End Sub

    Sub update()

        Dim h As Integer = thisForm.Height - fh
        Dim w As Integer = thisForm.Width - fw

        thisTB.Height = tbh + h
        thisTB.Width = tbw + w


    End Sub


End Class
