<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckUpdateForm
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonCheck = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.LabelTitleId = New System.Windows.Forms.Label
        Me.TextBoxTitleId = New System.Windows.Forms.TextBox
        Me.ButtonCopyLinks = New System.Windows.Forms.Button
        Me.TextBoxResults = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'ButtonCheck
        '
        Me.ButtonCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCheck.Enabled = False
        Me.ButtonCheck.Location = New System.Drawing.Point(359, 11)
        Me.ButtonCheck.Name = "ButtonCheck"
        Me.ButtonCheck.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCheck.TabIndex = 1
        Me.ButtonCheck.Text = "Check"
        Me.ButtonCheck.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonClose.Location = New System.Drawing.Point(359, 69)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(75, 57)
        Me.ButtonClose.TabIndex = 3
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'LabelTitleId
        '
        Me.LabelTitleId.AutoSize = True
        Me.LabelTitleId.Location = New System.Drawing.Point(9, 15)
        Me.LabelTitleId.Name = "LabelTitleId"
        Me.LabelTitleId.Size = New System.Drawing.Size(58, 13)
        Me.LabelTitleId.TabIndex = 5
        Me.LabelTitleId.Text = "TITLE_ID :"
        '
        'TextBoxTitleId
        '
        Me.TextBoxTitleId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxTitleId.Location = New System.Drawing.Point(73, 12)
        Me.TextBoxTitleId.MaxLength = 48
        Me.TextBoxTitleId.Name = "TextBoxTitleId"
        Me.TextBoxTitleId.Size = New System.Drawing.Size(278, 20)
        Me.TextBoxTitleId.TabIndex = 0
        Me.TextBoxTitleId.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ButtonCopyLinks
        '
        Me.ButtonCopyLinks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCopyLinks.Enabled = False
        Me.ButtonCopyLinks.Location = New System.Drawing.Point(359, 40)
        Me.ButtonCopyLinks.Name = "ButtonCopyLinks"
        Me.ButtonCopyLinks.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCopyLinks.TabIndex = 2
        Me.ButtonCopyLinks.Text = "Copy links"
        Me.ButtonCopyLinks.UseVisualStyleBackColor = True
        '
        'TextBoxResults
        '
        Me.TextBoxResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxResults.Location = New System.Drawing.Point(12, 40)
        Me.TextBoxResults.Multiline = True
        Me.TextBoxResults.Name = "TextBoxResults"
        Me.TextBoxResults.ReadOnly = True
        Me.TextBoxResults.Size = New System.Drawing.Size(339, 86)
        Me.TextBoxResults.TabIndex = 4
        '
        'CheckUpdateForm
        '
        Me.AcceptButton = Me.ButtonCheck
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonClose
        Me.ClientSize = New System.Drawing.Size(446, 138)
        Me.Controls.Add(Me.TextBoxResults)
        Me.Controls.Add(Me.ButtonCopyLinks)
        Me.Controls.Add(Me.TextBoxTitleId)
        Me.Controls.Add(Me.LabelTitleId)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonCheck)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(367, 152)
        Me.Name = "CheckUpdateForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Check for Package Updates"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonCheck As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents LabelTitleId As System.Windows.Forms.Label
    Friend WithEvents TextBoxTitleId As System.Windows.Forms.TextBox
    Friend WithEvents ButtonCopyLinks As System.Windows.Forms.Button
    Friend WithEvents TextBoxResults As System.Windows.Forms.TextBox
End Class
