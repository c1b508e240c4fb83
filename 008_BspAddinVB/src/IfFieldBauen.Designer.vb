<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IfFieldBauen
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.grpWenn = New System.Windows.Forms.GroupBox
        Me.txtVergleichenMit = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboVergleich = New System.Windows.Forms.ComboBox
        Me.cboFeldname1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.grpDann = New System.Windows.Forms.GroupBox
        Me.txtDann = New System.Windows.Forms.TextBox
        Me.cboDann = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.grpSonst = New System.Windows.Forms.GroupBox
        Me.txtSonst = New System.Windows.Forms.TextBox
        Me.cboSonst = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.grpWenn.SuspendLayout()
        Me.grpDann.SuspendLayout()
        Me.grpSonst.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpWenn
        '
        Me.grpWenn.Controls.Add(Me.txtVergleichenMit)
        Me.grpWenn.Controls.Add(Me.Label3)
        Me.grpWenn.Controls.Add(Me.cboVergleich)
        Me.grpWenn.Controls.Add(Me.cboFeldname1)
        Me.grpWenn.Controls.Add(Me.Label1)
        Me.grpWenn.Controls.Add(Me.Label2)
        Me.grpWenn.Location = New System.Drawing.Point(13, 22)
        Me.grpWenn.Name = "grpWenn"
        Me.grpWenn.Size = New System.Drawing.Size(242, 173)
        Me.grpWenn.TabIndex = 0
        Me.grpWenn.TabStop = False
        Me.grpWenn.Text = "Wenn"
        '
        'txtVergleichenMit
        '
        Me.txtVergleichenMit.Location = New System.Drawing.Point(6, 134)
        Me.txtVergleichenMit.Name = "txtVergleichenMit"
        Me.txtVergleichenMit.Size = New System.Drawing.Size(205, 20)
        Me.txtVergleichenMit.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 118)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Vergleichen mit"
        '
        'cboVergleich
        '
        Me.cboVergleich.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVergleich.FormattingEnabled = True
        Me.cboVergleich.Items.AddRange(New Object() {"Gleich", "Ungleich", "Kleiner als", "Größer als", "Kleiner oder gleich", "Größer oder gleich", "Ist leer", "Ist nicht leer"})
        Me.cboVergleich.Location = New System.Drawing.Point(6, 81)
        Me.cboVergleich.Name = "cboVergleich"
        Me.cboVergleich.Size = New System.Drawing.Size(205, 21)
        Me.cboVergleich.TabIndex = 1
        '
        'cboFeldname1
        '
        Me.cboFeldname1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFeldname1.FormattingEnabled = True
        Me.cboFeldname1.Location = New System.Drawing.Point(6, 30)
        Me.cboFeldname1.Name = "cboFeldname1"
        Me.cboFeldname1.Size = New System.Drawing.Size(205, 21)
        Me.cboFeldname1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Feldname"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 65)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Vergleich"
        '
        'grpDann
        '
        Me.grpDann.Controls.Add(Me.txtDann)
        Me.grpDann.Controls.Add(Me.cboDann)
        Me.grpDann.Controls.Add(Me.Label4)
        Me.grpDann.Location = New System.Drawing.Point(13, 217)
        Me.grpDann.Name = "grpDann"
        Me.grpDann.Size = New System.Drawing.Size(241, 213)
        Me.grpDann.TabIndex = 1
        Me.grpDann.TabStop = False
        Me.grpDann.Text = "Dann"
        '
        'txtDann
        '
        Me.txtDann.Location = New System.Drawing.Point(6, 21)
        Me.txtDann.Multiline = True
        Me.txtDann.Name = "txtDann"
        Me.txtDann.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDann.Size = New System.Drawing.Size(204, 141)
        Me.txtDann.TabIndex = 0
        '
        'cboDann
        '
        Me.cboDann.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDann.FormattingEnabled = True
        Me.cboDann.Location = New System.Drawing.Point(6, 186)
        Me.cboDann.Name = "cboDann"
        Me.cboDann.Size = New System.Drawing.Size(205, 21)
        Me.cboDann.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 172)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(125, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Seriendruckfeld einfügen"
        '
        'grpSonst
        '
        Me.grpSonst.Controls.Add(Me.txtSonst)
        Me.grpSonst.Controls.Add(Me.cboSonst)
        Me.grpSonst.Controls.Add(Me.Label5)
        Me.grpSonst.Location = New System.Drawing.Point(13, 453)
        Me.grpSonst.Name = "grpSonst"
        Me.grpSonst.Size = New System.Drawing.Size(241, 213)
        Me.grpSonst.TabIndex = 2
        Me.grpSonst.TabStop = False
        Me.grpSonst.Text = "Sonst"
        '
        'txtSonst
        '
        Me.txtSonst.Location = New System.Drawing.Point(6, 19)
        Me.txtSonst.Multiline = True
        Me.txtSonst.Name = "txtSonst"
        Me.txtSonst.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSonst.Size = New System.Drawing.Size(204, 141)
        Me.txtSonst.TabIndex = 1
        '
        'cboSonst
        '
        Me.cboSonst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSonst.FormattingEnabled = True
        Me.cboSonst.Location = New System.Drawing.Point(10, 186)
        Me.cboSonst.Name = "cboSonst"
        Me.cboSonst.Size = New System.Drawing.Size(205, 21)
        Me.cboSonst.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 172)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(125, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Seriendruckfeld einfügen"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(13, 686)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(81, 35)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(173, 687)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(81, 35)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "Einfügen"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'IfFieldBauen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpSonst)
        Me.Controls.Add(Me.grpDann)
        Me.Controls.Add(Me.grpWenn)
        Me.Name = "IfFieldBauen"
        Me.Size = New System.Drawing.Size(269, 734)
        Me.grpWenn.ResumeLayout(False)
        Me.grpWenn.PerformLayout()
        Me.grpDann.ResumeLayout(False)
        Me.grpDann.PerformLayout()
        Me.grpSonst.ResumeLayout(False)
        Me.grpSonst.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpWenn As System.Windows.Forms.GroupBox
    Friend WithEvents cboFeldname1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtVergleichenMit As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboVergleich As System.Windows.Forms.ComboBox
    Friend WithEvents grpDann As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDann As System.Windows.Forms.TextBox
    Friend WithEvents cboDann As System.Windows.Forms.ComboBox
    Friend WithEvents grpSonst As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSonst As System.Windows.Forms.TextBox
    Friend WithEvents cboSonst As System.Windows.Forms.ComboBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
