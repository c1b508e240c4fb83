<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Kap10_Formular
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnWordStarten_1 = New System.Windows.Forms.Button()
        Me.btnWordStarten_2 = New System.Windows.Forms.Button()
        Me.btnWordFreigeben = New System.Windows.Forms.Button()
        Me.btnWordBeenden = New System.Windows.Forms.Button()
        Me.btnSchließen = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnWordStarten_1
        '
        Me.btnWordStarten_1.Location = New System.Drawing.Point(12, 12)
        Me.btnWordStarten_1.Name = "btnWordStarten_1"
        Me.btnWordStarten_1.Size = New System.Drawing.Size(136, 23)
        Me.btnWordStarten_1.TabIndex = 0
        Me.btnWordStarten_1.Text = "Word starten (1)"
        Me.btnWordStarten_1.UseVisualStyleBackColor = True
        '
        'btnWordStarten_2
        '
        Me.btnWordStarten_2.Location = New System.Drawing.Point(12, 62)
        Me.btnWordStarten_2.Name = "btnWordStarten_2"
        Me.btnWordStarten_2.Size = New System.Drawing.Size(136, 23)
        Me.btnWordStarten_2.TabIndex = 1
        Me.btnWordStarten_2.Text = "Word starten (2)"
        Me.btnWordStarten_2.UseVisualStyleBackColor = True
        '
        'btnWordFreigeben
        '
        Me.btnWordFreigeben.Location = New System.Drawing.Point(16, 114)
        Me.btnWordFreigeben.Name = "btnWordFreigeben"
        Me.btnWordFreigeben.Size = New System.Drawing.Size(136, 23)
        Me.btnWordFreigeben.TabIndex = 2
        Me.btnWordFreigeben.Text = "Word freigeben"
        Me.btnWordFreigeben.UseVisualStyleBackColor = True
        '
        'btnWordBeenden
        '
        Me.btnWordBeenden.Location = New System.Drawing.Point(12, 159)
        Me.btnWordBeenden.Name = "btnWordBeenden"
        Me.btnWordBeenden.Size = New System.Drawing.Size(136, 23)
        Me.btnWordBeenden.TabIndex = 3
        Me.btnWordBeenden.Text = "Word beenden"
        Me.btnWordBeenden.UseVisualStyleBackColor = True
        '
        'btnSchließen
        '
        Me.btnSchließen.Location = New System.Drawing.Point(170, 159)
        Me.btnSchließen.Name = "btnSchließen"
        Me.btnSchließen.Size = New System.Drawing.Size(136, 23)
        Me.btnSchließen.TabIndex = 4
        Me.btnSchließen.Text = "Schließen"
        Me.btnSchließen.UseVisualStyleBackColor = True
        '
        'Kap10_Formular
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(318, 208)
        Me.Controls.Add(Me.btnSchließen)
        Me.Controls.Add(Me.btnWordBeenden)
        Me.Controls.Add(Me.btnWordFreigeben)
        Me.Controls.Add(Me.btnWordStarten_2)
        Me.Controls.Add(Me.btnWordStarten_1)
        Me.Name = "Kap10_Formular"
        Me.Text = "Kap10_Formular"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnWordStarten_1 As System.Windows.Forms.Button
    Friend WithEvents btnWordStarten_2 As System.Windows.Forms.Button
    Friend WithEvents btnWordFreigeben As System.Windows.Forms.Button
    Friend WithEvents btnWordBeenden As System.Windows.Forms.Button
    Friend WithEvents btnSchließen As System.Windows.Forms.Button

End Class
