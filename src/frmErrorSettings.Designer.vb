<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmErrorSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rdoSend = New System.Windows.Forms.RadioButton()
        Me.rdoAsk = New System.Windows.Forms.RadioButton()
        Me.rdoNoSend = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rdoSend
        '
        Me.rdoSend.Location = New System.Drawing.Point(12, 12)
        Me.rdoSend.Name = "rdoSend"
        Me.rdoSend.Size = New System.Drawing.Size(300, 24)
        Me.rdoSend.TabIndex = 0
        '
        'rdoAsk
        '
        Me.rdoAsk.Location = New System.Drawing.Point(12, 42)
        Me.rdoAsk.Name = "rdoAsk"
        Me.rdoAsk.Size = New System.Drawing.Size(300, 24)
        Me.rdoAsk.TabIndex = 1
        '
        'rdoNoSend
        '
        Me.rdoNoSend.Location = New System.Drawing.Point(12, 72)
        Me.rdoNoSend.Name = "rdoNoSend"
        Me.rdoNoSend.Size = New System.Drawing.Size(300, 24)
        Me.rdoNoSend.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(156, 108)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(237, 108)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        '
        'frmErrorSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(324, 143)
        Me.Controls.Add(Me.rdoSend)
        Me.Controls.Add(Me.rdoAsk)
        Me.Controls.Add(Me.rdoNoSend)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmErrorSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rdoSend As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAsk As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNoSend As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
