<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ctlDebugOfficeAddin = New System.Windows.Forms.RadioButton()
        Me.ctlUnregister = New System.Windows.Forms.RadioButton()
        Me.ctlRegister = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.DLLTextBox = New System.Windows.Forms.TextBox()
        Me.ctlDLL = New System.Windows.Forms.RadioButton()
        Me.ctlMolecularWeightCalculator = New System.Windows.Forms.RadioButton()
        Me.ctlNumberToText = New System.Windows.Forms.RadioButton()
        Me.ctlOfficeProgramingHelper = New System.Windows.Forms.RadioButton()
        Me.ctlDefaultLibrariesList = New System.Windows.Forms.RadioButton()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.InputPage = New System.Windows.Forms.TabPage()
        Me.OutputPage = New System.Windows.Forms.TabPage()
        Me.OutputTextBox = New System.Windows.Forms.TextBox()
        Me.OptionPage = New System.Windows.Forms.TabPage()
        Me.ctlRegistrationEntriesOnly = New System.Windows.Forms.RadioButton()
        Me.ctlRestartAsAdmin = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.InputPage.SuspendLayout()
        Me.OutputPage.SuspendLayout()
        Me.OptionPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlDebugOfficeAddin
        '
        Me.ctlDebugOfficeAddin.AutoSize = True
        Me.ctlDebugOfficeAddin.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlDebugOfficeAddin.Location = New System.Drawing.Point(3, 47)
        Me.ctlDebugOfficeAddin.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlDebugOfficeAddin.Name = "ctlDebugOfficeAddin"
        Me.ctlDebugOfficeAddin.Size = New System.Drawing.Size(464, 22)
        Me.ctlDebugOfficeAddin.TabIndex = 0
        Me.ctlDebugOfficeAddin.Text = "&Debug Office Addin"
        Me.ctlDebugOfficeAddin.UseVisualStyleBackColor = True
        Me.ctlDebugOfficeAddin.Visible = False
        '
        'ctlUnregister
        '
        Me.ctlUnregister.AutoSize = True
        Me.ctlUnregister.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlUnregister.Location = New System.Drawing.Point(3, 25)
        Me.ctlUnregister.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlUnregister.Name = "ctlUnregister"
        Me.ctlUnregister.Size = New System.Drawing.Size(464, 22)
        Me.ctlUnregister.TabIndex = 1
        Me.ctlUnregister.Text = "&Unregister an application library to be used in Office or COM"
        Me.ctlUnregister.UseVisualStyleBackColor = True
        '
        'ctlRegister
        '
        Me.ctlRegister.AutoSize = True
        Me.ctlRegister.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlRegister.Location = New System.Drawing.Point(3, 3)
        Me.ctlRegister.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlRegister.Name = "ctlRegister"
        Me.ctlRegister.Size = New System.Drawing.Size(464, 22)
        Me.ctlRegister.TabIndex = 2
        Me.ctlRegister.Text = "&Register an application library to be used in Office or COM"
        Me.ctlRegister.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.DLLTextBox)
        Me.GroupBox1.Controls.Add(Me.ctlDLL)
        Me.GroupBox1.Controls.Add(Me.ctlMolecularWeightCalculator)
        Me.GroupBox1.Controls.Add(Me.ctlNumberToText)
        Me.GroupBox1.Controls.Add(Me.ctlOfficeProgramingHelper)
        Me.GroupBox1.Controls.Add(Me.ctlDefaultLibrariesList)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Location = New System.Drawing.Point(3, 69)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(15, 0, 3, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(464, 156)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Visible = False
        '
        'DLLTextBox
        '
        Me.DLLTextBox.BackColor = System.Drawing.Color.LightYellow
        Me.DLLTextBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.DLLTextBox.Location = New System.Drawing.Point(15, 128)
        Me.DLLTextBox.Name = "DLLTextBox"
        Me.DLLTextBox.ReadOnly = True
        Me.DLLTextBox.Size = New System.Drawing.Size(446, 25)
        Me.DLLTextBox.TabIndex = 8
        Me.DLLTextBox.TabStop = False
        '
        'ctlDLL
        '
        Me.ctlDLL.AutoSize = True
        Me.ctlDLL.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlDLL.Location = New System.Drawing.Point(15, 106)
        Me.ctlDLL.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlDLL.Name = "ctlDLL"
        Me.ctlDLL.Size = New System.Drawing.Size(446, 22)
        Me.ctlDLL.TabIndex = 7
        Me.ctlDLL.Text = "Selected a &Library from your computer"
        Me.ctlDLL.UseVisualStyleBackColor = True
        '
        'ctlMolecularWeightCalculator
        '
        Me.ctlMolecularWeightCalculator.AutoSize = True
        Me.ctlMolecularWeightCalculator.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlMolecularWeightCalculator.Location = New System.Drawing.Point(15, 84)
        Me.ctlMolecularWeightCalculator.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlMolecularWeightCalculator.Name = "ctlMolecularWeightCalculator"
        Me.ctlMolecularWeightCalculator.Size = New System.Drawing.Size(446, 22)
        Me.ctlMolecularWeightCalculator.TabIndex = 6
        Me.ctlMolecularWeightCalculator.Text = "&Molecular weight calculator"
        Me.ctlMolecularWeightCalculator.UseVisualStyleBackColor = True
        '
        'ctlNumberToText
        '
        Me.ctlNumberToText.AutoSize = True
        Me.ctlNumberToText.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlNumberToText.Location = New System.Drawing.Point(15, 62)
        Me.ctlNumberToText.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlNumberToText.Name = "ctlNumberToText"
        Me.ctlNumberToText.Size = New System.Drawing.Size(446, 22)
        Me.ctlNumberToText.TabIndex = 3
        Me.ctlNumberToText.Text = "&Number to Text(Words)"
        Me.ctlNumberToText.UseVisualStyleBackColor = True
        '
        'ctlOfficeProgramingHelper
        '
        Me.ctlOfficeProgramingHelper.AutoSize = True
        Me.ctlOfficeProgramingHelper.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlOfficeProgramingHelper.Location = New System.Drawing.Point(15, 40)
        Me.ctlOfficeProgramingHelper.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlOfficeProgramingHelper.Name = "ctlOfficeProgramingHelper"
        Me.ctlOfficeProgramingHelper.Size = New System.Drawing.Size(446, 22)
        Me.ctlOfficeProgramingHelper.TabIndex = 4
        Me.ctlOfficeProgramingHelper.Text = "&Office Programing Helper"
        Me.ctlOfficeProgramingHelper.UseVisualStyleBackColor = True
        '
        'ctlDefaultLibrariesList
        '
        Me.ctlDefaultLibrariesList.AutoSize = True
        Me.ctlDefaultLibrariesList.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlDefaultLibrariesList.Location = New System.Drawing.Point(15, 18)
        Me.ctlDefaultLibrariesList.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlDefaultLibrariesList.Name = "ctlDefaultLibrariesList"
        Me.ctlDefaultLibrariesList.Size = New System.Drawing.Size(446, 22)
        Me.ctlDefaultLibrariesList.TabIndex = 9
        Me.ctlDefaultLibrariesList.Text = "Defaul&t Libraries List"
        Me.ctlDefaultLibrariesList.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "*.DLL|*.DLL"
        Me.OpenFileDialog1.ShowReadOnly = True
        '
        'cmdOK
        '
        Me.cmdOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdOK.Enabled = False
        Me.cmdOK.Location = New System.Drawing.Point(95, 3)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(94, 30)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.TabStop = False
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 5
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Controls.Add(Me.cmdOK, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCancel, 3, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(5, 314)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(478, 56)
        Me.TableLayoutPanel1.TabIndex = 7
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdCancel.Location = New System.Drawing.Point(287, 3)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(94, 30)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.TabStop = False
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.InputPage)
        Me.TabControl1.Controls.Add(Me.OutputPage)
        Me.TabControl1.Controls.Add(Me.OptionPage)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(5, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(478, 281)
        Me.TabControl1.TabIndex = 8
        Me.TabControl1.TabStop = False
        '
        'InputPage
        '
        Me.InputPage.Controls.Add(Me.GroupBox1)
        Me.InputPage.Controls.Add(Me.ctlDebugOfficeAddin)
        Me.InputPage.Controls.Add(Me.ctlUnregister)
        Me.InputPage.Controls.Add(Me.ctlRegister)
        Me.InputPage.Location = New System.Drawing.Point(4, 30)
        Me.InputPage.Name = "InputPage"
        Me.InputPage.Padding = New System.Windows.Forms.Padding(3)
        Me.InputPage.Size = New System.Drawing.Size(470, 247)
        Me.InputPage.TabIndex = 0
        Me.InputPage.Text = "Input"
        Me.InputPage.UseVisualStyleBackColor = True
        '
        'OutputPage
        '
        Me.OutputPage.Controls.Add(Me.OutputTextBox)
        Me.OutputPage.Location = New System.Drawing.Point(4, 30)
        Me.OutputPage.Name = "OutputPage"
        Me.OutputPage.Padding = New System.Windows.Forms.Padding(3)
        Me.OutputPage.Size = New System.Drawing.Size(470, 247)
        Me.OutputPage.TabIndex = 1
        Me.OutputPage.Text = "Output"
        Me.OutputPage.UseVisualStyleBackColor = True
        '
        'OutputTextBox
        '
        Me.OutputTextBox.BackColor = System.Drawing.Color.LightYellow
        Me.OutputTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutputTextBox.Location = New System.Drawing.Point(3, 3)
        Me.OutputTextBox.Multiline = True
        Me.OutputTextBox.Name = "OutputTextBox"
        Me.OutputTextBox.ReadOnly = True
        Me.OutputTextBox.Size = New System.Drawing.Size(464, 241)
        Me.OutputTextBox.TabIndex = 0
        Me.OutputTextBox.TabStop = False
        '
        'OptionPage
        '
        Me.OptionPage.Controls.Add(Me.ctlRegistrationEntriesOnly)
        Me.OptionPage.Controls.Add(Me.ctlRestartAsAdmin)
        Me.OptionPage.Controls.Add(Me.Label1)
        Me.OptionPage.Location = New System.Drawing.Point(4, 30)
        Me.OptionPage.Name = "OptionPage"
        Me.OptionPage.Padding = New System.Windows.Forms.Padding(3)
        Me.OptionPage.Size = New System.Drawing.Size(470, 247)
        Me.OptionPage.TabIndex = 2
        Me.OptionPage.Text = "Option"
        '
        'ctlRegistrationEntriesOnly
        '
        Me.ctlRegistrationEntriesOnly.AutoSize = True
        Me.ctlRegistrationEntriesOnly.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlRegistrationEntriesOnly.Location = New System.Drawing.Point(3, 43)
        Me.ctlRegistrationEntriesOnly.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlRegistrationEntriesOnly.Name = "ctlRegistrationEntriesOnly"
        Me.ctlRegistrationEntriesOnly.Size = New System.Drawing.Size(464, 22)
        Me.ctlRegistrationEntriesOnly.TabIndex = 3
        Me.ctlRegistrationEntriesOnly.Text = "Generate Registration Entries file only"
        Me.ctlRegistrationEntriesOnly.UseVisualStyleBackColor = True
        '
        'ctlRestartAsAdmin
        '
        Me.ctlRestartAsAdmin.AutoSize = True
        Me.ctlRestartAsAdmin.Checked = True
        Me.ctlRestartAsAdmin.Dock = System.Windows.Forms.DockStyle.Top
        Me.ctlRestartAsAdmin.Location = New System.Drawing.Point(3, 21)
        Me.ctlRestartAsAdmin.Margin = New System.Windows.Forms.Padding(4)
        Me.ctlRestartAsAdmin.Name = "ctlRestartAsAdmin"
        Me.ctlRestartAsAdmin.Size = New System.Drawing.Size(464, 22)
        Me.ctlRestartAsAdmin.TabIndex = 4
        Me.ctlRestartAsAdmin.TabStop = True
        Me.ctlRestartAsAdmin.Text = "Restart this application as admin and register/unregister the library"
        Me.ctlRestartAsAdmin.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Pink
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(464, 18)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "You should have an administrative right to continue"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'Form1
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(488, 375)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Form1"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Office Programming Helper - Register .Net DLL for VBA"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.InputPage.ResumeLayout(False)
        Me.InputPage.PerformLayout()
        Me.OutputPage.ResumeLayout(False)
        Me.OutputPage.PerformLayout()
        Me.OptionPage.ResumeLayout(False)
        Me.OptionPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctlDebugOfficeAddin As System.Windows.Forms.RadioButton
    Friend WithEvents ctlUnregister As System.Windows.Forms.RadioButton
    Friend WithEvents ctlRegister As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ctlNumberToText As System.Windows.Forms.RadioButton
    Friend WithEvents ctlOfficeProgramingHelper As System.Windows.Forms.RadioButton
    Friend WithEvents ctlMolecularWeightCalculator As System.Windows.Forms.RadioButton
    Friend WithEvents ctlDLL As System.Windows.Forms.RadioButton
    Friend WithEvents DLLTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents InputPage As System.Windows.Forms.TabPage
    Friend WithEvents OutputPage As System.Windows.Forms.TabPage
    Friend WithEvents OutputTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ctlDefaultLibrariesList As RadioButton
    Friend WithEvents OptionPage As System.Windows.Forms.TabPage
    Friend WithEvents ctlRegistrationEntriesOnly As RadioButton
    Friend WithEvents ctlRestartAsAdmin As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents Timer1 As Timer
End Class
