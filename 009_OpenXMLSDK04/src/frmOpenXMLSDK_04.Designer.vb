<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpenXMLSDK_04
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
        Me.btnDokumenttext_XML = New System.Windows.Forms.Button()
        Me.btnDokumenttext_LINQ1 = New System.Windows.Forms.Button()
        Me.btnDokumenttext_LINQ2 = New System.Windows.Forms.Button()
        Me.btnInhaltAusTextDateien = New System.Windows.Forms.Button()
        Me.btn_BausteineAlsDokInhalt = New System.Windows.Forms.Button()
        Me.btnExternesDokument = New System.Windows.Forms.Button()
        Me.btnKompatibilitätsmodus = New System.Windows.Forms.Button()
        Me.btnFertig = New System.Windows.Forms.Button()
        Me.btnWeitereEinstellungen = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnDokumenttext_XML
        '
        Me.btnDokumenttext_XML.Location = New System.Drawing.Point(12, 12)
        Me.btnDokumenttext_XML.Name = "btnDokumenttext_XML"
        Me.btnDokumenttext_XML.Size = New System.Drawing.Size(250, 23)
        Me.btnDokumenttext_XML.TabIndex = 0
        Me.btnDokumenttext_XML.Text = "Word-Dokumenttext mit XML erstellen"
        Me.btnDokumenttext_XML.UseVisualStyleBackColor = True
        '
        'btnDokumenttext_LINQ1
        '
        Me.btnDokumenttext_LINQ1.Location = New System.Drawing.Point(12, 41)
        Me.btnDokumenttext_LINQ1.Name = "btnDokumenttext_LINQ1"
        Me.btnDokumenttext_LINQ1.Size = New System.Drawing.Size(250, 23)
        Me.btnDokumenttext_LINQ1.TabIndex = 1
        Me.btnDokumenttext_LINQ1.Text = "Word-Dokumenttext mit LINQ erstellen (1)"
        Me.btnDokumenttext_LINQ1.UseVisualStyleBackColor = True
        '
        'btnDokumenttext_LINQ2
        '
        Me.btnDokumenttext_LINQ2.Location = New System.Drawing.Point(12, 70)
        Me.btnDokumenttext_LINQ2.Name = "btnDokumenttext_LINQ2"
        Me.btnDokumenttext_LINQ2.Size = New System.Drawing.Size(250, 23)
        Me.btnDokumenttext_LINQ2.TabIndex = 2
        Me.btnDokumenttext_LINQ2.Text = "Word-Dokumenttext mit LINQ erstellen (2)"
        Me.btnDokumenttext_LINQ2.UseVisualStyleBackColor = True
        '
        'btnInhaltAusTextDateien
        '
        Me.btnInhaltAusTextDateien.Location = New System.Drawing.Point(12, 117)
        Me.btnInhaltAusTextDateien.Name = "btnInhaltAusTextDateien"
        Me.btnInhaltAusTextDateien.Size = New System.Drawing.Size(250, 23)
        Me.btnInhaltAusTextDateien.TabIndex = 3
        Me.btnInhaltAusTextDateien.Text = "Dokumentinhalt aus Textdateien"
        Me.btnInhaltAusTextDateien.UseVisualStyleBackColor = True
        '
        'btn_BausteineAlsDokInhalt
        '
        Me.btn_BausteineAlsDokInhalt.Location = New System.Drawing.Point(12, 146)
        Me.btn_BausteineAlsDokInhalt.Name = "btn_BausteineAlsDokInhalt"
        Me.btn_BausteineAlsDokInhalt.Size = New System.Drawing.Size(250, 23)
        Me.btn_BausteineAlsDokInhalt.TabIndex = 4
        Me.btn_BausteineAlsDokInhalt.Text = "Bausteine als Dokumentinhalt"
        Me.btn_BausteineAlsDokInhalt.UseVisualStyleBackColor = True
        '
        'btnExternesDokument
        '
        Me.btnExternesDokument.Location = New System.Drawing.Point(12, 175)
        Me.btnExternesDokument.Name = "btnExternesDokument"
        Me.btnExternesDokument.Size = New System.Drawing.Size(250, 23)
        Me.btnExternesDokument.TabIndex = 5
        Me.btnExternesDokument.Text = "Externes Dokument"
        Me.btnExternesDokument.UseVisualStyleBackColor = True
        '
        'btnKompatibilitätsmodus
        '
        Me.btnKompatibilitätsmodus.Location = New System.Drawing.Point(305, 12)
        Me.btnKompatibilitätsmodus.Name = "btnKompatibilitätsmodus"
        Me.btnKompatibilitätsmodus.Size = New System.Drawing.Size(250, 23)
        Me.btnKompatibilitätsmodus.TabIndex = 6
        Me.btnKompatibilitätsmodus.Text = "Kompatibilitätsmodus festlegen"
        Me.btnKompatibilitätsmodus.UseVisualStyleBackColor = True
        '
        'btnFertig
        '
        Me.btnFertig.Location = New System.Drawing.Point(305, 175)
        Me.btnFertig.Name = "btnFertig"
        Me.btnFertig.Size = New System.Drawing.Size(250, 23)
        Me.btnFertig.TabIndex = 7
        Me.btnFertig.Text = "Fertig!"
        Me.btnFertig.UseVisualStyleBackColor = True
        '
        'btnWeitereEinstellungen
        '
        Me.btnWeitereEinstellungen.Location = New System.Drawing.Point(305, 117)
        Me.btnWeitereEinstellungen.Name = "btnWeitereEinstellungen"
        Me.btnWeitereEinstellungen.Size = New System.Drawing.Size(250, 23)
        Me.btnWeitereEinstellungen.TabIndex = 8
        Me.btnWeitereEinstellungen.Text = "Weitere Einstellungen festlegen"
        Me.btnWeitereEinstellungen.UseVisualStyleBackColor = True
        '
        'frmOpenXMLSDK_04
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(572, 221)
        Me.Controls.Add(Me.btnWeitereEinstellungen)
        Me.Controls.Add(Me.btnFertig)
        Me.Controls.Add(Me.btnKompatibilitätsmodus)
        Me.Controls.Add(Me.btnExternesDokument)
        Me.Controls.Add(Me.btn_BausteineAlsDokInhalt)
        Me.Controls.Add(Me.btnInhaltAusTextDateien)
        Me.Controls.Add(Me.btnDokumenttext_LINQ2)
        Me.Controls.Add(Me.btnDokumenttext_LINQ1)
        Me.Controls.Add(Me.btnDokumenttext_XML)
        Me.Name = "frmOpenXMLSDK_04"
        Me.Text = "Word Open XML-Dokumente erstellen"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnDokumenttext_XML As System.Windows.Forms.Button
    Friend WithEvents btnDokumenttext_LINQ1 As System.Windows.Forms.Button
    Friend WithEvents btnDokumenttext_LINQ2 As System.Windows.Forms.Button
    Friend WithEvents btnInhaltAusTextDateien As System.Windows.Forms.Button
    Friend WithEvents btn_BausteineAlsDokInhalt As System.Windows.Forms.Button
    Friend WithEvents btnExternesDokument As System.Windows.Forms.Button
    Friend WithEvents btnKompatibilitätsmodus As Button
    Friend WithEvents btnFertig As Button
    Friend WithEvents btnWeitereEinstellungen As Button

End Class
