''' <summary>
''' Shows the result of a check and asks what to do with the report: save it under an automatic
''' name (OK), save it under a chosen name (Yes) or not at all (Cancel).
''' </summary>
Public Class FormReport
    Inherits System.Windows.Forms.Form

    Friend WithEvents LabelResult As System.Windows.Forms.Label
    ''' <summary>
    ''' Its DialogResult OK closes the dialog, and as AcceptButton it also answers Enter;
    ''' ButtonSaveAs gives Yes, and ButtonCancel or Escape gives Cancel.
    ''' </summary>
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonSaveAs As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.LabelResult = New System.Windows.Forms.Label
        Me.ButtonSave = New System.Windows.Forms.Button
        Me.ButtonSaveAs = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabelResult
        '
        Me.LabelResult.Location = New System.Drawing.Point(14, 15)
        Me.LabelResult.Name = "LabelResult"
        Me.LabelResult.Size = New System.Drawing.Size(400, 50)
        '
        'ButtonSave
        '
        Me.ButtonSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonSave.Location = New System.Drawing.Point(14, 76)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(134, 28)
        Me.ButtonSave.Text = "&Spara och visa rapport"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonSaveAs
        '
        Me.ButtonSaveAs.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.ButtonSaveAs.Location = New System.Drawing.Point(152, 76)
        Me.ButtonSaveAs.Name = "ButtonSaveAs"
        Me.ButtonSaveAs.Size = New System.Drawing.Size(134, 28)
        Me.ButtonSaveAs.Text = "Spara rapport &som..."
        Me.ButtonSaveAs.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(348, 76)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(66, 28)
        Me.ButtonCancel.Text = "&Avbryt"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'FormReport
        '
        Me.AcceptButton = Me.ButtonSave
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(428, 116)
        Me.Controls.Add(Me.LabelResult)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonSaveAs)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormReport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Kontrollen är klar"
        Me.ResumeLayout(False)
    End Sub

End Class
