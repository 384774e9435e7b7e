''' <summary>
''' A small "please wait" window shown over a form during long work.
''' </summary>
Public Class JK_Progress
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ControlBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        Size = New Size(220, 70)
        Controls.Add(New Label With {.Text = "Proszę czekać...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class

Public Module module_jk_progres
    Public Sub JK_Progres_Pokaz_Center_Form(ByVal Form As Form, ByVal Progres As JK_Progress)
        Progres.Location = New Point(Form.Left + (Form.Width - Progres.Width) \ 2, Form.Top + (Form.Height - Progres.Height) \ 2)
        Progres.Show()
        Progres.Refresh()
    End Sub

    ''' <summary>
    ''' Hides the window without disposing it, so it can be hidden again and shown later.
    ''' </summary>
    Public Sub JK_Progres_Ukryj(ByVal Progres As JK_Progress)
        Progres.Hide()
    End Sub
End Module
