' The program's jobs, driving the real Form1 under a display against the reader stand-in.
Public Class Form1Tests
    Implements IDisposable

    Private Const Address As String = "127.0.0.4"
    Private Shared ReadOnly standIn As ReaderStandIn.StandIn = Start()
    Private ReadOnly form As New Form1()

    Private Shared Function Start() As ReaderStandIn.StandIn
        Environment.SetEnvironmentVariable("QUABERA_DISCOVERY_IP", Address)
        Dim s As New ReaderStandIn.StandIn(Net.IPAddress.Parse(Address), New String() {})
        s.Start()
        Return s
    End Function

    Public Sub New()
        ' The form must be shown, because PerformClick does nothing on a button that is not
        ' visible.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Function Text(name As String) As String
        Return form.Controls(name).Text
    End Function

    Private Sub Click(name As String)
        CType(form.Controls(name), Button).PerformClick()
    End Sub

    Private Function Reader() As Quabera.Reader
        ' Reads Form1's private "reader" field by reflection; it is still Nothing until a scan
        ' connects, as the last test checks.
        Return CType(GetType(Form1).GetField("reader", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Quabera.Reader)
    End Function

    ' Clicks "Scan for Devices"; in the dialog, chooses the stand-in and OK, or Cancel.
    Private Sub Scan(choose As Boolean)
        ' Clicking Button1 opens the discovery dialog, so this timer polls every 100 ms to find
        ' and answer it.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.OfType(Of Quabera.DiscoveryForm)().FirstOrDefault()
                ' Ticks before the dialog exists or becomes visible do nothing and wait for the
                ' next tick.
                If dialog Is Nothing OrElse Not dialog.Visible Then Return
                Dim list = CType(dialog.Controls("List"), ListBox)
                list.SelectedItem = list.Items.OfType(Of Quabera.Device)().FirstOrDefault(Function(d) d.Name = ReaderStandIn.StandIn.Name)
                CType(dialog.Controls(If(choose, "OK", "Cancel")), Button).PerformClick()
            End Sub
        timer.Start()
        Click("Button1")
        ' Runs only after the click has returned, which stops further ticks.
        timer.Dispose()
    End Sub

    <Fact>
    Public Sub ScanConnectsToTheChosenReader()
        Scan(True)
        Assert.Equal(ReaderStandIn.StandIn.Name, Text("Label_Device"))
        Assert.Equal(Address, Reader().TargetName)
        Assert.True(Reader().IsConnected)
    End Sub

    <Fact>
    Public Sub ShowsReaderVersion()
        Scan(True)
        Click("Button_ReaderInfo")
        Assert.Equal("3.10", Text("Label_Version"))
    End Sub

    <Fact>
    Public Sub SendsLowLevelRequest()
        Scan(True)
        Click("Button_LowLevelReq")
        Assert.Equal("1001" & ReaderStandIn.StandIn.Name & "/0310", Text("Label_Reply"))
    End Sub

    <Fact>
    Public Sub ClosingClosesTheConnection()
        Scan(True)
        ' The reader is kept before Close so the test can still check it afterwards.
        Dim connected = Reader()
        form.Close()
        Assert.False(connected.IsConnected)
    End Sub

    <Fact>
    Public Sub CancelAndEarlyClicksChangeNothing()
        ' These clicks come before any scan, so they run with no reader connected.
        Click("Button_ReaderInfo")
        Click("Button_LowLevelReq")
        Scan(False)
        Assert.Equal("Device", Text("Label_Device"))
        Assert.Equal("Version", Text("Label_Version"))
        Assert.Equal("reply", Text("Label_Reply"))
        Assert.Null(Reader())
    End Sub
End Class
