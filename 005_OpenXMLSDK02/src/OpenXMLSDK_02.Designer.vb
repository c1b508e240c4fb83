<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenXMLSDK_02
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnDurchsuchenZiel = New System.Windows.Forms.Button()
        Me.btnDurchsuchenQuelle = New System.Windows.Forms.Button()
        Me.lblQuelle = New System.Windows.Forms.Label()
        Me.lblZiel = New System.Windows.Forms.Label()
        Me.txtQuelle_Pfad = New System.Windows.Forms.TextBox()
        Me.txtZiel_Pfad = New System.Windows.Forms.TextBox()
        Me.btnTeileKopieren = New System.Windows.Forms.Button()
        Me.txtMeldungen = New System.Windows.Forms.TextBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnDurchsuchenZiel
        '
        Me.btnDurchsuchenZiel.Location = New System.Drawing.Point(435, 73)
        Me.btnDurchsuchenZiel.Name = "btnDurchsuchenZiel"
        Me.btnDurchsuchenZiel.Size = New System.Drawing.Size(114, 23)
        Me.btnDurchsuchenZiel.TabIndex = 0
        Me.btnDurchsuchenZiel.Text = "Durchsuchen"
        Me.btnDurchsuchenZiel.UseVisualStyleBackColor = True
        '
        'btnDurchsuchenQuelle
        '
        Me.btnDurchsuchenQuelle.Location = New System.Drawing.Point(435, 21)
        Me.btnDurchsuchenQuelle.Name = "btnDurchsuchenQuelle"
        Me.btnDurchsuchenQuelle.Size = New System.Drawing.Size(114, 23)
        Me.btnDurchsuchenQuelle.TabIndex = 1
        Me.btnDurchsuchenQuelle.Text = "Durchsuchen..."
        Me.btnDurchsuchenQuelle.UseVisualStyleBackColor = True
        '
        'lblQuelle
        '
        Me.lblQuelle.AutoSize = True
        Me.lblQuelle.Location = New System.Drawing.Point(16, 24)
        Me.lblQuelle.Name = "lblQuelle"
        Me.lblQuelle.Size = New System.Drawing.Size(118, 17)
        Me.lblQuelle.TabIndex = 2
        Me.lblQuelle.Text = "Quelle-Dokument"
        '
        'lblZiel
        '
        Me.lblZiel.AutoSize = True
        Me.lblZiel.Location = New System.Drawing.Point(16, 73)
        Me.lblZiel.Name = "lblZiel"
        Me.lblZiel.Size = New System.Drawing.Size(100, 17)
        Me.lblZiel.TabIndex = 3
        Me.lblZiel.Text = "Ziel-Dokument"
        '
        'txtQuelle_Pfad
        '
        Me.txtQuelle_Pfad.Location = New System.Drawing.Point(140, 22)
        Me.txtQuelle_Pfad.Name = "txtQuelle_Pfad"
        Me.txtQuelle_Pfad.Size = New System.Drawing.Size(288, 22)
        Me.txtQuelle_Pfad.TabIndex = 4
        '
        'txtZiel_Pfad
        '
        Me.txtZiel_Pfad.Location = New System.Drawing.Point(140, 73)
        Me.txtZiel_Pfad.Name = "txtZiel_Pfad"
        Me.txtZiel_Pfad.Size = New System.Drawing.Size(288, 22)
        Me.txtZiel_Pfad.TabIndex = 5
        '
        'btnTeileKopieren
        '
        Me.btnTeileKopieren.Location = New System.Drawing.Point(435, 116)
        Me.btnTeileKopieren.Name = "btnTeileKopieren"
        Me.btnTeileKopieren.Size = New System.Drawing.Size(114, 36)
        Me.btnTeileKopieren.TabIndex = 6
        Me.btnTeileKopieren.Text = "Teile kopieren"
        Me.btnTeileKopieren.UseVisualStyleBackColor = True
        '
        'txtMeldungen
        '
        Me.txtMeldungen.BackColor = System.Drawing.SystemColors.Menu
        Me.txtMeldungen.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMeldungen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMeldungen.Location = New System.Drawing.Point(19, 116)
        Me.txtMeldungen.Multiline = True
        Me.txtMeldungen.Name = "txtMeldungen"
        Me.txtMeldungen.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMeldungen.Size = New System.Drawing.Size(409, 88)
        Me.txtMeldungen.TabIndex = 7
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(434, 168)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(114, 36)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'OpenXMLSDK_02
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(561, 216)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtMeldungen)
        Me.Controls.Add(Me.btnTeileKopieren)
        Me.Controls.Add(Me.txtZiel_Pfad)
        Me.Controls.Add(Me.txtQuelle_Pfad)
        Me.Controls.Add(Me.lblZiel)
        Me.Controls.Add(Me.lblQuelle)
        Me.Controls.Add(Me.btnDurchsuchenQuelle)
        Me.Controls.Add(Me.btnDurchsuchenZiel)
        Me.Name = "OpenXMLSDK_02"
        Me.Text = "Ribbon & VBA kopieren"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnDurchsuchenZiel As System.Windows.Forms.Button
    Friend WithEvents btnDurchsuchenQuelle As System.Windows.Forms.Button
    Friend WithEvents lblQuelle As System.Windows.Forms.Label
    Friend WithEvents lblZiel As System.Windows.Forms.Label
    Friend WithEvents txtQuelle_Pfad As System.Windows.Forms.TextBox
    Friend WithEvents txtZiel_Pfad As System.Windows.Forms.TextBox
    Friend WithEvents btnTeileKopieren As System.Windows.Forms.Button
    Friend WithEvents txtMeldungen As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
