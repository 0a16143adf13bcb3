Partial Class Form1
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
