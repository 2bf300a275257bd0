<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits JK_Biblioteka_1.Form_Pusta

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
        Me.Button_Migruj = New System.Windows.Forms.Button()
        Me.CheckBox_Kontrahenci = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Odbiorcy = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Dostawcy = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Kontakty = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox_Kontrahenci = New System.Windows.Forms.GroupBox()
        Me.CheckBox_Dost_Z_PZ = New System.Windows.Forms.CheckBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label_FolderDBF = New System.Windows.Forms.Label()
        Me.CheckBox_DokHandlowe = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CheckBox_PW_plik = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.CheckBox_PW = New System.Windows.Forms.CheckBox()
        Me.CheckBox_PA = New System.Windows.Forms.CheckBox()
        Me.CheckBox_PZ = New System.Windows.Forms.CheckBox()
        Me.CheckBox_FV = New System.Windows.Forms.CheckBox()
        Me.CheckBox_FVK = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Towary = New System.Windows.Forms.CheckBox()
        Me.CheckBox_OF = New System.Windows.Forms.CheckBox()
        Me.CheckBox_ZA = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CheckBox_Rozl_dos = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Rozl_odb = New System.Windows.Forms.CheckBox()
        Me._Form_Opcje.SuspendLayout()
        Me.GroupBox_Kontrahenci.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.ClientSize = New System.Drawing.Size(0, 0)
        Me._Form_Opcje.Controls.Add(Me.GroupBox1)
        Me._Form_Opcje.Location = New System.Drawing.Point(-32000, -32000)
        Me._Form_Opcje.WindowState = System.Windows.Forms.FormWindowState.Minimized
        '
        'Button_Migruj
        '
        Me.Button_Migruj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Migruj.BackgroundImage = CType(resources.GetObject("Button_Migruj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Migruj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Migruj.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Migruj.Image = CType(resources.GetObject("Button_Migruj.Image"), System.Drawing.Image)
        Me.Button_Migruj.Location = New System.Drawing.Point(250, 272)
        Me.Button_Migruj.Name = "Button_Migruj"
        Me.Button_Migruj.Size = New System.Drawing.Size(170, 42)
        Me.Button_Migruj.TabIndex = 129
        Me.Button_Migruj.Text = "Rozpocznij migrację"
        Me.Button_Migruj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Migruj.UseVisualStyleBackColor = True
        '
        'CheckBox_Kontrahenci
        '
        Me.CheckBox_Kontrahenci.AutoSize = True
        Me.CheckBox_Kontrahenci.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Kontrahenci.Location = New System.Drawing.Point(22, 51)
        Me.CheckBox_Kontrahenci.Name = "CheckBox_Kontrahenci"
        Me.CheckBox_Kontrahenci.Size = New System.Drawing.Size(83, 17)
        Me.CheckBox_Kontrahenci.TabIndex = 131
        Me.CheckBox_Kontrahenci.Text = "Kontrahenci"
        Me.CheckBox_Kontrahenci.UseVisualStyleBackColor = False
        '
        'CheckBox_Odbiorcy
        '
        Me.CheckBox_Odbiorcy.AutoSize = True
        Me.CheckBox_Odbiorcy.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Odbiorcy.Location = New System.Drawing.Point(25, 21)
        Me.CheckBox_Odbiorcy.Name = "CheckBox_Odbiorcy"
        Me.CheckBox_Odbiorcy.Size = New System.Drawing.Size(68, 17)
        Me.CheckBox_Odbiorcy.TabIndex = 133
        Me.CheckBox_Odbiorcy.Text = "Odbiorcy"
        Me.CheckBox_Odbiorcy.UseVisualStyleBackColor = False
        '
        'CheckBox_Dostawcy
        '
        Me.CheckBox_Dostawcy.AutoSize = True
        Me.CheckBox_Dostawcy.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Dostawcy.Location = New System.Drawing.Point(25, 44)
        Me.CheckBox_Dostawcy.Name = "CheckBox_Dostawcy"
        Me.CheckBox_Dostawcy.Size = New System.Drawing.Size(73, 17)
        Me.CheckBox_Dostawcy.TabIndex = 134
        Me.CheckBox_Dostawcy.Text = "Dostawcy"
        Me.CheckBox_Dostawcy.UseVisualStyleBackColor = False
        '
        'CheckBox_Kontakty
        '
        Me.CheckBox_Kontakty.AutoSize = True
        Me.CheckBox_Kontakty.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Kontakty.Enabled = False
        Me.CheckBox_Kontakty.Location = New System.Drawing.Point(25, 92)
        Me.CheckBox_Kontakty.Name = "CheckBox_Kontakty"
        Me.CheckBox_Kontakty.Size = New System.Drawing.Size(128, 17)
        Me.CheckBox_Kontakty.TabIndex = 135
        Me.CheckBox_Kontakty.Text = "Kontakty (handlowcy)"
        Me.CheckBox_Kontakty.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(200, 100)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'GroupBox_Kontrahenci
        '
        Me.GroupBox_Kontrahenci.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_Kontrahenci.Controls.Add(Me.CheckBox_Dost_Z_PZ)
        Me.GroupBox_Kontrahenci.Controls.Add(Me.CheckBox_Odbiorcy)
        Me.GroupBox_Kontrahenci.Controls.Add(Me.CheckBox_Dostawcy)
        Me.GroupBox_Kontrahenci.Controls.Add(Me.CheckBox_Kontakty)
        Me.GroupBox_Kontrahenci.Location = New System.Drawing.Point(12, 53)
        Me.GroupBox_Kontrahenci.Name = "GroupBox_Kontrahenci"
        Me.GroupBox_Kontrahenci.Size = New System.Drawing.Size(200, 151)
        Me.GroupBox_Kontrahenci.TabIndex = 137
        Me.GroupBox_Kontrahenci.TabStop = False
        '
        'CheckBox_Dost_Z_PZ
        '
        Me.CheckBox_Dost_Z_PZ.AutoSize = True
        Me.CheckBox_Dost_Z_PZ.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Dost_Z_PZ.Location = New System.Drawing.Point(25, 67)
        Me.CheckBox_Dost_Z_PZ.Name = "CheckBox_Dost_Z_PZ"
        Me.CheckBox_Dost_Z_PZ.Size = New System.Drawing.Size(98, 17)
        Me.CheckBox_Dost_Z_PZ.TabIndex = 136
        Me.CheckBox_Dost_Z_PZ.Text = "Dostawcy z PZ"
        Me.CheckBox_Dost_Z_PZ.UseVisualStyleBackColor = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Location = New System.Drawing.Point(9, 20)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(108, 13)
        Me.Label20.TabIndex = 130
        Me.Label20.Text = "Pliki DBF w katalogu:"
        '
        'Label_FolderDBF
        '
        Me.Label_FolderDBF.AutoSize = True
        Me.Label_FolderDBF.BackColor = System.Drawing.Color.Transparent
        Me.Label_FolderDBF.Location = New System.Drawing.Point(123, 20)
        Me.Label_FolderDBF.Name = "Label_FolderDBF"
        Me.Label_FolderDBF.Size = New System.Drawing.Size(108, 13)
        Me.Label_FolderDBF.TabIndex = 138
        Me.Label_FolderDBF.Text = "Pliki DBF w katalogu:"
        '
        'CheckBox_DokHandlowe
        '
        Me.CheckBox_DokHandlowe.AutoSize = True
        Me.CheckBox_DokHandlowe.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_DokHandlowe.Location = New System.Drawing.Point(243, 53)
        Me.CheckBox_DokHandlowe.Name = "CheckBox_DokHandlowe"
        Me.CheckBox_DokHandlowe.Size = New System.Drawing.Size(168, 17)
        Me.CheckBox_DokHandlowe.TabIndex = 139
        Me.CheckBox_DokHandlowe.Text = "Dok. handlowe i magazynowe"
        Me.CheckBox_DokHandlowe.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.CheckBox_PW_plik)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox2.Controls.Add(Me.CheckBox_PW)
        Me.GroupBox2.Controls.Add(Me.CheckBox_PA)
        Me.GroupBox2.Controls.Add(Me.CheckBox_PZ)
        Me.GroupBox2.Controls.Add(Me.CheckBox_FV)
        Me.GroupBox2.Controls.Add(Me.CheckBox_FVK)
        Me.GroupBox2.Location = New System.Drawing.Point(230, 55)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(190, 172)
        Me.GroupBox2.TabIndex = 140
        Me.GroupBox2.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(155, 145)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 13)
        Me.Label2.TabIndex = 145
        Me.Label2.Text = "%"
        '
        'CheckBox_PW_plik
        '
        Me.CheckBox_PW_plik.AutoSize = True
        Me.CheckBox_PW_plik.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_PW_plik.Location = New System.Drawing.Point(99, 113)
        Me.CheckBox_PW_plik.Name = "CheckBox_PW_plik"
        Me.CheckBox_PW_plik.Size = New System.Drawing.Size(77, 17)
        Me.CheckBox_PW_plik.TabIndex = 138
        Me.CheckBox_PW_plik.Text = "PW z pliku"
        Me.CheckBox_PW_plik.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(22, 145)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 144
        Me.Label1.Text = "Migruj pierwsze"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown1.Location = New System.Drawing.Point(107, 143)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(42, 20)
        Me.NumericUpDown1.TabIndex = 143
        Me.NumericUpDown1.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'CheckBox_PW
        '
        Me.CheckBox_PW.AutoSize = True
        Me.CheckBox_PW.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_PW.Location = New System.Drawing.Point(25, 113)
        Me.CheckBox_PW.Name = "CheckBox_PW"
        Me.CheckBox_PW.Size = New System.Drawing.Size(68, 17)
        Me.CheckBox_PW.TabIndex = 137
        Me.CheckBox_PW.Text = "PW - BO"
        Me.CheckBox_PW.UseVisualStyleBackColor = False
        '
        'CheckBox_PA
        '
        Me.CheckBox_PA.AutoSize = True
        Me.CheckBox_PA.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_PA.Location = New System.Drawing.Point(25, 90)
        Me.CheckBox_PA.Name = "CheckBox_PA"
        Me.CheckBox_PA.Size = New System.Drawing.Size(140, 17)
        Me.CheckBox_PA.TabIndex = 136
        Me.CheckBox_PA.Text = "PA – paragon detaliczny"
        Me.CheckBox_PA.UseVisualStyleBackColor = False
        '
        'CheckBox_PZ
        '
        Me.CheckBox_PZ.AutoSize = True
        Me.CheckBox_PZ.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_PZ.Location = New System.Drawing.Point(25, 21)
        Me.CheckBox_PZ.Name = "CheckBox_PZ"
        Me.CheckBox_PZ.Size = New System.Drawing.Size(130, 17)
        Me.CheckBox_PZ.TabIndex = 133
        Me.CheckBox_PZ.Text = "PZ – przyjęcie na stan"
        Me.CheckBox_PZ.UseVisualStyleBackColor = False
        '
        'CheckBox_FV
        '
        Me.CheckBox_FV.AutoSize = True
        Me.CheckBox_FV.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_FV.Location = New System.Drawing.Point(25, 44)
        Me.CheckBox_FV.Name = "CheckBox_FV"
        Me.CheckBox_FV.Size = New System.Drawing.Size(151, 17)
        Me.CheckBox_FV.TabIndex = 134
        Me.CheckBox_FV.Text = "FV – faktura vat sprzedaży"
        Me.CheckBox_FV.UseVisualStyleBackColor = False
        '
        'CheckBox_FVK
        '
        Me.CheckBox_FVK.AutoSize = True
        Me.CheckBox_FVK.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_FVK.Location = New System.Drawing.Point(25, 67)
        Me.CheckBox_FVK.Name = "CheckBox_FVK"
        Me.CheckBox_FVK.Size = New System.Drawing.Size(147, 17)
        Me.CheckBox_FVK.TabIndex = 135
        Me.CheckBox_FVK.Text = "FVK – faktura vat korekta"
        Me.CheckBox_FVK.UseVisualStyleBackColor = False
        '
        'CheckBox_Towary
        '
        Me.CheckBox_Towary.AutoSize = True
        Me.CheckBox_Towary.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Towary.Location = New System.Drawing.Point(230, 233)
        Me.CheckBox_Towary.Name = "CheckBox_Towary"
        Me.CheckBox_Towary.Size = New System.Drawing.Size(61, 17)
        Me.CheckBox_Towary.TabIndex = 135
        Me.CheckBox_Towary.Text = "Towary"
        Me.CheckBox_Towary.UseVisualStyleBackColor = False
        '
        'CheckBox_OF
        '
        Me.CheckBox_OF.AutoSize = True
        Me.CheckBox_OF.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_OF.Location = New System.Drawing.Point(22, 210)
        Me.CheckBox_OF.Name = "CheckBox_OF"
        Me.CheckBox_OF.Size = New System.Drawing.Size(54, 17)
        Me.CheckBox_OF.TabIndex = 138
        Me.CheckBox_OF.Text = "Oferty"
        Me.CheckBox_OF.UseVisualStyleBackColor = False
        '
        'CheckBox_ZA
        '
        Me.CheckBox_ZA.AutoSize = True
        Me.CheckBox_ZA.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_ZA.Location = New System.Drawing.Point(98, 210)
        Me.CheckBox_ZA.Name = "CheckBox_ZA"
        Me.CheckBox_ZA.Size = New System.Drawing.Size(83, 17)
        Me.CheckBox_ZA.TabIndex = 137
        Me.CheckBox_ZA.Text = "Zamówienia"
        Me.CheckBox_ZA.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.CheckBox_Rozl_dos)
        Me.GroupBox3.Controls.Add(Me.CheckBox_Rozl_odb)
        Me.GroupBox3.Controls.Add(Me.CheckBox_OF)
        Me.GroupBox3.Controls.Add(Me.CheckBox_ZA)
        Me.GroupBox3.Controls.Add(Me.CheckBox_Towary)
        Me.GroupBox3.Controls.Add(Me.CheckBox_DokHandlowe)
        Me.GroupBox3.Controls.Add(Me.GroupBox2)
        Me.GroupBox3.Controls.Add(Me.Label_FolderDBF)
        Me.GroupBox3.Controls.Add(Me.CheckBox_Kontrahenci)
        Me.GroupBox3.Controls.Add(Me.GroupBox_Kontrahenci)
        Me.GroupBox3.Controls.Add(Me.Button_Migruj)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 5)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(429, 321)
        Me.GroupBox3.TabIndex = 141
        Me.GroupBox3.TabStop = False
        '
        'CheckBox_Rozl_dos
        '
        Me.CheckBox_Rozl_dos.AutoSize = True
        Me.CheckBox_Rozl_dos.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Rozl_dos.Location = New System.Drawing.Point(22, 272)
        Me.CheckBox_Rozl_dos.Name = "CheckBox_Rozl_dos"
        Me.CheckBox_Rozl_dos.Size = New System.Drawing.Size(137, 17)
        Me.CheckBox_Rozl_dos.TabIndex = 142
        Me.CheckBox_Rozl_dos.Text = "Rozliczenia dostawców"
        Me.CheckBox_Rozl_dos.UseVisualStyleBackColor = False
        '
        'CheckBox_Rozl_odb
        '
        Me.CheckBox_Rozl_odb.AutoSize = True
        Me.CheckBox_Rozl_odb.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Rozl_odb.Location = New System.Drawing.Point(22, 249)
        Me.CheckBox_Rozl_odb.Name = "CheckBox_Rozl_odb"
        Me.CheckBox_Rozl_odb.Size = New System.Drawing.Size(132, 17)
        Me.CheckBox_Rozl_odb.TabIndex = 141
        Me.CheckBox_Rozl_odb.Text = "Rozliczenia odbiorców"
        Me.CheckBox_Rozl_odb.UseVisualStyleBackColor = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(453, 368)
        Me.Controls.Add(Me.GroupBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.Controls.SetChildIndex(Me.GroupBox3, 0)
        Me._Form_Opcje.ResumeLayout(False)
        Me.GroupBox_Kontrahenci.ResumeLayout(False)
        Me.GroupBox_Kontrahenci.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Button_Migruj As System.Windows.Forms.Button
    Friend WithEvents CheckBox_Kontrahenci As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Odbiorcy As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Dostawcy As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Kontakty As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_Kontrahenci As System.Windows.Forms.GroupBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label_FolderDBF As System.Windows.Forms.Label
    Friend WithEvents CheckBox_DokHandlowe As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_PA As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_PZ As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_FV As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_FVK As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Towary As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Dost_Z_PZ As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_OF As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_ZA As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_Rozl_odb As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Rozl_dos As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_PW As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_PW_plik As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
