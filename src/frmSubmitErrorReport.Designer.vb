<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSubmitErrorReport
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
        Me.lvwErrors = New System.Windows.Forms.ListView()
        Me.colMessage = New System.Windows.Forms.ColumnHeader()
        Me.colDate = New System.Windows.Forms.ColumnHeader()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.txtComments = New System.Windows.Forms.TextBox()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.btnDontSend = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvwErrors
        '
        Me.lvwErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colMessage, Me.colDate})
        Me.lvwErrors.FullRowSelect = True
        Me.lvwErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwErrors.Location = New System.Drawing.Point(12, 12)
        Me.lvwErrors.Name = "lvwErrors"
        Me.lvwErrors.Size = New System.Drawing.Size(400, 150)
        Me.lvwErrors.TabIndex = 0
        Me.lvwErrors.View = System.Windows.Forms.View.Details
        '
        'colMessage
        '
        Me.colMessage.Width = 260
        '
        'colDate
        '
        Me.colDate.Width = 130
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(12, 168)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(400, 20)
        Me.txtEmail.TabIndex = 1
        '
        'txtComments
        '
        Me.txtComments.Location = New System.Drawing.Point(12, 194)
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(400, 80)
        Me.txtComments.TabIndex = 2
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(256, 284)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(75, 23)
        Me.btnSend.TabIndex = 3
        '
        'btnDontSend
        '
        Me.btnDontSend.Location = New System.Drawing.Point(337, 284)
        Me.btnDontSend.Name = "btnDontSend"
        Me.btnDontSend.Size = New System.Drawing.Size(75, 23)
        Me.btnDontSend.TabIndex = 4
        '
        'frmSubmitErrorReport
        '
        Me.AcceptButton = Me.btnSend
        Me.CancelButton = Me.btnDontSend
        Me.ClientSize = New System.Drawing.Size(424, 319)
        Me.Controls.Add(Me.lvwErrors)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.txtComments)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.btnDontSend)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSubmitErrorReport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lvwErrors As System.Windows.Forms.ListView
    Friend WithEvents colMessage As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents btnDontSend As System.Windows.Forms.Button
End Class
