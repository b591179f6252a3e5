<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CategoryForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CategoryRadGridView = New Telerik.WinControls.UI.RadGridView()
        Me.CategoryBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.SaveChangesButton = New System.Windows.Forms.Button()
        CType(Me.CategoryRadGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CategoryBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CategoryRadGridView
        '
        Me.CategoryRadGridView.Location = New System.Drawing.Point(12, 51)
        Me.CategoryRadGridView.Name = "CategoryRadGridView"
        Me.CategoryRadGridView.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.CategoryRadGridView.RootElement.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.CategoryRadGridView.Size = New System.Drawing.Size(546, 238)
        Me.CategoryRadGridView.TabIndex = 0
        '
        'SaveChangesButton
        '
        Me.SaveChangesButton.Location = New System.Drawing.Point(459, 311)
        Me.SaveChangesButton.Name = "SaveChangesButton"
        Me.SaveChangesButton.Size = New System.Drawing.Size(99, 23)
        Me.SaveChangesButton.TabIndex = 1
        Me.SaveChangesButton.Text = "Save Changes"
        Me.SaveChangesButton.UseVisualStyleBackColor = True
        '
        'CategoryForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 346)
        Me.Controls.Add(Me.SaveChangesButton)
        Me.Controls.Add(Me.CategoryRadGridView)
        Me.Name = "CategoryForm"
        Me.Text = "Form1"
        CType(Me.CategoryRadGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CategoryBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private CategoryRadGridView As Telerik.WinControls.UI.RadGridView
    Private CategoryBindingSource As System.Windows.Forms.BindingSource
    Private SaveChangesButton As System.Windows.Forms.Button

End Class
