<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpenXMLSDK_05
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
        Me.btnFormatvorlagen = New System.Windows.Forms.Button
        Me.btnDocDefaults = New System.Windows.Forms.Button
        Me.FV_TextZuweisen = New System.Windows.Forms.Button
        Me.btnFV_TextMitTagsZuweisen = New System.Windows.Forms.Button
        Me.btnFertig = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnFormatvorlagen
        '
        Me.btnFormatvorlagen.Location = New System.Drawing.Point(43, 63)
        Me.btnFormatvorlagen.Name = "btnFormatvorlagen"
        Me.btnFormatvorlagen.Size = New System.Drawing.Size(262, 23)
        Me.btnFormatvorlagen.TabIndex = 0
        Me.btnFormatvorlagen.Text = "Dokument Formatvorlagen zufügen"
        Me.btnFormatvorlagen.UseVisualStyleBackColor = True
        '
        'btnDocDefaults
        '
        Me.btnDocDefaults.Location = New System.Drawing.Point(43, 21)
        Me.btnDocDefaults.Name = "btnDocDefaults"
        Me.btnDocDefaults.Size = New System.Drawing.Size(262, 23)
        Me.btnDocDefaults.TabIndex = 1
        Me.btnDocDefaults.Text = "Standardmäßige Formatierung festlegen"
        Me.btnDocDefaults.UseVisualStyleBackColor = True
        '
        'FV_TextZuweisen
        '
        Me.FV_TextZuweisen.Location = New System.Drawing.Point(43, 108)
        Me.FV_TextZuweisen.Name = "FV_TextZuweisen"
        Me.FV_TextZuweisen.Size = New System.Drawing.Size(262, 23)
        Me.FV_TextZuweisen.TabIndex = 2
        Me.FV_TextZuweisen.Text = "Formatvorlagen Dokumenttext zuweisen"
        Me.FV_TextZuweisen.UseVisualStyleBackColor = True
        '
        'btnFV_TextMitTagsZuweisen
        '
        Me.btnFV_TextMitTagsZuweisen.Location = New System.Drawing.Point(43, 149)
        Me.btnFV_TextMitTagsZuweisen.Name = "btnFV_TextMitTagsZuweisen"
        Me.btnFV_TextMitTagsZuweisen.Size = New System.Drawing.Size(262, 23)
        Me.btnFV_TextMitTagsZuweisen.TabIndex = 3
        Me.btnFV_TextMitTagsZuweisen.Text = "Formatvorlagen Dokumenttext mit Tags zuweisen"
        Me.btnFV_TextMitTagsZuweisen.UseVisualStyleBackColor = True
        '
        'btnFertig
        '
        Me.btnFertig.Location = New System.Drawing.Point(89, 202)
        Me.btnFertig.Name = "btnFertig"
        Me.btnFertig.Size = New System.Drawing.Size(170, 23)
        Me.btnFertig.TabIndex = 8
        Me.btnFertig.Text = "Fertig!"
        Me.btnFertig.UseVisualStyleBackColor = True
        '
        'frmOpenXMLSDK_05
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(362, 262)
        Me.Controls.Add(Me.btnFertig)
        Me.Controls.Add(Me.btnFV_TextMitTagsZuweisen)
        Me.Controls.Add(Me.FV_TextZuweisen)
        Me.Controls.Add(Me.btnDocDefaults)
        Me.Controls.Add(Me.btnFormatvorlagen)
        Me.Name = "frmOpenXMLSDK_05"
        Me.Text = "Open XML SDK Dokument strukturieren"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnFormatvorlagen As System.Windows.Forms.Button
    Friend WithEvents btnDocDefaults As System.Windows.Forms.Button
    Friend WithEvents FV_TextZuweisen As System.Windows.Forms.Button
    Friend WithEvents btnFV_TextMitTagsZuweisen As System.Windows.Forms.Button
    Friend WithEvents btnFertig As System.Windows.Forms.Button
End Class
