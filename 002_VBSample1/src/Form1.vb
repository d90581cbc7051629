Imports System
Imports System.Windows.Forms


''' <summary>
''' first sample. shows how to instantiate
''' a reader and perform low level requests
''' </summary>
Partial Public Class Form1
    Inherits Form

    ' external reader
    Private connected As Boolean = False
    ''' <summary>
    ''' Stays Nothing until a device is chosen; every handler checks this first.
    ''' </summary>
    Private reader As Quabera.Reader = Nothing


    Public Sub New()
        InitializeComponent()

    End Sub

    ''' create reader
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' look for devices
        Dim dscForm As New Quabera.DiscoveryForm

        Dim result As DialogResult = dscForm.ShowDialog()

        ' Cancelling the dialog leaves reader unchanged, so it stays Nothing until a device is
        ' picked.
        If result = DialogResult.OK Then
            '  Stt as configured by WinStt
            ' PresetConfig mode, initFile written by WinStt
            ' (mobile reader is not handled)
            Label_Device.Text = dscForm.Device.Name
            If reader IsNot Nothing Then
                reader.Close()
            End If
            reader = New Quabera.Reader(dscForm.Device, _
            Quabera.InitStrategy.PresetConfig, True)
        End If
        dscForm.Dispose()

    End Sub

    ''' Get Reader by GetVersion
    Private Sub Button_ReaderInfo_Click(sender As Object, e As EventArgs) Handles Button_ReaderInfo.Click

        If reader IsNot Nothing Then
            ' Without a connection the click does nothing and the label keeps its old text.
            If reader.IsConnected Then
                Dim SystemControl As Quabera.SystemControl
                SystemControl = reader.SystemControl()
                Dim info As Quabera.DeviceInfo
                info = SystemControl.ReadDeviceInfo()
                Label_Version.Text = info.Version
            End If
        End If
    End Sub


    ''' send Low Level Request
    Private Sub Button_LowLevelReq_Click(sender As Object, e As EventArgs) Handles Button_LowLevelReq.Click
        If reader IsNot Nothing Then
            If reader.IsConnected Then
                ' The typed text is passed as is, and the reply overwrites the label.
                Label_Reply.Text = reader.StxEtxRequest(TextBox_Req.Text)
            End If
        End If

    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Closing runs even when no device was ever chosen, so reader may still be Nothing here.
        If reader IsNot Nothing Then
            If reader.IsConnected Then
                reader.Close()
            End If
        End If

    End Sub
End Class
