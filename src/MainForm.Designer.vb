Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.ucRunReporter = New YasFormsPlus.UserControls.RunReporter
        Me.ucMaxSimulationCounts = New YasFormsPlus.UserControls.MaxSimulationCounts
        Me.btnStart = New System.Windows.Forms.Button
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnQuit = New System.Windows.Forms.Button
        Me.gbInitializationError = New System.Windows.Forms.GroupBox
        Me.tbErrorMessage = New System.Windows.Forms.TextBox
        Me.btnReset = New System.Windows.Forms.Button
        Me.cPnmlImporter = New YasFormsPlus.PNMLImporter(Me.components)
        Me.gbInitializationError.SuspendLayout()
        Me.SuspendLayout()
        '
        'ucRunReporter
        '
        Me.ucRunReporter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucRunReporter.Location = New System.Drawing.Point(8, 8)
        Me.ucRunReporter.Name = "ucRunReporter"
        Me.ucRunReporter.Size = New System.Drawing.Size(464, 320)
        Me.ucRunReporter.TabIndex = 1
        Me.ucRunReporter.TabStop = False
        '
        'ucMaxSimulationCounts
        '
        Me.ucMaxSimulationCounts.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucMaxSimulationCounts.Location = New System.Drawing.Point(480, 8)
        Me.ucMaxSimulationCounts.Name = "ucMaxSimulationCounts"
        Me.ucMaxSimulationCounts.Size = New System.Drawing.Size(144, 184)
        Me.ucMaxSimulationCounts.TabIndex = 2
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Location = New System.Drawing.Point(552, 208)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(72, 23)
        Me.btnStart.TabIndex = 4
        Me.btnStart.Text = "Start"
        '
        'btnStop
        '
        Me.btnStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStop.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnStop.Location = New System.Drawing.Point(552, 240)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(72, 23)
        Me.btnStop.TabIndex = 5
        Me.btnStop.Text = "Stop"
        '
        'btnQuit
        '
        Me.btnQuit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnQuit.Location = New System.Drawing.Point(552, 304)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(72, 23)
        Me.btnQuit.TabIndex = 6
        Me.btnQuit.Text = "Exit"
        '
        'gbInitializationError
        '
        Me.gbInitializationError.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbInitializationError.Controls.Add(Me.tbErrorMessage)
        Me.gbInitializationError.Location = New System.Drawing.Point(16, 8)
        Me.gbInitializationError.Name = "gbInitializationError"
        Me.gbInitializationError.Size = New System.Drawing.Size(456, 112)
        Me.gbInitializationError.TabIndex = 7
        Me.gbInitializationError.TabStop = False
        Me.gbInitializationError.Text = "initialization error!"
        '
        'tbErrorMessage
        '
        Me.tbErrorMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbErrorMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbErrorMessage.Location = New System.Drawing.Point(8, 16)
        Me.tbErrorMessage.Multiline = True
        Me.tbErrorMessage.Name = "tbErrorMessage"
        Me.tbErrorMessage.Size = New System.Drawing.Size(440, 88)
        Me.tbErrorMessage.TabIndex = 0
        Me.tbErrorMessage.Text = ""
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnReset.Location = New System.Drawing.Point(552, 272)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(72, 23)
        Me.btnReset.TabIndex = 5
        Me.btnReset.Text = "Reset"
        '
        'MainForm
        '
        Me.AcceptButton = Me.btnStart
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnStop
        Me.ClientSize = New System.Drawing.Size(640, 334)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.gbInitializationError)
        Me.Controls.Add(Me.ucMaxSimulationCounts)
        Me.Controls.Add(Me.ucRunReporter)
        Me.Controls.Add(Me.btnReset)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "Process Simulator"
        Me.gbInitializationError.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents ucRunReporter As YasFormsPlus.UserControls.RunReporter
    Private WithEvents ucMaxSimulationCounts As YasFormsPlus.UserControls.MaxSimulationCounts
    Private WithEvents btnStart As System.Windows.Forms.Button
    Private WithEvents btnStop As System.Windows.Forms.Button
    Private WithEvents btnQuit As System.Windows.Forms.Button
    Private WithEvents gbInitializationError As System.Windows.Forms.GroupBox
    Private WithEvents tbErrorMessage As System.Windows.Forms.TextBox
    Private WithEvents btnReset As System.Windows.Forms.Button
    Private WithEvents cPnmlImporter As YasFormsPlus.PNMLImporter

End Class
