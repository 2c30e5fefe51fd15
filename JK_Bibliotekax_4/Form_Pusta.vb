' The base form: top strip with the company list and "Opcje", bottom strip with the status, the options panel.
Public Class Form_Pusta
    Inherits Form

    ''' <summary>
    ''' Both strips start hidden and appear only when other code sets Visible.
    ''' </summary>
    Public WithEvents SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False}
    Public WithEvents SS_Dolny As New StatusStrip With {.Visible = False}
    Public WithEvents TSCB_Wielofirmowosc As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 300}
    Public WithEvents TSB_Opcje As New ToolStripButton("Opcje")
    Public TSL_Status As New ToolStripStatusLabel
    Public TS_ProgressBar As New ToolStripProgressBar With {.Style = ProgressBarStyle.Marquee, .Visible = False}
    Public WithEvents _Form_Opcje As New Form_Opcje With {.Visible = False}

    Sub New()
        SS_Gorny.Items.AddRange({TSCB_Wielofirmowosc, TSB_Opcje})
        SS_Dolny.Items.AddRange({TSL_Status, TS_ProgressBar})
        Controls.AddRange({_Form_Opcje, SS_Gorny, SS_Dolny})
    End Sub

    Private Sub TSB_Opcje_Click(sender As Object, e As EventArgs) Handles TSB_Opcje.Click
        ' Refreshes before showing, so the grid holds current registry values and newly registered
        ' parameters. BringToFront lifts the panel above the strips.
        _Form_Opcje.Odswiez()
        _Form_Opcje.Visible = True
        _Form_Opcje.BringToFront()
    End Sub

End Class
