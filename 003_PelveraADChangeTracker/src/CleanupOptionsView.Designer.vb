<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CleanupOptionsView
    Inherits Pelvera.Windows.Application.UI.FormView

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CleanupOptionsView))
        Me.lblCleanupAll = New System.Windows.Forms.Label
        Me.lblOnlyUninstall = New System.Windows.Forms.Label
        Me.optOnlyUninstall = New System.Windows.Forms.RadioButton
        Me.optCleanupAll = New System.Windows.Forms.RadioButton
        Me.chkDeleteSQLDB = New System.Windows.Forms.CheckBox
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCleanupAll
        '
        Me.lblCleanupAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblCleanupAll.Location = New System.Drawing.Point(60, 107)
        Me.lblCleanupAll.Name = "lblCleanupAll"
        Me.lblCleanupAll.Size = New System.Drawing.Size(510, 47)
        Me.lblCleanupAll.TabIndex = 1
        Me.lblCleanupAll.Text = resources.GetString("lblCleanupAll.Text")
        '
        'lblOnlyUninstall
        '
        Me.lblOnlyUninstall.AutoSize = True
        Me.lblOnlyUninstall.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblOnlyUninstall.Location = New System.Drawing.Point(63, 55)
        Me.lblOnlyUninstall.Name = "lblOnlyUninstall"
        Me.lblOnlyUninstall.Size = New System.Drawing.Size(435, 13)
        Me.lblOnlyUninstall.TabIndex = 7
        Me.lblOnlyUninstall.Text = "Removes all application files and uninstall ADChangeTracker application from the" & _
            " machine."
        '
        'optOnlyUninstall
        '
        Me.optOnlyUninstall.AutoSize = True
        Me.optOnlyUninstall.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optOnlyUninstall.Location = New System.Drawing.Point(26, 35)
        Me.optOnlyUninstall.Name = "optOnlyUninstall"
        Me.optOnlyUninstall.Size = New System.Drawing.Size(244, 17)
        Me.optOnlyUninstall.TabIndex = 8
        Me.optOnlyUninstall.TabStop = True
        Me.optOnlyUninstall.Text = "Uninstall ADChangeTracker application"
        Me.optOnlyUninstall.UseVisualStyleBackColor = True
        '
        'optCleanupAll
        '
        Me.optCleanupAll.AutoSize = True
        Me.optCleanupAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optCleanupAll.Location = New System.Drawing.Point(26, 87)
        Me.optCleanupAll.Name = "optCleanupAll"
        Me.optCleanupAll.Size = New System.Drawing.Size(429, 17)
        Me.optCleanupAll.TabIndex = 9
        Me.optCleanupAll.TabStop = True
        Me.optCleanupAll.Text = "Uninstall ADChangeTracker application and cleanup application settings"
        Me.optCleanupAll.UseVisualStyleBackColor = True
        '
        'chkDeleteSQLDB
        '
        Me.chkDeleteSQLDB.AutoSize = True
        Me.chkDeleteSQLDB.Location = New System.Drawing.Point(66, 157)
        Me.chkDeleteSQLDB.Name = "chkDeleteSQLDB"
        Me.chkDeleteSQLDB.Size = New System.Drawing.Size(179, 17)
        Me.chkDeleteSQLDB.TabIndex = 10
        Me.chkDeleteSQLDB.Text = "Delete Change History database"
        Me.chkDeleteSQLDB.UseVisualStyleBackColor = True
        '
        'CleanupOptionsView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkDeleteSQLDB)
        Me.Controls.Add(Me.optCleanupAll)
        Me.Controls.Add(Me.optOnlyUninstall)
        Me.Controls.Add(Me.lblOnlyUninstall)
        Me.Controls.Add(Me.lblCleanupAll)
        Me.Description = "Cleaning up the information based on your selection"
        Me.Name = "CleanupOptionsView"
        Me.Size = New System.Drawing.Size(582, 247)
        Me.Title = "Cleanup Options"
        CType(Me.FormViewError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCleanupAll As System.Windows.Forms.Label
    Friend WithEvents lblOnlyUninstall As System.Windows.Forms.Label
    Friend WithEvents optOnlyUninstall As System.Windows.Forms.RadioButton
    Friend WithEvents optCleanupAll As System.Windows.Forms.RadioButton
    Friend WithEvents chkDeleteSQLDB As System.Windows.Forms.CheckBox
End Class
