<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cl_CierreLateral
	Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            If m_BrochaFondoNormal IsNot Nothing Then m_BrochaFondoNormal.Dispose()
            If m_BrochaFondoOver IsNot Nothing Then m_BrochaFondoOver.Dispose()
            If m_BrochaNormal IsNot Nothing Then m_BrochaNormal.Dispose()
            If m_BrochaOver IsNot Nothing Then m_BrochaOver.Dispose()
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.picFLE = New System.Windows.Forms.PictureBox()
        Me.ttpGEN = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picFLE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picFLE
        '
        Me.picFLE.BackColor = System.Drawing.SystemColors.Window
        Me.picFLE.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picFLE.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picFLE.Location = New System.Drawing.Point(0, 0)
        Me.picFLE.Name = "picFLE"
        Me.picFLE.Size = New System.Drawing.Size(8, 50)
        Me.picFLE.TabIndex = 0
        Me.picFLE.TabStop = False
        Me.ttpGEN.SetToolTip(Me.picFLE, "Cerrar")
        '
        'cl_CierreLateral
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(8, 50)
        Me.Controls.Add(Me.picFLE)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "cl_CierreLateral"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        CType(Me.picFLE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents picFLE As System.Windows.Forms.PictureBox
    Friend WithEvents ttpGEN As System.Windows.Forms.ToolTip
End Class
