' Stands in for the maker's shared library: message boxes and their look.
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.Module_Komunikat

Public Module JK_Funkcje_Graficzne

    Public Enum _Tlo
        Komunikat
        _Red
        _Gray
        Tlo_Zielone
        Tlo_Pomaranczowe
    End Enum

    Public Enum _Ikona
        Blad
        Komunikat
        Information
        Info_inf
        Cross_gre
    End Enum

    Public Enum _Button_Ikona
        Brak
        Potwierdz
        OK
        OK_ok
        Cancel_no
    End Enum

    ''' <summary>Highlights the buttons of a form (and its containers) while the mouse is over them.</summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(_Kontener As Control)
        For Each c As Control In _Kontener.Controls
            Dim b As Button = TryCast(c, Button)
            If b IsNot Nothing Then
                Dim kolor As Color = b.BackColor
                Dim styl As Boolean = b.UseVisualStyleBackColor
                AddHandler b.MouseEnter, Sub() b.BackColor = Color.LightSkyBlue
                AddHandler b.MouseLeave, Sub()
                                             b.BackColor = kolor
                                             b.UseVisualStyleBackColor = styl
                                         End Sub
            End If
            If c.HasChildren Then JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub

End Module

Public Module Module_Komunikat

    Public Enum JK_Komunikat_DialogResult_Enum
        Brak            ' shown without waiting, or closed without a button
        Button1         ' the only button
        Button2_Pierwszy
        Button2_Drugi
    End Enum

    ''' <summary>
    ''' A message box: title, text ('|' breaks a line), back colour, icon, one or two buttons (an
    ''' empty caption takes the button icon's word). _Czekaj True waits for the answer; False shows
    ''' the box and returns Brak at once. Parameters 10 to 15 are taken as the callers pass them.
    ''' </summary>
    Public Function JK_Komunikat(_Tlo_ As _Tlo, _Ikona_ As _Ikona, _Tytul As String, _Tekst As String,
                                 _Button1_Tekst As String, _Button1_Ikona As _Button_Ikona, _Button2_Tekst As String,
                                 Optional _Button2_Ikona As _Button_Ikona = _Button_Ikona.Brak, Optional _Czekaj As Boolean = True,
                                 Optional _Par10 As Integer = -1, Optional _Par11 As DialogResult = DialogResult.OK,
                                 Optional _Par12 As Integer = -1, Optional _Par13 As String = "",
                                 Optional _Par14 As _Button_Ikona = _Button_Ikona.Brak, Optional _Par15 As Object = Nothing) As JK_Komunikat_DialogResult_Enum
        Dim dwa As Boolean = (_Button2_Tekst & "") <> "" OrElse _Button2_Ikona <> _Button_Ikona.Brak
        Dim f As New JK_Komunikat_Form(_Tlo_, _Ikona_, _Tytul, _Tekst, Napis(_Button1_Tekst, _Button1_Ikona),
                                       If(dwa, Napis(_Button2_Tekst, _Button2_Ikona), Nothing))
        If Not _Czekaj Then
            f.Show()
            Return JK_Komunikat_DialogResult_Enum.Brak
        End If
        f.ShowDialog()
        f.Dispose()
        Return f.Odpowiedz
    End Function

    Private Function Napis(_Tekst As String, _Ikona_ As _Button_Ikona) As String
        If (_Tekst & "") <> "" Then Return _Tekst
        If _Ikona_ = _Button_Ikona.Potwierdz Then Return "Potwierdź"
        If _Ikona_ = _Button_Ikona.Cancel_no Then Return "Anuluj"
        Return "OK"
    End Function

End Module

''' <summary>The message box window: a Label with the text and one or two Buttons.</summary>
Public Class JK_Komunikat_Form
    Inherits Form

    Public Odpowiedz As JK_Komunikat_DialogResult_Enum = JK_Komunikat_DialogResult_Enum.Brak
    Public ReadOnly Label_Tekst As New Label
    Public ReadOnly Button_1 As New Button With {.Size = New Size(100, 28)}
    Public ReadOnly Button_2 As Button

    Public Sub New(_Tlo_ As _Tlo, _Ikona_ As _Ikona, _Tytul As String, _Tekst As String, _Napis1 As String, _Napis2 As String)
        Text = _Tytul & ""
        BackColor = {Color.FromArgb(255, 255, 225), Color.FromArgb(255, 205, 205), Color.Gainsboro,
                     Color.FromArgb(205, 240, 205), Color.FromArgb(255, 220, 170)}(_Tlo_)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.CenterScreen

        Dim pb As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.CenterImage}
        Try
            pb.Image = {SystemIcons.Error, SystemIcons.Exclamation, SystemIcons.Information, SystemIcons.Information, SystemIcons.Warning}(_Ikona_).ToBitmap
        Catch
        End Try

        Label_Tekst.Text = (_Tekst & "").Replace("|", Environment.NewLine)
        Dim r As Size = TextRenderer.MeasureText(Label_Tekst.Text, Font, New Size(440, 0), TextFormatFlags.WordBreak)
        Label_Tekst.Location = New Point(56, 12)
        Label_Tekst.Size = New Size(Math.Max(200, r.Width + 10), Math.Min(600, Math.Max(32, r.Height + 6)))
        Dim szer As Integer = Label_Tekst.Right + 12
        Dim y As Integer = Label_Tekst.Bottom + 12

        Button_1.Text = _Napis1
        Button_1.Location = New Point((szer - 100) \ 2, y)
        AddHandler Button_1.Click, Sub() Zamknij(If(_Napis2 Is Nothing, JK_Komunikat_DialogResult_Enum.Button1, JK_Komunikat_DialogResult_Enum.Button2_Pierwszy))
        Controls.Add(Label_Tekst)
        Controls.Add(pb)
        Controls.Add(Button_1)
        AcceptButton = Button_1
        If _Napis2 IsNot Nothing Then
            Button_2 = New Button With {.Text = _Napis2, .Size = Button_1.Size, .Location = New Point(szer \ 2 + 6, y)}
            Button_1.Left = szer \ 2 - 106
            AddHandler Button_2.Click, Sub() Zamknij(JK_Komunikat_DialogResult_Enum.Button2_Drugi)
            Controls.Add(Button_2)
        End If
        ClientSize = New Size(szer, y + 40)
        JK_Dodaj_Handler_MouseEnter_Leave(Me)
    End Sub

    Private Sub Zamknij(_Odpowiedz As JK_Komunikat_DialogResult_Enum)
        Odpowiedz = _Odpowiedz
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
