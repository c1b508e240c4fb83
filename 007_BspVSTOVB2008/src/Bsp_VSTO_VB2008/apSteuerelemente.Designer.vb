Namespace Bsp_VSTO_VB2008
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class apSteuerelemente
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim KontaktpersonLabel As System.Windows.Forms.Label
        Dim KontaktpersonLabel3 As System.Windows.Forms.Label
        Dim FirmaLabel As System.Windows.Forms.Label
        Dim StraßeLabel As System.Windows.Forms.Label
        Dim PLZLabel As System.Windows.Forms.Label
        Dim OrtLabel As System.Windows.Forms.Label
        Dim RegionLabel As System.Windows.Forms.Label
        Dim LandLabel As System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label()
        Me.KontaktpersonComboBox = New System.Windows.Forms.ComboBox()
        Me.KontaktpersonTextBox = New System.Windows.Forms.TextBox()
        Me.FirmaTextBox = New System.Windows.Forms.TextBox()
        Me.StraßeTextBox = New System.Windows.Forms.TextBox()
        Me.PLZTextBox = New System.Windows.Forms.TextBox()
        Me.OrtTextBox = New System.Windows.Forms.TextBox()
        Me.RegionTextBox = New System.Windows.Forms.TextBox()
        Me.LandTextBox = New System.Windows.Forms.TextBox()
        Me.btnDatenUebernehmen = New System.Windows.Forms.Button()
        Me.btnSchliessen = New System.Windows.Forms.Button()
        Me.lblLine = New System.Windows.Forms.Label()
        KontaktpersonLabel = New System.Windows.Forms.Label()
        KontaktpersonLabel3 = New System.Windows.Forms.Label()
        FirmaLabel = New System.Windows.Forms.Label()
        StraßeLabel = New System.Windows.Forms.Label()
        PLZLabel = New System.Windows.Forms.Label()
        OrtLabel = New System.Windows.Forms.Label()
        RegionLabel = New System.Windows.Forms.Label()
        LandLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'KontaktpersonLabel
        '
        KontaktpersonLabel.Location = New System.Drawing.Point(16, 19)
        KontaktpersonLabel.Name = "KontaktpersonLabel"
        KontaktpersonLabel.Size = New System.Drawing.Size(115, 13)
        KontaktpersonLabel.TabIndex = 1
        KontaktpersonLabel.Text = "Empfänger auswählen:"
        '
        'KontaktpersonLabel3
        '
        KontaktpersonLabel3.AutoSize = True
        KontaktpersonLabel3.Location = New System.Drawing.Point(15, 57)
        KontaktpersonLabel3.Name = "KontaktpersonLabel3"
        KontaktpersonLabel3.Size = New System.Drawing.Size(79, 13)
        KontaktpersonLabel3.TabIndex = 6
        KontaktpersonLabel3.Text = "Kontaktperson:"
        '
        'FirmaLabel
        '
        FirmaLabel.AutoSize = True
        FirmaLabel.Location = New System.Drawing.Point(15, 83)
        FirmaLabel.Name = "FirmaLabel"
        FirmaLabel.Size = New System.Drawing.Size(35, 13)
        FirmaLabel.TabIndex = 7
        FirmaLabel.Text = "Firma:"
        '
        'StraßeLabel
        '
        StraßeLabel.AutoSize = True
        StraßeLabel.Location = New System.Drawing.Point(16, 109)
        StraßeLabel.Name = "StraßeLabel"
        StraßeLabel.Size = New System.Drawing.Size(41, 13)
        StraßeLabel.TabIndex = 8
        StraßeLabel.Text = "Straße:"
        '
        'PLZLabel
        '
        PLZLabel.AutoSize = True
        PLZLabel.Location = New System.Drawing.Point(16, 135)
        PLZLabel.Name = "PLZLabel"
        PLZLabel.Size = New System.Drawing.Size(30, 13)
        PLZLabel.TabIndex = 9
        PLZLabel.Text = "PLZ:"
        '
        'OrtLabel
        '
        OrtLabel.AutoSize = True
        OrtLabel.Location = New System.Drawing.Point(16, 160)
        OrtLabel.Name = "OrtLabel"
        OrtLabel.Size = New System.Drawing.Size(24, 13)
        OrtLabel.TabIndex = 11
        OrtLabel.Text = "Ort:"
        '
        'RegionLabel
        '
        RegionLabel.AutoSize = True
        RegionLabel.Location = New System.Drawing.Point(15, 186)
        RegionLabel.Name = "RegionLabel"
        RegionLabel.Size = New System.Drawing.Size(44, 13)
        RegionLabel.TabIndex = 13
        RegionLabel.Text = "Region:"
        '
        'LandLabel
        '
        LandLabel.AutoSize = True
        LandLabel.Location = New System.Drawing.Point(16, 210)
        LandLabel.Name = "LandLabel"
        LandLabel.Size = New System.Drawing.Size(34, 13)
        LandLabel.TabIndex = 15
        LandLabel.Text = "Land:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 0
        '
        'KontaktpersonComboBox
        '
        Me.KontaktpersonComboBox.AllowDrop = True
        Me.KontaktpersonComboBox.FormattingEnabled = True
        Me.KontaktpersonComboBox.Location = New System.Drawing.Point(138, 16)
        Me.KontaktpersonComboBox.Name = "KontaktpersonComboBox"
        Me.KontaktpersonComboBox.Size = New System.Drawing.Size(169, 21)
        Me.KontaktpersonComboBox.TabIndex = 2
        '
        'KontaktpersonTextBox
        '
        Me.KontaktpersonTextBox.Location = New System.Drawing.Point(137, 52)
        Me.KontaktpersonTextBox.Name = "KontaktpersonTextBox"
        Me.KontaktpersonTextBox.Size = New System.Drawing.Size(170, 20)
        Me.KontaktpersonTextBox.TabIndex = 7
        '
        'FirmaTextBox
        '
        Me.FirmaTextBox.Location = New System.Drawing.Point(137, 78)
        Me.FirmaTextBox.Name = "FirmaTextBox"
        Me.FirmaTextBox.Size = New System.Drawing.Size(170, 20)
        Me.FirmaTextBox.TabIndex = 8
        '
        'StraßeTextBox
        '
        Me.StraßeTextBox.Location = New System.Drawing.Point(137, 104)
        Me.StraßeTextBox.Name = "StraßeTextBox"
        Me.StraßeTextBox.Size = New System.Drawing.Size(170, 20)
        Me.StraßeTextBox.TabIndex = 9
        '
        'PLZTextBox
        '
        Me.PLZTextBox.Location = New System.Drawing.Point(137, 130)
        Me.PLZTextBox.Name = "PLZTextBox"
        Me.PLZTextBox.Size = New System.Drawing.Size(170, 20)
        Me.PLZTextBox.TabIndex = 10
        '
        'OrtTextBox
        '
        Me.OrtTextBox.Location = New System.Drawing.Point(137, 156)
        Me.OrtTextBox.Name = "OrtTextBox"
        Me.OrtTextBox.Size = New System.Drawing.Size(170, 20)
        Me.OrtTextBox.TabIndex = 12
        '
        'RegionTextBox
        '
        Me.RegionTextBox.Location = New System.Drawing.Point(137, 181)
        Me.RegionTextBox.Name = "RegionTextBox"
        Me.RegionTextBox.Size = New System.Drawing.Size(170, 20)
        Me.RegionTextBox.TabIndex = 14
        '
        'LandTextBox
        '
        Me.LandTextBox.Location = New System.Drawing.Point(137, 207)
        Me.LandTextBox.Name = "LandTextBox"
        Me.LandTextBox.Size = New System.Drawing.Size(170, 20)
        Me.LandTextBox.TabIndex = 16
        '
        'btnDatenUebernehmen
        '
        Me.btnDatenUebernehmen.Location = New System.Drawing.Point(224, 268)
        Me.btnDatenUebernehmen.Name = "btnDatenUebernehmen"
        Me.btnDatenUebernehmen.Size = New System.Drawing.Size(82, 23)
        Me.btnDatenUebernehmen.TabIndex = 17
        Me.btnDatenUebernehmen.Text = "Übernehmen"
        Me.btnDatenUebernehmen.UseVisualStyleBackColor = True
        '
        'btnSchliessen
        '
        Me.btnSchliessen.Location = New System.Drawing.Point(24, 268)
        Me.btnSchliessen.Name = "btnSchliessen"
        Me.btnSchliessen.Size = New System.Drawing.Size(96, 25)
        Me.btnSchliessen.TabIndex = 18
        Me.btnSchliessen.Text = "Schließen"
        Me.btnSchliessen.UseVisualStyleBackColor = True
        '
        'lblLine
        '
        Me.lblLine.BackColor = System.Drawing.SystemColors.ControlText
        Me.lblLine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLine.Font = New System.Drawing.Font("Microsoft Sans Serif", 1.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLine.Location = New System.Drawing.Point(16, 44)
        Me.lblLine.MinimumSize = New System.Drawing.Size(280, 1)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(290, 1)
        Me.lblLine.TabIndex = 19
        '
        'apSteuerelemente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.lblLine)
        Me.Controls.Add(Me.btnSchliessen)
        Me.Controls.Add(Me.btnDatenUebernehmen)
        Me.Controls.Add(LandLabel)
        Me.Controls.Add(Me.LandTextBox)
        Me.Controls.Add(RegionLabel)
        Me.Controls.Add(Me.RegionTextBox)
        Me.Controls.Add(OrtLabel)
        Me.Controls.Add(Me.OrtTextBox)
        Me.Controls.Add(PLZLabel)
        Me.Controls.Add(Me.PLZTextBox)
        Me.Controls.Add(StraßeLabel)
        Me.Controls.Add(Me.StraßeTextBox)
        Me.Controls.Add(FirmaLabel)
        Me.Controls.Add(Me.FirmaTextBox)
        Me.Controls.Add(KontaktpersonLabel3)
        Me.Controls.Add(Me.KontaktpersonTextBox)
        Me.Controls.Add(KontaktpersonLabel)
        Me.Controls.Add(Me.KontaktpersonComboBox)
        Me.Controls.Add(Me.Label1)
        Me.Name = "apSteuerelemente"
        Me.Size = New System.Drawing.Size(327, 338)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents KontaktpersonComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents KontaktpersonTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FirmaTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StraßeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PLZTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OrtTextBox As System.Windows.Forms.TextBox
    Friend WithEvents RegionTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LandTextBox As System.Windows.Forms.TextBox
    Friend WithEvents btnDatenUebernehmen As System.Windows.Forms.Button
    Friend WithEvents btnSchliessen As System.Windows.Forms.Button
    Friend WithEvents lblLine As System.Windows.Forms.Label
End Class
End Namespace
