''' <summary>
''' Lists hosts as name, MAC and IP rows, which Add appends from three text boxes. Wake passes each
''' selected row's MAC and IP to the WOL library. A header click sorts by that column, and clicking
''' the same column again flips a sort direction kept in user settings.
''' </summary>
Public Class MainForm
    Inherits Form

    Friend WithEvents Hosts As New ListView With {.View = View.Details, .FullRowSelect = True, .Dock = DockStyle.Fill}
    Private ReadOnly NameBox As New TextBox, MacBox As New TextBox, IpBox As New TextBox
    Friend WithEvents AddButton As New Button With {.Text = "Add"}
    Friend WithEvents WakeButton As New Button With {.Text = "Wake"}
    ''' <summary>
    ''' -1 matches no column, so the first header click never flips the direction.
    ''' </summary>
    Private _sortColumn As Integer = -1

    Public Sub New()
        Text = "Wake On LAN"
        ClientSize = New Size(520, 300)
        Hosts.Columns.Add("Name", 150)
        Hosts.Columns.Add("MAC Address", 170)
        Hosts.Columns.Add("IP Address", 150)
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        bar.Controls.AddRange({NameBox, MacBox, IpBox, AddButton, WakeButton})
        Controls.Add(Hosts)
        Controls.Add(bar)
    End Sub

    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Hosts.Items.Add(New ListViewItem({NameBox.Text, MacBox.Text, IpBox.Text}))
    End Sub

    Private Sub WakeButton_Click(sender As Object, e As EventArgs) Handles WakeButton.Click
        For Each host As ListViewItem In Hosts.SelectedItems
            Try
                ' Subitems 1 and 2 are the MAC and IP columns. A failure is shown and the loop
                ' moves on to the next host.
                WOL.RendaroWOLLibrary.WakeUp(host.SubItems(1).Text, host.SubItems(2).Text)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        Next
    End Sub

    Private Sub Hosts_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles Hosts.ColumnClick
        If e.Column = _sortColumn Then
            ' Any value other than 1 becomes 1, and saving keeps the direction across runs.
            My.Settings.SortDirection = If(My.Settings.SortDirection = 1, -1, 1)
            My.Settings.Save()
        End If
        _sortColumn = e.Column
        Hosts.ListViewItemSorter = New ListViewItemComparer(e.Column)
    End Sub
End Class
