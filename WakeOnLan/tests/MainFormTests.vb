Imports System.Linq
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Xunit
Imports WakeOnLan

Public Class MainFormTests

    ''' <summary>
    ''' Shows the form so the ListView has a handle, then adds rows directly, bypassing the Add
    ''' button.
    ''' </summary>
    Private Shared Function ShowForm(ParamArray hosts As String()()) As MainForm
        Dim form As New MainForm()
        form.Show()
        For Each host In hosts
            form.Hosts.Items.Add(New ListViewItem(host))
        Next
        Return form
    End Function

    Private Shared Function ClickColumn(form As MainForm, column As Integer) As String()
        ' Raises ColumnClick through the protected OnColumnClick, as a header click would, and
        ' returns the names in display order.
        GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.Hosts, {New ColumnClickEventArgs(column)})
        Return form.Hosts.Items.Cast(Of ListViewItem).Select(Function(item) item.Text).ToArray()
    End Function

    <Fact>
    Public Sub ColumnClicksSortAndFlipDirection()
        ' The direction is a saved user setting, so it is reset to keep this run independent of
        ' earlier ones.
        Global.WakeOnLan.My.MySettings.Default.SortDirection = 1
        Using form = ShowForm({"b", "", "10.0.0.10"}, {"c", "", "10.0.0.9"}, {"a", "", "9.255.0.1"})
            Assert.Equal({"a", "c", "b"}, ClickColumn(form, 2))
            ' A second click on column 2 flips the direction to -1 and reverses the order, and
            ' column 0 then keeps -1.
            Assert.Equal({"b", "c", "a"}, ClickColumn(form, 2))
            Assert.Equal(-1, Global.WakeOnLan.My.MySettings.Default.SortDirection)
            Assert.Equal({"c", "b", "a"}, ClickColumn(form, 0))
        End Using
    End Sub

    <Fact>
    Public Sub WakeSendsMagicPacketToSelectedHost()
        Using listener As New UdpClient(), form = ShowForm({"pc", "0A-1B-2C-3D-4E-5F", "127.0.0.2"})
            listener.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            listener.Client.Bind(New IPEndPoint(IPAddress.Parse("127.0.0.2"), 9))
            form.Hosts.Items(0).Selected = True
            form.WakeButton.PerformClick()
            Dim received = listener.ReceiveAsync()
            Assert.True(received.Wait(5000))
            ' A magic packet is 6 header bytes plus 16 copies of the 6-byte MAC, which makes 102.
            ' Offset 96 holds the last copy.
            Assert.Equal(102, received.Result.Buffer.Length)
            Assert.Equal(New Byte() {10, 27, 44, 61, 78, 95}, received.Result.Buffer.Skip(96).ToArray())
        End Using
    End Sub
End Class
