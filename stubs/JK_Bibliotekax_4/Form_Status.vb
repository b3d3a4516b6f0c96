' Stands in for the maker's shared library: the status window and the progress window.

''' <summary>The status window: one RichTextBox of lines.</summary>
Public Class JK_Form_Status
    Inherits Form

    Public ReadOnly RichTextBox_Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True, .BackColor = Color.White}

    Public Sub New()
        Text = "Status"
        Size = New Size(640, 420)
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(RichTextBox_Opis)
    End Sub

    ' Closing by the user hides the window, so its lines stay for the next Show.
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub

End Class

Public Module Module_Form_Status

    Private _Okno As JK_Form_Status

    ''' <summary>
    ''' Appends a line to the status window and shows it if hidden. A leading #C (red), #P (purple)
    ''' or #S (green) picks the line's colour and is not shown; '|' breaks the line.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(_Tekst As String, _Par As Boolean, _Par2 As String, _Par3 As Boolean, _Par4 As Boolean)
        If _Okno Is Nothing OrElse _Okno.IsDisposed Then _Okno = New JK_Form_Status
        If Not _Okno.Visible Then _Okno.Show()

        Dim t As String = _Tekst & ""
        Dim kolor As Color = Color.Black
        If t.Length >= 2 Then
            Select Case t.Substring(0, 2).ToUpper
                Case "#C" : kolor = Color.Red : t = t.Substring(2)
                Case "#P" : kolor = Color.Purple : t = t.Substring(2)
                Case "#S" : kolor = Color.Green : t = t.Substring(2)
            End Select
        End If
        Dim r As RichTextBox = _Okno.RichTextBox_Opis
        r.Select(r.TextLength, 0)
        r.SelectionColor = kolor
        r.SelectedText = t.Replace("|", vbLf) & vbLf
        r.ScrollToCaret()
        r.Refresh()
    End Sub

End Module

''' <summary>The small "working" window.</summary>
Public Class JK_Progress
    Inherits Form

    Public Sub New()
        Text = "Proszę czekać..."
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ControlBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        ClientSize = New Size(260, 50)
        Controls.Add(New ProgressBar With {.Style = ProgressBarStyle.Marquee, .Location = New Point(12, 14), .Size = New Size(236, 22)})
    End Sub

End Class

Public Module module_jk_progres

    Public Sub JK_Progres_Pokaz_Center_Form(_Forma As Form, _Progres As JK_Progress)
        If _Progres Is Nothing OrElse _Progres.IsDisposed Then Exit Sub
        If _Forma IsNot Nothing Then
            _Progres.Location = New Point(_Forma.Left + (_Forma.Width - _Progres.Width) \ 2, _Forma.Top + (_Forma.Height - _Progres.Height) \ 2)
        End If
        If Not _Progres.Visible Then _Progres.Show()
        _Progres.BringToFront()
        _Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(_Progres As JK_Progress)
        If _Progres IsNot Nothing AndAlso Not _Progres.IsDisposed Then _Progres.Hide()
    End Sub

End Module
