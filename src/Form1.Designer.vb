<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btn_start = New System.Windows.Forms.Button
        Me.btn_konec = New System.Windows.Forms.Button
        Me.cmb_modul = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmb_firma = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmb_uzivatel = New System.Windows.Forms.ComboBox
        Me.txt_heslo = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmb_profil = New System.Windows.Forms.ComboBox
        Me.lbl_datovaSlozka = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.chb_run_time = New System.Windows.Forms.CheckBox
        Me.chb_bez_doplnku = New System.Windows.Forms.CheckBox
        Me.lbl_aktualizace = New System.Windows.Forms.Label
        Me.chb_kontrola = New System.Windows.Forms.CheckBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btn_start
        '
        Me.btn_start.Location = New System.Drawing.Point(9, 187)
        Me.btn_start.Name = "btn_start"
        Me.btn_start.Size = New System.Drawing.Size(99, 26)
        Me.btn_start.TabIndex = 6
        Me.btn_start.Text = "OK"
        Me.btn_start.UseVisualStyleBackColor = True
        '
        'btn_konec
        '
        Me.btn_konec.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_konec.Location = New System.Drawing.Point(114, 187)
        Me.btn_konec.Name = "btn_konec"
        Me.btn_konec.Size = New System.Drawing.Size(99, 26)
        Me.btn_konec.TabIndex = 7
        Me.btn_konec.Text = "Konec"
        Me.btn_konec.UseVisualStyleBackColor = True
        '
        'cmb_modul
        '
        Me.cmb_modul.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmb_modul.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmb_modul.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_modul.FormattingEnabled = True
        Me.cmb_modul.Location = New System.Drawing.Point(172, 120)
        Me.cmb_modul.MaxDropDownItems = 20
        Me.cmb_modul.Name = "cmb_modul"
        Me.cmb_modul.Size = New System.Drawing.Size(184, 21)
        Me.cmb_modul.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(120, 123)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Modul"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(120, 151)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Firma"
        '
        'cmb_firma
        '
        Me.cmb_firma.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmb_firma.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmb_firma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_firma.FormattingEnabled = True
        Me.cmb_firma.Location = New System.Drawing.Point(172, 148)
        Me.cmb_firma.MaxDropDownItems = 20
        Me.cmb_firma.Name = "cmb_firma"
        Me.cmb_firma.Size = New System.Drawing.Size(184, 21)
        Me.cmb_firma.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(120, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Uživatel"
        '
        'cmb_uzivatel
        '
        Me.cmb_uzivatel.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmb_uzivatel.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmb_uzivatel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_uzivatel.FormattingEnabled = True
        Me.cmb_uzivatel.ItemHeight = 13
        Me.cmb_uzivatel.Location = New System.Drawing.Point(172, 12)
        Me.cmb_uzivatel.MaxDropDownItems = 20
        Me.cmb_uzivatel.Name = "cmb_uzivatel"
        Me.cmb_uzivatel.Size = New System.Drawing.Size(184, 21)
        Me.cmb_uzivatel.Sorted = True
        Me.cmb_uzivatel.TabIndex = 2
        '
        'txt_heslo
        '
        Me.txt_heslo.Location = New System.Drawing.Point(172, 39)
        Me.txt_heslo.Name = "txt_heslo"
        Me.txt_heslo.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txt_heslo.Size = New System.Drawing.Size(184, 20)
        Me.txt_heslo.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(120, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Heslo"
        '
        'PictureBox1
        '
        Me.PictureBox1.ErrorImage = CType(resources.GetObject("PictureBox1.ErrorImage"), System.Drawing.Image)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(9, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(102, 34)
        Me.PictureBox1.TabIndex = 10
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Tag = "http://www.vendor.example/index.php?sekce=menu_vario"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(120, 68)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Profil"
        '
        'cmb_profil
        '
        Me.cmb_profil.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmb_profil.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmb_profil.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_profil.FormattingEnabled = True
        Me.cmb_profil.Location = New System.Drawing.Point(172, 65)
        Me.cmb_profil.MaxDropDownItems = 20
        Me.cmb_profil.Name = "cmb_profil"
        Me.cmb_profil.Size = New System.Drawing.Size(184, 21)
        Me.cmb_profil.Sorted = True
        Me.cmb_profil.TabIndex = 3
        '
        'lbl_datovaSlozka
        '
        Me.lbl_datovaSlozka.AutoSize = True
        Me.lbl_datovaSlozka.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lbl_datovaSlozka.Location = New System.Drawing.Point(224, 89)
        Me.lbl_datovaSlozka.Name = "lbl_datovaSlozka"
        Me.lbl_datovaSlozka.Size = New System.Drawing.Size(132, 13)
        Me.lbl_datovaSlozka.TabIndex = 13
        Me.lbl_datovaSlozka.Text = "Složka dat není dostupná!"
        Me.lbl_datovaSlozka.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(257, 187)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(99, 26)
        Me.Button1.TabIndex = 21
        Me.Button1.Text = "Profily ..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'chb_run_time
        '
        Me.chb_run_time.AutoSize = True
        Me.chb_run_time.Location = New System.Drawing.Point(12, 123)
        Me.chb_run_time.Name = "chb_run_time"
        Me.chb_run_time.Size = New System.Drawing.Size(72, 17)
        Me.chb_run_time.TabIndex = 22
        Me.chb_run_time.Text = "Run Time"
        Me.chb_run_time.UseVisualStyleBackColor = True
        Me.chb_run_time.Visible = False
        '
        'chb_bez_doplnku
        '
        Me.chb_bez_doplnku.AutoSize = True
        Me.chb_bez_doplnku.Location = New System.Drawing.Point(12, 146)
        Me.chb_bez_doplnku.Name = "chb_bez_doplnku"
        Me.chb_bez_doplnku.Size = New System.Drawing.Size(85, 17)
        Me.chb_bez_doplnku.TabIndex = 23
        Me.chb_bez_doplnku.Text = "Bez doplňků"
        Me.chb_bez_doplnku.UseVisualStyleBackColor = True
        Me.chb_bez_doplnku.Visible = False
        '
        'lbl_aktualizace
        '
        Me.lbl_aktualizace.AutoSize = True
        Me.lbl_aktualizace.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lbl_aktualizace.Location = New System.Drawing.Point(6, 89)
        Me.lbl_aktualizace.Name = "lbl_aktualizace"
        Me.lbl_aktualizace.Size = New System.Drawing.Size(132, 13)
        Me.lbl_aktualizace.TabIndex = 24
        Me.lbl_aktualizace.Text = "Složka dat není dostupná!"
        Me.lbl_aktualizace.Visible = False
        '
        'chb_kontrola
        '
        Me.chb_kontrola.AutoSize = True
        Me.chb_kontrola.Location = New System.Drawing.Point(12, 169)
        Me.chb_kontrola.Name = "chb_kontrola"
        Me.chb_kontrola.Size = New System.Drawing.Size(111, 17)
        Me.chb_kontrola.TabIndex = 25
        Me.chb_kontrola.Text = "Kontrola dle verze"
        Me.chb_kontrola.UseVisualStyleBackColor = True
        Me.chb_kontrola.Visible = False
        '
        'Form1
        '
        Me.AcceptButton = Me.btn_start
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btn_konec
        Me.ClientSize = New System.Drawing.Size(364, 223)
        Me.Controls.Add(Me.chb_kontrola)
        Me.Controls.Add(Me.lbl_aktualizace)
        Me.Controls.Add(Me.chb_bez_doplnku)
        Me.Controls.Add(Me.chb_run_time)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lbl_datovaSlozka)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmb_profil)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txt_heslo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmb_uzivatel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmb_firma)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmb_modul)
        Me.Controls.Add(Me.btn_konec)
        Me.Controls.Add(Me.btn_start)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Vario - spuštění modulu"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_start As System.Windows.Forms.Button
    Friend WithEvents btn_konec As System.Windows.Forms.Button
    Friend WithEvents cmb_modul As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmb_firma As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmb_uzivatel As System.Windows.Forms.ComboBox
    Friend WithEvents txt_heslo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmb_profil As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_datovaSlozka As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents chb_run_time As System.Windows.Forms.CheckBox
    Friend WithEvents chb_bez_doplnku As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_aktualizace As System.Windows.Forms.Label
    Friend WithEvents chb_kontrola As System.Windows.Forms.CheckBox

End Class
