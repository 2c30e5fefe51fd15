<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents Button_Wczytaj As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox_Co_Importujesz As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents DGV_Dokumenty As System.Windows.Forms.DataGridView
    Friend WithEvents Label_ZK_Wczytaj As System.Windows.Forms.Label
    Friend WithEvents CheckBox_EditOnGrid As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_AutoSzukanie As System.Windows.Forms.CheckBox
    Public WithEvents Button_Odswiez As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents Button_Importuj_do_OPT As System.Windows.Forms.Button
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents DGV_Pozycje As DataGridView
    Friend WithEvents GroupBox2 As GroupBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button_Wczytaj = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox_Co_Importujesz = New System.Windows.Forms.GroupBox()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DGV_Dokumenty = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DGV_Pozycje = New System.Windows.Forms.DataGridView()
        Me.Label_ZK_Wczytaj = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CheckBox_EditOnGrid = New System.Windows.Forms.CheckBox()
        Me.CheckBox_AutoSzukanie = New System.Windows.Forms.CheckBox()
        Me.Button_Odswiez = New System.Windows.Forms.Button()
        Me.Button_Importuj_do_OPT = New System.Windows.Forms.Button()
        Me.GroupBox_Co_Importujesz.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.DGV_Dokumenty, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGV_Pozycje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(132, 132)
        '
        'Button_Wczytaj
        '
        Me.Button_Wczytaj.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Wczytaj.BackgroundImage = CType(resources.GetObject("Button_Wczytaj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Wczytaj.Image = CType(resources.GetObject("Button_Wczytaj.Image"), System.Drawing.Image)
        Me.Button_Wczytaj.Location = New System.Drawing.Point(12, 36)
        Me.Button_Wczytaj.Name = "Button_Wczytaj"
        Me.Button_Wczytaj.Size = New System.Drawing.Size(1268, 58)
        Me.Button_Wczytaj.TabIndex = 85
        Me.Button_Wczytaj.Text = "Otwórz plik JPK_MAG"
        Me.Button_Wczytaj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.xls"
        Me.OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        '
        'GroupBox_Co_Importujesz
        '
        Me.GroupBox_Co_Importujesz.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox_Co_Importujesz.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_Co_Importujesz.Controls.Add(Me.SplitContainer2)
        Me.GroupBox_Co_Importujesz.Controls.Add(Me.Label_ZK_Wczytaj)
        Me.GroupBox_Co_Importujesz.Location = New System.Drawing.Point(12, 100)
        Me.GroupBox_Co_Importujesz.Name = "GroupBox_Co_Importujesz"
        Me.GroupBox_Co_Importujesz.Size = New System.Drawing.Size(1268, 453)
        Me.GroupBox_Co_Importujesz.TabIndex = 108
        Me.GroupBox_Co_Importujesz.TabStop = False
        Me.GroupBox_Co_Importujesz.Text = "Zapisy JPK_MAG"
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 16)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.GroupBox2)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.GroupBox1)
        Me.SplitContainer2.Size = New System.Drawing.Size(1262, 434)
        Me.SplitContainer2.SplitterDistance = 420
        Me.SplitContainer2.TabIndex = 123
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.DGV_Dokumenty)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(420, 434)
        Me.GroupBox2.TabIndex = 124
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Dokumenty"
        '
        'DGV_Dokumenty
        '
        Me.DGV_Dokumenty.AllowUserToAddRows = False
        Me.DGV_Dokumenty.AllowUserToDeleteRows = False
        Me.DGV_Dokumenty.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Dokumenty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Dokumenty.Location = New System.Drawing.Point(3, 16)
        Me.DGV_Dokumenty.Name = "DGV_Dokumenty"
        Me.DGV_Dokumenty.ReadOnly = True
        Me.DGV_Dokumenty.RowHeadersVisible = False
        Me.DGV_Dokumenty.RowTemplate.Height = 16
        Me.DGV_Dokumenty.Size = New System.Drawing.Size(414, 415)
        Me.DGV_Dokumenty.TabIndex = 122
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DGV_Pozycje)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(838, 434)
        Me.GroupBox1.TabIndex = 123
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Pozycje dokumentu"
        '
        'DGV_Pozycje
        '
        Me.DGV_Pozycje.AllowUserToAddRows = False
        Me.DGV_Pozycje.AllowUserToDeleteRows = False
        Me.DGV_Pozycje.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Pozycje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Pozycje.Location = New System.Drawing.Point(3, 16)
        Me.DGV_Pozycje.Name = "DGV_Pozycje"
        Me.DGV_Pozycje.ReadOnly = True
        Me.DGV_Pozycje.RowHeadersVisible = False
        Me.DGV_Pozycje.RowTemplate.Height = 16
        Me.DGV_Pozycje.Size = New System.Drawing.Size(832, 415)
        Me.DGV_Pozycje.TabIndex = 123
        '
        'Label_ZK_Wczytaj
        '
        Me.Label_ZK_Wczytaj.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Label_ZK_Wczytaj.BackColor = System.Drawing.Color.Transparent
        Me.Label_ZK_Wczytaj.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label_ZK_Wczytaj.Location = New System.Drawing.Point(0, 16)
        Me.Label_ZK_Wczytaj.Name = "Label_ZK_Wczytaj"
        Me.Label_ZK_Wczytaj.Size = New System.Drawing.Size(1268, 437)
        Me.Label_ZK_Wczytaj.TabIndex = 123
        Me.Label_ZK_Wczytaj.Text = "Wczytaj plik!"
        Me.Label_ZK_Wczytaj.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CheckBox_EditOnGrid
        '
        Me.CheckBox_EditOnGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_EditOnGrid.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox_EditOnGrid.AutoSize = True
        Me.CheckBox_EditOnGrid.BackgroundImage = CType(resources.GetObject("CheckBox_EditOnGrid.BackgroundImage"), System.Drawing.Image)
        Me.CheckBox_EditOnGrid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox_EditOnGrid.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_EditOnGrid.Location = New System.Drawing.Point(0, 514)
        Me.CheckBox_EditOnGrid.Name = "CheckBox_EditOnGrid"
        Me.CheckBox_EditOnGrid.Size = New System.Drawing.Size(90, 23)
        Me.CheckBox_EditOnGrid.TabIndex = 137
        Me.CheckBox_EditOnGrid.Text = "Edycja na liście"
        Me.CheckBox_EditOnGrid.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBox_EditOnGrid.UseVisualStyleBackColor = True
        Me.CheckBox_EditOnGrid.Visible = False
        '
        'CheckBox_AutoSzukanie
        '
        Me.CheckBox_AutoSzukanie.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_AutoSzukanie.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox_AutoSzukanie.AutoSize = True
        Me.CheckBox_AutoSzukanie.BackgroundImage = CType(resources.GetObject("CheckBox_AutoSzukanie.BackgroundImage"), System.Drawing.Image)
        Me.CheckBox_AutoSzukanie.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox_AutoSzukanie.Checked = True
        Me.CheckBox_AutoSzukanie.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_AutoSzukanie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_AutoSzukanie.Location = New System.Drawing.Point(0, 493)
        Me.CheckBox_AutoSzukanie.Name = "CheckBox_AutoSzukanie"
        Me.CheckBox_AutoSzukanie.Size = New System.Drawing.Size(84, 23)
        Me.CheckBox_AutoSzukanie.TabIndex = 136
        Me.CheckBox_AutoSzukanie.Text = "Auto szukanie"
        Me.CheckBox_AutoSzukanie.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBox_AutoSzukanie.UseVisualStyleBackColor = True
        Me.CheckBox_AutoSzukanie.Visible = False
        '
        'Button_Odswiez
        '
        Me.Button_Odswiez.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Odswiez.BackgroundImage = CType(resources.GetObject("Button_Odswiez.BackgroundImage"), System.Drawing.Image)
        Me.Button_Odswiez.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Odswiez.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Odswiez.Image = CType(resources.GetObject("Button_Odswiez.Image"), System.Drawing.Image)
        Me.Button_Odswiez.Location = New System.Drawing.Point(2, 357)
        Me.Button_Odswiez.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.Button_Odswiez.Name = "Button_Odswiez"
        Me.Button_Odswiez.Size = New System.Drawing.Size(116, 43)
        Me.Button_Odswiez.TabIndex = 138
        Me.Button_Odswiez.Text = "Odśwież"
        Me.Button_Odswiez.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Odswiez.UseVisualStyleBackColor = True
        Me.Button_Odswiez.Visible = False
        '
        'Button_Importuj_do_OPT
        '
        Me.Button_Importuj_do_OPT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Importuj_do_OPT.BackgroundImage = CType(resources.GetObject("Button_Importuj_do_OPT.BackgroundImage"), System.Drawing.Image)
        Me.Button_Importuj_do_OPT.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Importuj_do_OPT.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Importuj_do_OPT.Image = CType(resources.GetObject("Button_Importuj_do_OPT.Image"), System.Drawing.Image)
        Me.Button_Importuj_do_OPT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button_Importuj_do_OPT.Location = New System.Drawing.Point(12, 559)
        Me.Button_Importuj_do_OPT.Name = "Button_Importuj_do_OPT"
        Me.Button_Importuj_do_OPT.Size = New System.Drawing.Size(1268, 58)
        Me.Button_Importuj_do_OPT.TabIndex = 139
        Me.Button_Importuj_do_OPT.Text = "Importuj do Optimy"
        Me.Button_Importuj_do_OPT.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Importuj_do_OPT.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.Button_Importuj_do_OPT.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1292, 655)
        Me.Controls.Add(Me.Button_Importuj_do_OPT)
        Me.Controls.Add(Me.Button_Odswiez)
        Me.Controls.Add(Me.CheckBox_EditOnGrid)
        Me.Controls.Add(Me.CheckBox_AutoSzukanie)
        Me.Controls.Add(Me.Button_Wczytaj)
        Me.Controls.Add(Me.GroupBox_Co_Importujesz)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(1298, 661)
        Me.Name = "Form1"
        Me.Text = "JK_Import_JPK_MAG"
        Me.Controls.SetChildIndex(Me.GroupBox_Co_Importujesz, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_AutoSzukanie, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_EditOnGrid, 0)
        Me.Controls.SetChildIndex(Me.Button_Odswiez, 0)
        Me.Controls.SetChildIndex(Me.Button_Importuj_do_OPT, 0)
        Me.GroupBox_Co_Importujesz.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.DGV_Dokumenty, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DGV_Pozycje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
