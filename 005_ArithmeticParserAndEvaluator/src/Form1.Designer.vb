<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblLang = New System.Windows.Forms.Label()
        Me.CBoxLang = New System.Windows.Forms.ComboBox()
        Me.LblCnstsVarsFns = New System.Windows.Forms.Label()
        Me.LblDefinition = New System.Windows.Forms.Label()
        Me.TbDefinition = New System.Windows.Forms.TextBox()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.BtnRemove = New System.Windows.Forms.Button()
        Me.DgvExpressions = New System.Windows.Forms.DataGridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.DgvDefinitions = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnCalculate = New System.Windows.Forms.Button()
        Me.TbExpression = New System.Windows.Forms.TextBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CBoxAreas = New System.Windows.Forms.ComboBox()
        CType(Me.DgvExpressions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DgvDefinitions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LblLang
        '
        Me.LblLang.AutoSize = True
        Me.LblLang.Location = New System.Drawing.Point(579, 14)
        Me.LblLang.Name = "LblLang"
        Me.LblLang.Size = New System.Drawing.Size(68, 17)
        Me.LblLang.TabIndex = 0
        Me.LblLang.Text = "Language:"
        Me.LblLang.Visible = False
        '
        'CBoxLang
        '
        Me.CBoxLang.FormattingEnabled = True
        Me.CBoxLang.Location = New System.Drawing.Point(667, 11)
        Me.CBoxLang.Name = "CBoxLang"
        Me.CBoxLang.Size = New System.Drawing.Size(101, 25)
        Me.CBoxLang.TabIndex = 1
        Me.CBoxLang.Visible = False
        '
        'LblCnstsVarsFns
        '
        Me.LblCnstsVarsFns.AutoSize = True
        Me.LblCnstsVarsFns.Location = New System.Drawing.Point(22, 14)
        Me.LblCnstsVarsFns.Name = "LblCnstsVarsFns"
        Me.LblCnstsVarsFns.Size = New System.Drawing.Size(276, 17)
        Me.LblCnstsVarsFns.TabIndex = 2
        Me.LblCnstsVarsFns.Text = "Constants, Variables and Functions definitions:"
        '
        'LblDefinition
        '
        Me.LblDefinition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblDefinition.AutoSize = True
        Me.LblDefinition.Location = New System.Drawing.Point(6, 137)
        Me.LblDefinition.Name = "LblDefinition"
        Me.LblDefinition.Size = New System.Drawing.Size(65, 34)
        Me.LblDefinition.TabIndex = 4
        Me.LblDefinition.Text = "New" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "definition:"
        '
        'TbDefinition
        '
        Me.TbDefinition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TbDefinition.Location = New System.Drawing.Point(84, 137)
        Me.TbDefinition.Multiline = True
        Me.TbDefinition.Name = "TbDefinition"
        Me.TbDefinition.Size = New System.Drawing.Size(371, 34)
        Me.TbDefinition.TabIndex = 5
        '
        'BtnAdd
        '
        Me.BtnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnAdd.Location = New System.Drawing.Point(465, 138)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(75, 33)
        Me.BtnAdd.TabIndex = 6
        Me.BtnAdd.Text = "Add"
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'BtnSave
        '
        Me.BtnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnSave.Location = New System.Drawing.Point(560, 138)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(75, 33)
        Me.BtnSave.TabIndex = 7
        Me.BtnSave.Text = "Save"
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'BtnRemove
        '
        Me.BtnRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnRemove.Location = New System.Drawing.Point(655, 138)
        Me.BtnRemove.Name = "BtnRemove"
        Me.BtnRemove.Size = New System.Drawing.Size(75, 33)
        Me.BtnRemove.TabIndex = 8
        Me.BtnRemove.Text = "Remove"
        Me.BtnRemove.UseVisualStyleBackColor = True
        '
        'DgvExpressions
        '
        Me.DgvExpressions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvExpressions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvExpressions.Location = New System.Drawing.Point(3, 51)
        Me.DgvExpressions.Name = "DgvExpressions"
        Me.DgvExpressions.Size = New System.Drawing.Size(750, 195)
        Me.DgvExpressions.TabIndex = 9
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 42)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.DgvDefinitions)
        Me.SplitContainer1.Panel1.Controls.Add(Me.BtnRemove)
        Me.SplitContainer1.Panel1.Controls.Add(Me.LblDefinition)
        Me.SplitContainer1.Panel1.Controls.Add(Me.BtnAdd)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TbDefinition)
        Me.SplitContainer1.Panel1.Controls.Add(Me.BtnSave)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DgvExpressions)
        Me.SplitContainer1.Panel2.Controls.Add(Me.BtnCalculate)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TbExpression)
        Me.SplitContainer1.Size = New System.Drawing.Size(756, 439)
        Me.SplitContainer1.SplitterDistance = 174
        Me.SplitContainer1.SplitterWidth = 10
        Me.SplitContainer1.TabIndex = 10
        '
        'DgvDefinitions
        '
        Me.DgvDefinitions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DgvDefinitions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvDefinitions.Location = New System.Drawing.Point(2, 3)
        Me.DgvDefinitions.Name = "DgvDefinitions"
        Me.DgvDefinitions.Size = New System.Drawing.Size(750, 128)
        Me.DgvDefinitions.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 34)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Expression" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "to Calculate:"
        '
        'BtnCalculate
        '
        Me.BtnCalculate.Location = New System.Drawing.Point(465, 8)
        Me.BtnCalculate.Name = "BtnCalculate"
        Me.BtnCalculate.Size = New System.Drawing.Size(75, 33)
        Me.BtnCalculate.TabIndex = 11
        Me.BtnCalculate.Text = "Calculate"
        Me.BtnCalculate.UseVisualStyleBackColor = True
        '
        'TbExpression
        '
        Me.TbExpression.Location = New System.Drawing.Point(84, 7)
        Me.TbExpression.Multiline = True
        Me.TbExpression.Name = "TbExpression"
        Me.TbExpression.Size = New System.Drawing.Size(371, 34)
        Me.TbExpression.TabIndex = 10
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 488)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(779, 22)
        Me.StatusStrip1.TabIndex = 11
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(120, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(343, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 17)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Area:"
        '
        'CBoxAreas
        '
        Me.CBoxAreas.FormattingEnabled = True
        Me.CBoxAreas.Location = New System.Drawing.Point(387, 11)
        Me.CBoxAreas.Name = "CBoxAreas"
        Me.CBoxAreas.Size = New System.Drawing.Size(139, 25)
        Me.CBoxAreas.TabIndex = 13
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(779, 510)
        Me.Controls.Add(Me.CBoxAreas)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.LblCnstsVarsFns)
        Me.Controls.Add(Me.CBoxLang)
        Me.Controls.Add(Me.LblLang)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Form1"
        Me.Text = "Artihmetic Calculator. "
        CType(Me.DgvExpressions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DgvDefinitions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblLang As Label
    Friend WithEvents CBoxLang As ComboBox
    Friend WithEvents LblCnstsVarsFns As Label
    Friend WithEvents TbDefinitions As TextBox
    Friend WithEvents LblDefinition As Label
    Friend WithEvents TbDefinition As TextBox
    Friend WithEvents BtnAdd As Button
    Friend WithEvents BtnSave As Button
    Friend WithEvents BtnRemove As Button
    Friend WithEvents DgvExpressions As DataGridView
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents Label1 As Label
    Friend WithEvents BtnCalculate As Button
    Friend WithEvents TbExpression As TextBox
    Friend WithEvents DgvDefinitions As DataGridView
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents Label2 As Label
    Friend WithEvents CBoxAreas As ComboBox
End Class
