Imports System.Windows.Forms.Panel
Imports System.Drawing.Drawing2D

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditRessource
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
        Me.txtNewText = New System.Windows.Forms.TextBox()
        Me.cboTexts = New System.Windows.Forms.ComboBox()
        Me.lblPropertyName = New System.Windows.Forms.Label()
        Me.lblContent = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.lblDefaultTXT = New System.Windows.Forms.Label()
        Me.txtDefaultLanguageText = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtNewText
        '
        Me.txtNewText.Location = New System.Drawing.Point(12, 158)
        Me.txtNewText.Multiline = True
        Me.txtNewText.Name = "txtNewText"
        Me.txtNewText.Size = New System.Drawing.Size(514, 52)
        Me.txtNewText.TabIndex = 1
        '
        'cboTexts
        '
        Me.cboTexts.FormattingEnabled = True
        Me.cboTexts.Location = New System.Drawing.Point(12, 34)
        Me.cboTexts.Name = "cboTexts"
        Me.cboTexts.Size = New System.Drawing.Size(135, 24)
        Me.cboTexts.TabIndex = 2
        '
        'lblPropertyName
        '
        Me.lblPropertyName.AutoSize = True
        Me.lblPropertyName.Location = New System.Drawing.Point(9, 15)
        Me.lblPropertyName.Name = "lblPropertyName"
        Me.lblPropertyName.Size = New System.Drawing.Size(64, 16)
        Me.lblPropertyName.TabIndex = 3
        Me.lblPropertyName.Text = "Text Typ:"
        '
        'lblContent
        '
        Me.lblContent.AutoSize = True
        Me.lblContent.Location = New System.Drawing.Point(9, 139)
        Me.lblContent.Name = "lblContent"
        Me.lblContent.Size = New System.Drawing.Size(61, 16)
        Me.lblContent.TabIndex = 4
        Me.lblContent.Text = "New text:"
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(124, 216)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(95, 30)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(300, 216)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(114, 28)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'lblDefaultTXT
        '
        Me.lblDefaultTXT.AutoSize = True
        Me.lblDefaultTXT.Location = New System.Drawing.Point(9, 65)
        Me.lblDefaultTXT.Name = "lblDefaultTXT"
        Me.lblDefaultTXT.Size = New System.Drawing.Size(102, 16)
        Me.lblDefaultTXT.TabIndex = 7
        Me.lblDefaultTXT.Text = "Defaultsprache:"
        '
        'txtDefaultLanguageText
        '
        Me.txtDefaultLanguageText.Location = New System.Drawing.Point(12, 84)
        Me.txtDefaultLanguageText.Multiline = True
        Me.txtDefaultLanguageText.Name = "txtDefaultLanguageText"
        Me.txtDefaultLanguageText.ReadOnly = True
        Me.txtDefaultLanguageText.Size = New System.Drawing.Size(514, 52)
        Me.txtDefaultLanguageText.TabIndex = 8
        '
        'frmEditRessource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 260)
        Me.Controls.Add(Me.txtDefaultLanguageText)
        Me.Controls.Add(Me.lblDefaultTXT)
        Me.Controls.Add(Me.txtNewText)
        Me.Controls.Add(Me.cboTexts)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblContent)
        Me.Controls.Add(Me.lblPropertyName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmEditRessource"
        Me.Text = "Enter new text"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtNewText As System.Windows.Forms.TextBox
    Friend WithEvents cboTexts As System.Windows.Forms.ComboBox
    Friend WithEvents lblPropertyName As System.Windows.Forms.Label
    Friend WithEvents lblContent As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblDefaultTXT As System.Windows.Forms.Label
    Friend WithEvents txtDefaultLanguageText As System.Windows.Forms.TextBox
End Class
