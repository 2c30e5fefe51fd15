''' <summary>
''' Provides the library's message boxes, one shared status window and hover highlighting for
''' buttons. JK_Komunikat maps its many options onto a standard MessageBox that has a single OK
''' button. Form_Status_Dodaj_Opis keeps one Form_Status in _Form_Status, recreates it once it has
''' been closed, and appends formatted lines to it. Errors, imports and the demo limit all report
''' through these two calls.
''' </summary>
Public Module JK_Funkcje_Graficzne

    Public Enum _Tlo
        Czerwone
        Niebieskie
    End Enum

    Public Enum _Ikona
        Blad
        Informacja
    End Enum

    Public Enum _Button_Ikona
        Brak
        OK
    End Enum

    ' A message box; "|" starts a new line.
    Public Function JK_Komunikat(Tlo As _Tlo, Ikona As _Ikona, Tytul As String, Tresc As String, Optional Button1_Tekst As String = "",
                                 Optional Button1_Ikona As _Button_Ikona = _Button_Ikona.OK, Optional Button2_Tekst As String = "", Optional Button2_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional Modalny As Boolean = True, Optional Czas As Integer = -1, Optional Domyslny As DialogResult = DialogResult.OK, Optional Szerokosc As Integer = -1,
                                 Optional Button3_Tekst As String = "", Optional Button3_Ikona As _Button_Ikona = _Button_Ikona.Brak, Optional Rodzic As Form = Nothing) As DialogResult

        ' The icon is Error for Blad and Information otherwise. Trim drops the line break that a
        ' leading "|" makes, so "|Brak połączenia!||msg" shows "Brak połączenia!", a blank line,
        ' then msg.
        Return MessageBox.Show(Tresc.Replace("|", vbCrLf).Trim, Tytul, MessageBoxButtons.OK, If(Ikona = _Ikona.Blad, MessageBoxIcon.Error, MessageBoxIcon.Information))

    End Function

    Public Class Form_Status
        Inherits Form

        Public RichTextBox_Opis As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}

        Sub New()
            Text = "Status"
            Size = New Size(700, 400)
            Controls.Add(RichTextBox_Opis)
        End Sub

    End Class

    Public _Form_Status As Form_Status

    ' Appends a line to the status window and shows it: "#C" red, "#S" bold; Wyczysc clears it first.
    Public Sub Form_Status_Dodaj_Opis(Opis As String, Pokaz_Czas As Boolean, Plik As String, Wyczysc As Boolean, Zamknij As Boolean)

        ' Closing a non-modal form disposes it, so a closed window is replaced by a fresh, empty
        ' one.
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then _Form_Status = New Form_Status

        With _Form_Status.RichTextBox_Opis
            If Wyczysc Then .Clear()
            ' The caret moves to the end so the colour and font set next apply only to the
            ' appended text. For example, "#CBłąd 5" is written as red "Błąd 5".
            .SelectionStart = .TextLength
            .SelectionColor = If(Opis.StartsWith("#C"), Color.Red, Color.Black)
            .SelectionFont = New Font(.Font, If(Opis.StartsWith("#S"), FontStyle.Bold, FontStyle.Regular))
            .AppendText(If(Opis.StartsWith("#C") Or Opis.StartsWith("#S"), Opis.Substring(2), Opis) & vbCrLf)
        End With

        ' Show is non-modal, so the caller continues while the window stays open.
        _Form_Status.Show()

    End Sub

    ' Highlights each button under the mouse.
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(C As Control)
        For Each K As Control In C.Controls
            If TypeOf K Is Button Then
                ' The handlers are added on each call, so calling twice on the same container adds
                ' them twice. ResetBackColor returns the button to its default colour.
                AddHandler K.MouseEnter, Sub(s, e) s.BackColor = Color.LightSkyBlue
                AddHandler K.MouseLeave, Sub(s, e) s.ResetBackColor()
            End If
            ' Recurses so that buttons inside panels and other nested containers are included.
            JK_Dodaj_Handler_MouseEnter_Leave(K)
        Next
    End Sub

End Module
