<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Profily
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
        Me.lsb_profily = New System.Windows.Forms.ListBox
        Me.txt_nazevprofilu = New System.Windows.Forms.TextBox
        Me.txt_cestaprofilu = New System.Windows.Forms.TextBox
        Me.btn_opravit = New System.Windows.Forms.Button
        Me.btn_smazat = New System.Windows.Forms.Button
        Me.btn_novy = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btn_upravcestu = New System.Windows.Forms.Button
        Me.Rozbal_slozku = New System.Windows.Forms.FolderBrowserDialog
        Me.SuspendLayout()
        '
        'lsb_profily
        '
        Me.lsb_profily.FormattingEnabled = True
        Me.lsb_profily.Location = New System.Drawing.Point(12, 12)
        Me.lsb_profily.Name = "lsb_profily"
        Me.lsb_profily.Size = New System.Drawing.Size(335, 82)
        Me.lsb_profily.TabIndex = 0
        '
        'txt_nazevprofilu
        '
        Me.txt_nazevprofilu.Location = New System.Drawing.Point(56, 103)
        Me.txt_nazevprofilu.Name = "txt_nazevprofilu"
        Me.txt_nazevprofilu.Size = New System.Drawing.Size(262, 20)
        Me.txt_nazevprofilu.TabIndex = 1
        '
        'txt_cestaprofilu
        '
        Me.txt_cestaprofilu.Location = New System.Drawing.Point(56, 129)
        Me.txt_cestaprofilu.Name = "txt_cestaprofilu"
        Me.txt_cestaprofilu.Size = New System.Drawing.Size(262, 20)
        Me.txt_cestaprofilu.TabIndex = 2
        '
        'btn_opravit
        '
        Me.btn_opravit.Location = New System.Drawing.Point(12, 155)
        Me.btn_opravit.Name = "btn_opravit"
        Me.btn_opravit.Size = New System.Drawing.Size(107, 24)
        Me.btn_opravit.TabIndex = 3
        Me.btn_opravit.Text = "Uložit změny"
        Me.btn_opravit.UseVisualStyleBackColor = True
        '
        'btn_smazat
        '
        Me.btn_smazat.Location = New System.Drawing.Point(127, 155)
        Me.btn_smazat.Name = "btn_smazat"
        Me.btn_smazat.Size = New System.Drawing.Size(107, 24)
        Me.btn_smazat.TabIndex = 5
        Me.btn_smazat.Text = "Smazat profil"
        Me.btn_smazat.UseVisualStyleBackColor = True
        '
        'btn_novy
        '
        Me.btn_novy.Location = New System.Drawing.Point(240, 155)
        Me.btn_novy.Name = "btn_novy"
        Me.btn_novy.Size = New System.Drawing.Size(107, 24)
        Me.btn_novy.TabIndex = 6
        Me.btn_novy.Text = "Nový profil"
        Me.btn_novy.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 106)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Název:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 132)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Cesta:"
        '
        'btn_upravcestu
        '
        Me.btn_upravcestu.Location = New System.Drawing.Point(324, 129)
        Me.btn_upravcestu.Name = "btn_upravcestu"
        Me.btn_upravcestu.Size = New System.Drawing.Size(23, 20)
        Me.btn_upravcestu.TabIndex = 9
        Me.btn_upravcestu.Text = "..."
        Me.btn_upravcestu.UseVisualStyleBackColor = True
        '
        'Profily
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 189)
        Me.Controls.Add(Me.btn_upravcestu)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btn_novy)
        Me.Controls.Add(Me.btn_smazat)
        Me.Controls.Add(Me.btn_opravit)
        Me.Controls.Add(Me.txt_cestaprofilu)
        Me.Controls.Add(Me.txt_nazevprofilu)
        Me.Controls.Add(Me.lsb_profily)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Profily"
        Me.Text = "Práce s profily"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lsb_profily As System.Windows.Forms.ListBox
    Friend WithEvents txt_nazevprofilu As System.Windows.Forms.TextBox
    Friend WithEvents txt_cestaprofilu As System.Windows.Forms.TextBox
    Friend WithEvents btn_opravit As System.Windows.Forms.Button
    Friend WithEvents btn_smazat As System.Windows.Forms.Button
    Friend WithEvents btn_novy As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btn_upravcestu As System.Windows.Forms.Button
    Friend WithEvents Rozbal_slozku As System.Windows.Forms.FolderBrowserDialog
End Class
