<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenXMLSDK_03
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
        Me.txtNurText = New System.Windows.Forms.Button()
        Me.btnTextMitStruktur = New System.Windows.Forms.Button()
        Me.btnTextMitParas = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.wbDokumentInhalt = New System.Windows.Forms.WebBrowser()
        Me.txtXmlPerAbsatz = New System.Windows.Forms.Button()
        Me.btnDokXML = New System.Windows.Forms.Button()
        Me.btnFV_Auflisten = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtNurText
        '
        Me.txtNurText.Location = New System.Drawing.Point(24, 90)
        Me.txtNurText.Name = "txtNurText"
        Me.txtNurText.Size = New System.Drawing.Size(188, 23)
        Me.txtNurText.TabIndex = 0
        Me.txtNurText.Text = "Text eines Dokuments"
        Me.txtNurText.UseVisualStyleBackColor = True
        '
        'btnTextMitStruktur
        '
        Me.btnTextMitStruktur.Location = New System.Drawing.Point(299, 49)
        Me.btnTextMitStruktur.Name = "btnTextMitStruktur"
        Me.btnTextMitStruktur.Size = New System.Drawing.Size(188, 23)
        Me.btnTextMitStruktur.TabIndex = 1
        Me.btnTextMitStruktur.Text = "Text als HTML mit Überschriften"
        Me.btnTextMitStruktur.UseVisualStyleBackColor = True
        '
        'btnTextMitParas
        '
        Me.btnTextMitParas.Location = New System.Drawing.Point(299, 12)
        Me.btnTextMitParas.Name = "btnTextMitParas"
        Me.btnTextMitParas.Size = New System.Drawing.Size(188, 23)
        Me.btnTextMitParas.TabIndex = 2
        Me.btnTextMitParas.Text = "Text Absätzeweise"
        Me.btnTextMitParas.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(412, 128)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "Schließen"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'wbDokumentInhalt
        '
        Me.wbDokumentInhalt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.wbDokumentInhalt.IsWebBrowserContextMenuEnabled = False
        Me.wbDokumentInhalt.Location = New System.Drawing.Point(10, 169)
        Me.wbDokumentInhalt.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbDokumentInhalt.Name = "wbDokumentInhalt"
        Me.wbDokumentInhalt.Size = New System.Drawing.Size(499, 212)
        Me.wbDokumentInhalt.TabIndex = 4
        Me.wbDokumentInhalt.Url = New System.Uri("about:blank", System.UriKind.Absolute)
        Me.wbDokumentInhalt.WebBrowserShortcutsEnabled = False
        '
        'txtXmlPerAbsatz
        '
        Me.txtXmlPerAbsatz.Location = New System.Drawing.Point(24, 49)
        Me.txtXmlPerAbsatz.Name = "txtXmlPerAbsatz"
        Me.txtXmlPerAbsatz.Size = New System.Drawing.Size(188, 23)
        Me.txtXmlPerAbsatz.TabIndex = 7
        Me.txtXmlPerAbsatz.Text = "XML Absatzweise"
        Me.txtXmlPerAbsatz.UseVisualStyleBackColor = True
        '
        'btnDokXML
        '
        Me.btnDokXML.Location = New System.Drawing.Point(24, 12)
        Me.btnDokXML.Name = "btnDokXML"
        Me.btnDokXML.Size = New System.Drawing.Size(188, 23)
        Me.btnDokXML.TabIndex = 5
        Me.btnDokXML.Text = "XML eines Word-Dokuments"
        Me.btnDokXML.UseVisualStyleBackColor = True
        '
        'btnFV_Auflisten
        '
        Me.btnFV_Auflisten.Location = New System.Drawing.Point(299, 90)
        Me.btnFV_Auflisten.Name = "btnFV_Auflisten"
        Me.btnFV_Auflisten.Size = New System.Drawing.Size(188, 23)
        Me.btnFV_Auflisten.TabIndex = 8
        Me.btnFV_Auflisten.Text = "Formatvorlagen auflisten"
        Me.btnFV_Auflisten.UseVisualStyleBackColor = True
        '
        'OpenXMLSDK_03
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(521, 393)
        Me.Controls.Add(Me.btnFV_Auflisten)
        Me.Controls.Add(Me.txtXmlPerAbsatz)
        Me.Controls.Add(Me.btnDokXML)
        Me.Controls.Add(Me.wbDokumentInhalt)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnTextMitParas)
        Me.Controls.Add(Me.btnTextMitStruktur)
        Me.Controls.Add(Me.txtNurText)
        Me.Name = "OpenXMLSDK_03"
        Me.Text = "Open XML Dokumente lesen"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtNurText As System.Windows.Forms.Button
    Friend WithEvents btnTextMitStruktur As System.Windows.Forms.Button
    Friend WithEvents btnTextMitParas As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents wbDokumentInhalt As System.Windows.Forms.WebBrowser
    Friend WithEvents txtXmlPerAbsatz As System.Windows.Forms.Button
    Friend WithEvents btnDokXML As System.Windows.Forms.Button
    Friend WithEvents btnFV_Auflisten As System.Windows.Forms.Button

End Class
