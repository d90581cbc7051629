<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label_Device = New System.Windows.Forms.Label()
        Me.Button_ReaderInfo = New System.Windows.Forms.Button()
        Me.Label_Version = New System.Windows.Forms.Label()
        Me.Label_Reply = New System.Windows.Forms.Label()
        Me.TextBox_Req = New System.Windows.Forms.TextBox()
        Me.Button_LowLevelReq = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 20)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(129, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Scan for Devices"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label_Device
        '
        Me.Label_Device.AutoSize = True
        Me.Label_Device.Location = New System.Drawing.Point(148, 25)
        Me.Label_Device.Name = "Label_Device"
        Me.Label_Device.Size = New System.Drawing.Size(41, 13)
        Me.Label_Device.TabIndex = 1
        Me.Label_Device.Text = "Device"
        '
        'Button_ReaderInfo
        '
        Me.Button_ReaderInfo.Location = New System.Drawing.Point(12, 49)
        Me.Button_ReaderInfo.Name = "Button_ReaderInfo"
        Me.Button_ReaderInfo.Size = New System.Drawing.Size(129, 23)
        Me.Button_ReaderInfo.TabIndex = 2
        Me.Button_ReaderInfo.Text = "Get Reader Version"
        Me.Button_ReaderInfo.UseVisualStyleBackColor = True
        '
        'Label_Version
        '
        Me.Label_Version.AutoSize = True
        Me.Label_Version.Location = New System.Drawing.Point(148, 54)
        Me.Label_Version.Name = "Label_Version"
        Me.Label_Version.Size = New System.Drawing.Size(42, 13)
        Me.Label_Version.TabIndex = 3
        Me.Label_Version.Text = "Version"
        '
        'Label_Reply
        '
        Me.Label_Reply.AutoSize = True
        Me.Label_Reply.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Label_Reply.Location = New System.Drawing.Point(12, 173)
        Me.Label_Reply.MinimumSize = New System.Drawing.Size(250, 15)
        Me.Label_Reply.Name = "Label_Reply"
        Me.Label_Reply.Size = New System.Drawing.Size(250, 15)
        Me.Label_Reply.TabIndex = 4
        Me.Label_Reply.Text = "reply"
        '
        'TextBox_Req
        '
        Me.TextBox_Req.Location = New System.Drawing.Point(12, 140)
        Me.TextBox_Req.Name = "TextBox_Req"
        Me.TextBox_Req.Size = New System.Drawing.Size(250, 20)
        Me.TextBox_Req.TabIndex = 5
        Me.TextBox_Req.Text = "1001"
        '
        'Button_LowLevelReq
        '
        Me.Button_LowLevelReq.Location = New System.Drawing.Point(12, 112)
        Me.Button_LowLevelReq.Name = "Button_LowLevelReq"
        Me.Button_LowLevelReq.Size = New System.Drawing.Size(129, 22)
        Me.Button_LowLevelReq.TabIndex = 6
        Me.Button_LowLevelReq.Text = "Low Level Request"
        Me.Button_LowLevelReq.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 201)
        Me.Controls.Add(Me.Button_LowLevelReq)
        Me.Controls.Add(Me.TextBox_Req)
        Me.Controls.Add(Me.Label_Reply)
        Me.Controls.Add(Me.Label_Version)
        Me.Controls.Add(Me.Button_ReaderInfo)
        Me.Controls.Add(Me.Label_Device)
        Me.Controls.Add(Me.Button1)
        Me.Name = "Form1"
        Me.Text = "STTID VBSample1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label_Device As System.Windows.Forms.Label
    Friend WithEvents Button_ReaderInfo As System.Windows.Forms.Button
    Friend WithEvents Label_Version As System.Windows.Forms.Label
    Friend WithEvents Label_Reply As System.Windows.Forms.Label
    Friend WithEvents TextBox_Req As System.Windows.Forms.TextBox
    Friend WithEvents Button_LowLevelReq As System.Windows.Forms.Button

End Class
