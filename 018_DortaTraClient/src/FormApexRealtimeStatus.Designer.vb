<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormApexRealtimeStatus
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
        Me.LaserCurrentLabel = New System.Windows.Forms.Label()
        Me.LaserCurrentStatus = New System.Windows.Forms.Label()
        Me.CalDueDateStatus = New System.Windows.Forms.Label()
        Me.CalDueDateLabel = New System.Windows.Forms.Label()
        Me.NoFlowStatus = New System.Windows.Forms.Label()
        Me.NoFlowLabel = New System.Windows.Forms.Label()
        Me.InstrumentErrorStatus = New System.Windows.Forms.Label()
        Me.InstrumentErrorLabel = New System.Windows.Forms.Label()
        Me.LaserSupplyStatus = New System.Windows.Forms.Label()
        Me.LaserSupplyLabel = New System.Windows.Forms.Label()
        Me.LaserAllStatus = New System.Windows.Forms.Label()
        Me.LaserAllLabel = New System.Windows.Forms.Label()
        Me.AllFlowStatus = New System.Windows.Forms.Label()
        Me.AllFlowLabel = New System.Windows.Forms.Label()
        Me.BadFlowStatus = New System.Windows.Forms.Label()
        Me.BadFlowLabel = New System.Windows.Forms.Label()
        Me.LaserPowerStatus = New System.Windows.Forms.Label()
        Me.LaserPowerLabel = New System.Windows.Forms.Label()
        Me.LaserLifeStatus = New System.Windows.Forms.Label()
        Me.LaserLifeLabel = New System.Windows.Forms.Label()
        Me.PhotoampAllStatus = New System.Windows.Forms.Label()
        Me.PhotoampAllLabel = New System.Windows.Forms.Label()
        Me.PhotoampBackgroundStatus = New System.Windows.Forms.Label()
        Me.PhotoampBackgroundLabel = New System.Windows.Forms.Label()
        Me.PhotoampSupplyStatus = New System.Windows.Forms.Label()
        Me.PhotoampSupplyLabel = New System.Windows.Forms.Label()
        Me.LastUpdateLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LaserCurrentLabel
        '
        Me.LaserCurrentLabel.AutoSize = True
        Me.LaserCurrentLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserCurrentLabel.Location = New System.Drawing.Point(22, 222)
        Me.LaserCurrentLabel.Name = "LaserCurrentLabel"
        Me.LaserCurrentLabel.Size = New System.Drawing.Size(95, 25)
        Me.LaserCurrentLabel.TabIndex = 3
        Me.LaserCurrentLabel.Text = "Current: "
        '
        'LaserCurrentStatus
        '
        Me.LaserCurrentStatus.AutoSize = True
        Me.LaserCurrentStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserCurrentStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LaserCurrentStatus.Location = New System.Drawing.Point(183, 222)
        Me.LaserCurrentStatus.Name = "LaserCurrentStatus"
        Me.LaserCurrentStatus.Size = New System.Drawing.Size(64, 25)
        Me.LaserCurrentStatus.TabIndex = 4
        Me.LaserCurrentStatus.Text = "Good"
        '
        'CalDueDateStatus
        '
        Me.CalDueDateStatus.AutoSize = True
        Me.CalDueDateStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CalDueDateStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CalDueDateStatus.Location = New System.Drawing.Point(183, 34)
        Me.CalDueDateStatus.Name = "CalDueDateStatus"
        Me.CalDueDateStatus.Size = New System.Drawing.Size(64, 25)
        Me.CalDueDateStatus.TabIndex = 6
        Me.CalDueDateStatus.Text = "Good"
        '
        'CalDueDateLabel
        '
        Me.CalDueDateLabel.AutoSize = True
        Me.CalDueDateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CalDueDateLabel.Location = New System.Drawing.Point(12, 34)
        Me.CalDueDateLabel.Name = "CalDueDateLabel"
        Me.CalDueDateLabel.Size = New System.Drawing.Size(152, 25)
        Me.CalDueDateLabel.TabIndex = 5
        Me.CalDueDateLabel.Text = "Cal Due Date: "
        '
        'NoFlowStatus
        '
        Me.NoFlowStatus.AutoSize = True
        Me.NoFlowStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoFlowStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.NoFlowStatus.Location = New System.Drawing.Point(183, 110)
        Me.NoFlowStatus.Name = "NoFlowStatus"
        Me.NoFlowStatus.Size = New System.Drawing.Size(64, 25)
        Me.NoFlowStatus.TabIndex = 8
        Me.NoFlowStatus.Text = "Good"
        '
        'NoFlowLabel
        '
        Me.NoFlowLabel.AutoSize = True
        Me.NoFlowLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NoFlowLabel.Location = New System.Drawing.Point(22, 110)
        Me.NoFlowLabel.Name = "NoFlowLabel"
        Me.NoFlowLabel.Size = New System.Drawing.Size(102, 25)
        Me.NoFlowLabel.TabIndex = 7
        Me.NoFlowLabel.Text = "No Flow: "
        '
        'InstrumentErrorStatus
        '
        Me.InstrumentErrorStatus.AutoSize = True
        Me.InstrumentErrorStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstrumentErrorStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.InstrumentErrorStatus.Location = New System.Drawing.Point(183, 9)
        Me.InstrumentErrorStatus.Name = "InstrumentErrorStatus"
        Me.InstrumentErrorStatus.Size = New System.Drawing.Size(64, 25)
        Me.InstrumentErrorStatus.TabIndex = 10
        Me.InstrumentErrorStatus.Text = "Good"
        '
        'InstrumentErrorLabel
        '
        Me.InstrumentErrorLabel.AutoSize = True
        Me.InstrumentErrorLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InstrumentErrorLabel.Location = New System.Drawing.Point(12, 9)
        Me.InstrumentErrorLabel.Name = "InstrumentErrorLabel"
        Me.InstrumentErrorLabel.Size = New System.Drawing.Size(177, 25)
        Me.InstrumentErrorLabel.TabIndex = 9
        Me.InstrumentErrorLabel.Text = "Instrument Error: "
        '
        'LaserSupplyStatus
        '
        Me.LaserSupplyStatus.AutoSize = True
        Me.LaserSupplyStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserSupplyStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LaserSupplyStatus.Location = New System.Drawing.Point(183, 247)
        Me.LaserSupplyStatus.Name = "LaserSupplyStatus"
        Me.LaserSupplyStatus.Size = New System.Drawing.Size(64, 25)
        Me.LaserSupplyStatus.TabIndex = 12
        Me.LaserSupplyStatus.Text = "Good"
        '
        'LaserSupplyLabel
        '
        Me.LaserSupplyLabel.AutoSize = True
        Me.LaserSupplyLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserSupplyLabel.Location = New System.Drawing.Point(22, 247)
        Me.LaserSupplyLabel.Name = "LaserSupplyLabel"
        Me.LaserSupplyLabel.Size = New System.Drawing.Size(90, 25)
        Me.LaserSupplyLabel.TabIndex = 11
        Me.LaserSupplyLabel.Text = "Supply: "
        '
        'LaserAllStatus
        '
        Me.LaserAllStatus.AutoSize = True
        Me.LaserAllStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserAllStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LaserAllStatus.Location = New System.Drawing.Point(183, 197)
        Me.LaserAllStatus.Name = "LaserAllStatus"
        Me.LaserAllStatus.Size = New System.Drawing.Size(64, 25)
        Me.LaserAllStatus.TabIndex = 14
        Me.LaserAllStatus.Text = "Good"
        '
        'LaserAllLabel
        '
        Me.LaserAllLabel.AutoSize = True
        Me.LaserAllLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserAllLabel.Location = New System.Drawing.Point(12, 197)
        Me.LaserAllLabel.Name = "LaserAllLabel"
        Me.LaserAllLabel.Size = New System.Drawing.Size(108, 25)
        Me.LaserAllLabel.TabIndex = 13
        Me.LaserAllLabel.Text = "Laser All: "
        '
        'AllFlowStatus
        '
        Me.AllFlowStatus.AutoSize = True
        Me.AllFlowStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AllFlowStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.AllFlowStatus.Location = New System.Drawing.Point(183, 85)
        Me.AllFlowStatus.Name = "AllFlowStatus"
        Me.AllFlowStatus.Size = New System.Drawing.Size(64, 25)
        Me.AllFlowStatus.TabIndex = 16
        Me.AllFlowStatus.Text = "Good"
        '
        'AllFlowLabel
        '
        Me.AllFlowLabel.AutoSize = True
        Me.AllFlowLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AllFlowLabel.Location = New System.Drawing.Point(12, 85)
        Me.AllFlowLabel.Name = "AllFlowLabel"
        Me.AllFlowLabel.Size = New System.Drawing.Size(69, 25)
        Me.AllFlowLabel.TabIndex = 15
        Me.AllFlowLabel.Text = "Flow: "
        '
        'BadFlowStatus
        '
        Me.BadFlowStatus.AutoSize = True
        Me.BadFlowStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BadFlowStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BadFlowStatus.Location = New System.Drawing.Point(183, 135)
        Me.BadFlowStatus.Name = "BadFlowStatus"
        Me.BadFlowStatus.Size = New System.Drawing.Size(64, 25)
        Me.BadFlowStatus.TabIndex = 18
        Me.BadFlowStatus.Text = "Good"
        '
        'BadFlowLabel
        '
        Me.BadFlowLabel.AutoSize = True
        Me.BadFlowLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BadFlowLabel.Location = New System.Drawing.Point(22, 135)
        Me.BadFlowLabel.Name = "BadFlowLabel"
        Me.BadFlowLabel.Size = New System.Drawing.Size(113, 25)
        Me.BadFlowLabel.TabIndex = 17
        Me.BadFlowLabel.Text = "Bad Flow: "
        '
        'LaserPowerStatus
        '
        Me.LaserPowerStatus.AutoSize = True
        Me.LaserPowerStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserPowerStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LaserPowerStatus.Location = New System.Drawing.Point(183, 272)
        Me.LaserPowerStatus.Name = "LaserPowerStatus"
        Me.LaserPowerStatus.Size = New System.Drawing.Size(64, 25)
        Me.LaserPowerStatus.TabIndex = 20
        Me.LaserPowerStatus.Text = "Good"
        '
        'LaserPowerLabel
        '
        Me.LaserPowerLabel.AutoSize = True
        Me.LaserPowerLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserPowerLabel.Location = New System.Drawing.Point(22, 272)
        Me.LaserPowerLabel.Name = "LaserPowerLabel"
        Me.LaserPowerLabel.Size = New System.Drawing.Size(84, 25)
        Me.LaserPowerLabel.TabIndex = 19
        Me.LaserPowerLabel.Text = "Power: "
        '
        'LaserLifeStatus
        '
        Me.LaserLifeStatus.AutoSize = True
        Me.LaserLifeStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserLifeStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LaserLifeStatus.Location = New System.Drawing.Point(183, 297)
        Me.LaserLifeStatus.Name = "LaserLifeStatus"
        Me.LaserLifeStatus.Size = New System.Drawing.Size(64, 25)
        Me.LaserLifeStatus.TabIndex = 22
        Me.LaserLifeStatus.Text = "Good"
        '
        'LaserLifeLabel
        '
        Me.LaserLifeLabel.AutoSize = True
        Me.LaserLifeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LaserLifeLabel.Location = New System.Drawing.Point(22, 297)
        Me.LaserLifeLabel.Name = "LaserLifeLabel"
        Me.LaserLifeLabel.Size = New System.Drawing.Size(59, 25)
        Me.LaserLifeLabel.TabIndex = 21
        Me.LaserLifeLabel.Text = "Life: "
        '
        'PhotoampAllStatus
        '
        Me.PhotoampAllStatus.AutoSize = True
        Me.PhotoampAllStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhotoampAllStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PhotoampAllStatus.Location = New System.Drawing.Point(183, 352)
        Me.PhotoampAllStatus.Name = "PhotoampAllStatus"
        Me.PhotoampAllStatus.Size = New System.Drawing.Size(64, 25)
        Me.PhotoampAllStatus.TabIndex = 24
        Me.PhotoampAllStatus.Text = "Good"
        '
        'PhotoampAllLabel
        '
        Me.PhotoampAllLabel.AutoSize = True
        Me.PhotoampAllLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhotoampAllLabel.Location = New System.Drawing.Point(12, 352)
        Me.PhotoampAllLabel.Name = "PhotoampAllLabel"
        Me.PhotoampAllLabel.Size = New System.Drawing.Size(121, 25)
        Me.PhotoampAllLabel.TabIndex = 23
        Me.PhotoampAllLabel.Text = "Photoamp: "
        '
        'PhotoampBackgroundStatus
        '
        Me.PhotoampBackgroundStatus.AutoSize = True
        Me.PhotoampBackgroundStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhotoampBackgroundStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PhotoampBackgroundStatus.Location = New System.Drawing.Point(183, 377)
        Me.PhotoampBackgroundStatus.Name = "PhotoampBackgroundStatus"
        Me.PhotoampBackgroundStatus.Size = New System.Drawing.Size(64, 25)
        Me.PhotoampBackgroundStatus.TabIndex = 26
        Me.PhotoampBackgroundStatus.Text = "Good"
        '
        'PhotoampBackgroundLabel
        '
        Me.PhotoampBackgroundLabel.AutoSize = True
        Me.PhotoampBackgroundLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhotoampBackgroundLabel.Location = New System.Drawing.Point(22, 377)
        Me.PhotoampBackgroundLabel.Name = "PhotoampBackgroundLabel"
        Me.PhotoampBackgroundLabel.Size = New System.Drawing.Size(139, 25)
        Me.PhotoampBackgroundLabel.TabIndex = 25
        Me.PhotoampBackgroundLabel.Text = "Background: "
        '
        'PhotoampSupplyStatus
        '
        Me.PhotoampSupplyStatus.AutoSize = True
        Me.PhotoampSupplyStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhotoampSupplyStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PhotoampSupplyStatus.Location = New System.Drawing.Point(183, 402)
        Me.PhotoampSupplyStatus.Name = "PhotoampSupplyStatus"
        Me.PhotoampSupplyStatus.Size = New System.Drawing.Size(64, 25)
        Me.PhotoampSupplyStatus.TabIndex = 28
        Me.PhotoampSupplyStatus.Text = "Good"
        '
        'PhotoampSupplyLabel
        '
        Me.PhotoampSupplyLabel.AutoSize = True
        Me.PhotoampSupplyLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhotoampSupplyLabel.Location = New System.Drawing.Point(22, 402)
        Me.PhotoampSupplyLabel.Name = "PhotoampSupplyLabel"
        Me.PhotoampSupplyLabel.Size = New System.Drawing.Size(90, 25)
        Me.PhotoampSupplyLabel.TabIndex = 27
        Me.PhotoampSupplyLabel.Text = "Supply: "
        '
        'LastUpdateLabel
        '
        Me.LastUpdateLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LastUpdateLabel.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.LastUpdateLabel.Location = New System.Drawing.Point(10, 449)
        Me.LastUpdateLabel.Name = "LastUpdateLabel"
        Me.LastUpdateLabel.Size = New System.Drawing.Size(250, 18)
        Me.LastUpdateLabel.TabIndex = 29
        Me.LastUpdateLabel.Text = "Last Update:"
        Me.LastUpdateLabel.TextAlign = System.Drawing.ContentAlignment.BottomRight
        '
        'FormApexRealtimeStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(272, 476)
        Me.Controls.Add(Me.LastUpdateLabel)
        Me.Controls.Add(Me.PhotoampSupplyStatus)
        Me.Controls.Add(Me.PhotoampSupplyLabel)
        Me.Controls.Add(Me.PhotoampBackgroundStatus)
        Me.Controls.Add(Me.PhotoampBackgroundLabel)
        Me.Controls.Add(Me.PhotoampAllStatus)
        Me.Controls.Add(Me.PhotoampAllLabel)
        Me.Controls.Add(Me.LaserLifeStatus)
        Me.Controls.Add(Me.LaserLifeLabel)
        Me.Controls.Add(Me.LaserPowerStatus)
        Me.Controls.Add(Me.LaserPowerLabel)
        Me.Controls.Add(Me.BadFlowStatus)
        Me.Controls.Add(Me.BadFlowLabel)
        Me.Controls.Add(Me.AllFlowStatus)
        Me.Controls.Add(Me.AllFlowLabel)
        Me.Controls.Add(Me.LaserAllStatus)
        Me.Controls.Add(Me.LaserAllLabel)
        Me.Controls.Add(Me.LaserSupplyStatus)
        Me.Controls.Add(Me.LaserSupplyLabel)
        Me.Controls.Add(Me.InstrumentErrorStatus)
        Me.Controls.Add(Me.InstrumentErrorLabel)
        Me.Controls.Add(Me.NoFlowStatus)
        Me.Controls.Add(Me.NoFlowLabel)
        Me.Controls.Add(Me.CalDueDateStatus)
        Me.Controls.Add(Me.CalDueDateLabel)
        Me.Controls.Add(Me.LaserCurrentStatus)
        Me.Controls.Add(Me.LaserCurrentLabel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormApexRealtimeStatus"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Realtime Status"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LaserCurrentLabel As Windows.Forms.Label
    Friend WithEvents LaserCurrentStatus As Windows.Forms.Label
    Friend WithEvents CalDueDateStatus As Windows.Forms.Label
    Friend WithEvents CalDueDateLabel As Windows.Forms.Label
    Friend WithEvents NoFlowStatus As Windows.Forms.Label
    Friend WithEvents NoFlowLabel As Windows.Forms.Label
    Friend WithEvents InstrumentErrorStatus As Windows.Forms.Label
    Friend WithEvents InstrumentErrorLabel As Windows.Forms.Label
    Friend WithEvents LaserSupplyStatus As Windows.Forms.Label
    Friend WithEvents LaserSupplyLabel As Windows.Forms.Label
    Friend WithEvents LaserAllStatus As Windows.Forms.Label
    Friend WithEvents LaserAllLabel As Windows.Forms.Label
    Friend WithEvents AllFlowStatus As Windows.Forms.Label
    Friend WithEvents AllFlowLabel As Windows.Forms.Label
    Friend WithEvents BadFlowStatus As Windows.Forms.Label
    Friend WithEvents BadFlowLabel As Windows.Forms.Label
    Friend WithEvents LaserPowerStatus As Windows.Forms.Label
    Friend WithEvents LaserPowerLabel As Windows.Forms.Label
    Friend WithEvents LaserLifeStatus As Windows.Forms.Label
    Friend WithEvents LaserLifeLabel As Windows.Forms.Label
    Friend WithEvents PhotoampAllStatus As Windows.Forms.Label
    Friend WithEvents PhotoampAllLabel As Windows.Forms.Label
    Friend WithEvents PhotoampBackgroundStatus As Windows.Forms.Label
    Friend WithEvents PhotoampBackgroundLabel As Windows.Forms.Label
    Friend WithEvents PhotoampSupplyStatus As Windows.Forms.Label
    Friend WithEvents PhotoampSupplyLabel As Windows.Forms.Label
    Friend WithEvents LastUpdateLabel As Windows.Forms.Label
End Class
