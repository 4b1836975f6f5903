Namespace GUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EH_GraphEditor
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.tblControls = New System.Windows.Forms.TableLayoutPanel
        Me.lblY1 = New System.Windows.Forms.Label
        Me.lblX1 = New System.Windows.Forms.Label
        Me.lblY0 = New System.Windows.Forms.Label
        Me.propGraph = New System.Windows.Forms.PropertyGrid
        Me.lblX0 = New System.Windows.Forms.Label
        Me.splContent = New System.Windows.Forms.SplitContainer
        Me.numY1 = New Grasshopper.GUI.EH_NumericTextBox
        Me.numY0 = New Grasshopper.GUI.EH_NumericTextBox
        Me.numX1 = New Grasshopper.GUI.EH_NumericTextBox
        Me.numX0 = New Grasshopper.GUI.EH_NumericTextBox
        Me.pnlGraph = New Grasshopper.GUI.EH_DoubleBufferedPanel
        Me.Panel1.SuspendLayout()
        Me.tblControls.SuspendLayout()
        Me.splContent.Panel1.SuspendLayout()
        Me.splContent.Panel2.SuspendLayout()
        Me.splContent.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(5, 356)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.Panel1.Size = New System.Drawing.Size(582, 32)
        Me.Panel1.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOK.Location = New System.Drawing.Point(432, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnCancel.Location = New System.Drawing.Point(507, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'tblControls
        '
        Me.tblControls.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Inset
        Me.tblControls.ColumnCount = 2
        Me.tblControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.tblControls.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblControls.Controls.Add(Me.numY1, 1, 3)
        Me.tblControls.Controls.Add(Me.numY0, 1, 2)
        Me.tblControls.Controls.Add(Me.numX1, 1, 1)
        Me.tblControls.Controls.Add(Me.lblY1, 0, 3)
        Me.tblControls.Controls.Add(Me.lblX1, 0, 2)
        Me.tblControls.Controls.Add(Me.lblY0, 0, 1)
        Me.tblControls.Controls.Add(Me.propGraph, 0, 4)
        Me.tblControls.Controls.Add(Me.lblX0, 0, 0)
        Me.tblControls.Controls.Add(Me.numX0, 1, 0)
        Me.tblControls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblControls.Location = New System.Drawing.Point(0, 0)
        Me.tblControls.Margin = New System.Windows.Forms.Padding(0)
        Me.tblControls.Name = "tblControls"
        Me.tblControls.RowCount = 5
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 18.0!))
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblControls.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblControls.Size = New System.Drawing.Size(200, 351)
        Me.tblControls.TabIndex = 2
        '
        'lblY1
        '
        Me.lblY1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblY1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblY1.Location = New System.Drawing.Point(2, 62)
        Me.lblY1.Margin = New System.Windows.Forms.Padding(0)
        Me.lblY1.Name = "lblY1"
        Me.lblY1.Size = New System.Drawing.Size(35, 18)
        Me.lblY1.TabIndex = 7
        Me.lblY1.Text = "Y¹"
        Me.lblY1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblX1
        '
        Me.lblX1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblX1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblX1.Location = New System.Drawing.Point(2, 42)
        Me.lblX1.Margin = New System.Windows.Forms.Padding(0)
        Me.lblX1.Name = "lblX1"
        Me.lblX1.Size = New System.Drawing.Size(35, 18)
        Me.lblX1.TabIndex = 5
        Me.lblX1.Text = "Yº"
        Me.lblX1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblY0
        '
        Me.lblY0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblY0.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblY0.Location = New System.Drawing.Point(2, 22)
        Me.lblY0.Margin = New System.Windows.Forms.Padding(0)
        Me.lblY0.Name = "lblY0"
        Me.lblY0.Size = New System.Drawing.Size(35, 18)
        Me.lblY0.TabIndex = 3
        Me.lblY0.Text = "X¹"
        Me.lblY0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'propGraph
        '
        Me.tblControls.SetColumnSpan(Me.propGraph, 2)
        Me.propGraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGraph.Location = New System.Drawing.Point(2, 82)
        Me.propGraph.Margin = New System.Windows.Forms.Padding(0)
        Me.propGraph.Name = "propGraph"
        Me.propGraph.Size = New System.Drawing.Size(196, 267)
        Me.propGraph.TabIndex = 0
        Me.propGraph.ToolbarVisible = False
        '
        'lblX0
        '
        Me.lblX0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblX0.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblX0.Location = New System.Drawing.Point(2, 2)
        Me.lblX0.Margin = New System.Windows.Forms.Padding(0)
        Me.lblX0.Name = "lblX0"
        Me.lblX0.Size = New System.Drawing.Size(35, 18)
        Me.lblX0.TabIndex = 1
        Me.lblX0.Text = "Xº"
        Me.lblX0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'splContent
        '
        Me.splContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splContent.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splContent.Location = New System.Drawing.Point(5, 5)
        Me.splContent.Name = "splContent"
        '
        'splContent.Panel1
        '
        Me.splContent.Panel1.Controls.Add(Me.tblControls)
        Me.splContent.Panel1MinSize = 100
        '
        'splContent.Panel2
        '
        Me.splContent.Panel2.Controls.Add(Me.pnlGraph)
        Me.splContent.Panel2MinSize = 100
        Me.splContent.Size = New System.Drawing.Size(582, 351)
        Me.splContent.SplitterDistance = 200
        Me.splContent.SplitterWidth = 5
        Me.splContent.TabIndex = 3
        '
        'numY1
        '
        Me.numY1.BackColor = System.Drawing.SystemColors.Window
        Me.numY1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.numY1.Decimals = 3
        Me.numY1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numY1.Location = New System.Drawing.Point(39, 62)
        Me.numY1.LowerLimit = -1000000.0R
        Me.numY1.Margin = New System.Windows.Forms.Padding(0)
        Me.numY1.Name = "numY1"
        Me.numY1.Prefix = ""
        Me.numY1.ScrollDamping = 5
        Me.numY1.ScrollIncrement = 0.1
        Me.numY1.ScrollMethod = Grasshopper.GUI.EH_NumericTextBox.EH_Scroll_Method.linear
        Me.numY1.ScrollMouseRelation = Grasshopper.GUI.EH_NumericTextBox.EH_ScrollMouseRelation.None
        Me.numY1.ScrollWidth = 16
        Me.numY1.Size = New System.Drawing.Size(159, 18)
        Me.numY1.Suffix = ""
        Me.numY1.TabIndex = 10
        Me.numY1.UpperLimit = 1000000.0R
        Me.numY1.Value = 0
        '
        'numY0
        '
        Me.numY0.BackColor = System.Drawing.SystemColors.Window
        Me.numY0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.numY0.Decimals = 3
        Me.numY0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numY0.Location = New System.Drawing.Point(39, 42)
        Me.numY0.LowerLimit = -1000000.0R
        Me.numY0.Margin = New System.Windows.Forms.Padding(0)
        Me.numY0.Name = "numY0"
        Me.numY0.Prefix = ""
        Me.numY0.ScrollDamping = 5
        Me.numY0.ScrollIncrement = 0.1
        Me.numY0.ScrollMethod = Grasshopper.GUI.EH_NumericTextBox.EH_Scroll_Method.linear
        Me.numY0.ScrollMouseRelation = Grasshopper.GUI.EH_NumericTextBox.EH_ScrollMouseRelation.None
        Me.numY0.ScrollWidth = 16
        Me.numY0.Size = New System.Drawing.Size(159, 18)
        Me.numY0.Suffix = ""
        Me.numY0.TabIndex = 9
        Me.numY0.UpperLimit = 1000000.0R
        Me.numY0.Value = 0
        '
        'numX1
        '
        Me.numX1.BackColor = System.Drawing.SystemColors.Window
        Me.numX1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.numX1.Decimals = 3
        Me.numX1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numX1.Location = New System.Drawing.Point(39, 22)
        Me.numX1.LowerLimit = -1000000.0R
        Me.numX1.Margin = New System.Windows.Forms.Padding(0)
        Me.numX1.Name = "numX1"
        Me.numX1.Prefix = ""
        Me.numX1.ScrollDamping = 5
        Me.numX1.ScrollIncrement = 0.1
        Me.numX1.ScrollMethod = Grasshopper.GUI.EH_NumericTextBox.EH_Scroll_Method.linear
        Me.numX1.ScrollMouseRelation = Grasshopper.GUI.EH_NumericTextBox.EH_ScrollMouseRelation.None
        Me.numX1.ScrollWidth = 16
        Me.numX1.Size = New System.Drawing.Size(159, 18)
        Me.numX1.Suffix = ""
        Me.numX1.TabIndex = 8
        Me.numX1.UpperLimit = 1000000.0R
        Me.numX1.Value = 0
        '
        'numX0
        '
        Me.numX0.BackColor = System.Drawing.SystemColors.Window
        Me.numX0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.numX0.Decimals = 3
        Me.numX0.Dock = System.Windows.Forms.DockStyle.Fill
        Me.numX0.Location = New System.Drawing.Point(39, 2)
        Me.numX0.LowerLimit = -1000000.0R
        Me.numX0.Margin = New System.Windows.Forms.Padding(0)
        Me.numX0.Name = "numX0"
        Me.numX0.Prefix = ""
        Me.numX0.ScrollDamping = 5
        Me.numX0.ScrollIncrement = 0.1
        Me.numX0.ScrollMethod = Grasshopper.GUI.EH_NumericTextBox.EH_Scroll_Method.linear
        Me.numX0.ScrollMouseRelation = Grasshopper.GUI.EH_NumericTextBox.EH_ScrollMouseRelation.None
        Me.numX0.ScrollWidth = 16
        Me.numX0.Size = New System.Drawing.Size(159, 18)
        Me.numX0.Suffix = ""
        Me.numX0.TabIndex = 2
        Me.numX0.UpperLimit = 1000000.0R
        Me.numX0.Value = 0
        '
        'pnlGraph
        '
        Me.pnlGraph.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlGraph.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlGraph.Location = New System.Drawing.Point(0, 0)
        Me.pnlGraph.Name = "pnlGraph"
        Me.pnlGraph.Size = New System.Drawing.Size(377, 351)
        Me.pnlGraph.TabIndex = 1
        '
        'EH_GraphEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 393)
        Me.Controls.Add(Me.splContent)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(450, 300)
        Me.Name = "EH_GraphEditor"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Graph Editor"
        Me.Panel1.ResumeLayout(False)
        Me.tblControls.ResumeLayout(False)
        Me.splContent.Panel1.ResumeLayout(False)
        Me.splContent.Panel2.ResumeLayout(False)
        Me.splContent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlGraph As EH_DoubleBufferedPanel
    Friend WithEvents tblControls As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents splContent As System.Windows.Forms.SplitContainer
    Friend WithEvents propGraph As System.Windows.Forms.PropertyGrid
    Friend WithEvents lblX0 As System.Windows.Forms.Label
    Friend WithEvents numX0 As EH_NumericTextBox
    Friend WithEvents lblY1 As System.Windows.Forms.Label
    Friend WithEvents lblX1 As System.Windows.Forms.Label
    Friend WithEvents lblY0 As System.Windows.Forms.Label
    Friend WithEvents numY1 As EH_NumericTextBox
    Friend WithEvents numY0 As EH_NumericTextBox
    Friend WithEvents numX1 As EH_NumericTextBox
End Class
End Namespace
