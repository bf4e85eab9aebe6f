''' <summary>
''' Shows which of six sensors on the device's network are active, and lets the user detect, add or
''' remove them through a shared adisVibeControlBase object. Show or ShowDialog must be given that
''' object first, because the Load handler reads it through dgUpdate. Each action button disables
''' the buttons, shows a yellow busy label and calls the control object. It then rebuilds the status
''' column from SensorsOnNetwork and re-enables the buttons. Grid row 0 holds labels, so rows 1 to 6
''' map directly to sensors 1 to 6, and the click handlers keep the current row off row 0.
''' </summary>
Public Class FormNetwork
    ''' <summary>
    ''' Set by Show or ShowDialog before the form loads; every sensor action and every status
    ''' refresh goes through it, and it is handed on to the channel forms.
    ''' </summary>
    Private DUTcommand As adisVibeControlBase
    Private smBox As New superMessageBox

    Public Sub Show(ByVal Dutcmd As adisVibeControlBase)
        DUTcommand = Dutcmd
        MyBase.Show()
    End Sub

    ''' <summary>
    ''' Overloads hides the base ShowDialog so the dialog always has FormMain as its owner, which
    ''' CenterParent needs to center over it.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal Dutcmd As adisVibeControlBase)
        DUTcommand = Dutcmd
        Me.Owner = FormMain
        Me.StartPosition = FormStartPosition.CenterParent
        MyBase.ShowDialog()
    End Sub

    Private Sub FormNetwork_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dgCellStyle As New DataGridViewCellStyle

        Me.Text = "ADIS16000 Network Control"

        'operational status
        LabelBusy.Visible = False
        dg1.Columns(0).Width = 60
        dg1.Columns(1).Width = 60

        'DataGridView adjustments
        dg1.Rows.Add()
        ' Together with the Add above, this makes seven rows: row 0 for labels and rows 1 to 6 for
        ' sensors, so a row index equals the sensor number passed to the control object.
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()
        dg1.Rows.Add()

        ' Mono's DataGridView does not fill in the colors and font that a new style leaves unset.
        dgCellStyle.ApplyStyle(dg1.DefaultCellStyle)
        dgCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dg1.DefaultCellStyle = dgCellStyle
        dg1.ColumnHeadersVisible = False
        dg1.ColumnHeadersVisible = False
        dg1.RowHeadersVisible = False
        dg1.AllowUserToAddRows = False
        dg1.AllowUserToDeleteRows = False
        dg1.AllowUserToResizeRows = False
        dg1.ClearSelection()

        ' Column 0 holds sensor numbers and column 1 holds status. The value "na" marks a sensor
        ' as not on the network, and the button handlers test for it.
        dg1(0, 0).Value = "Sensor #"
        dg1(1, 0).Value = "Status"
        dg1(0, 1).Value = "1"
        dg1(0, 2).Value = "2"
        dg1(0, 3).Value = "3"
        dg1(0, 4).Value = "4"
        dg1(0, 5).Value = "5"
        dg1(0, 6).Value = "6"
        dg1(1, 1).Value = "na"
        dg1(1, 2).Value = "na"
        dg1(1, 3).Value = "na"
        dg1(1, 4).Value = "na"
        dg1(1, 5).Value = "na"
        dg1(1, 6).Value = "na"

        'Adjust form
        dg1.Height = 157 'size 7 rows

        dgUpdate()
    End Sub

    Private Sub ButtonDetectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDetectAll.Click
        Dim tmpSen As Integer

        ' The search may change the selected sensor, so it is saved here and restored once the
        ' search ends.
        tmpSen = DUTcommand.SensorSelected
        Call disableUinput()
        Call labelBusyShow("Searching for sensors.")
        DUTcommand.SensorDetectAll()
        LabelBusy.Visible = False
        Call dgUpdate()
        Call enableUinput()
        DUTcommand.SensorSelected = tmpSen
    End Sub

    Private Sub ButtonAddSensor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAddSensor.Click
        Dim ms As String

        ' The current row index is the sensor number. A sensor is added only when its status is
        ' "na"; otherwise the user is told it is already active.
        If dg1.Item(1, dg1.CurrentRow.Index).Value Is "na" Then
            Call disableUinput()
            Call labelBusyShow("Adding sensor ( " + dg1.CurrentRow.Index.ToString + " )")
            DUTcommand.SensorAdd(dg1.CurrentRow.Index)
            LabelBusy.Visible = False
            Call dgUpdate()
            Call enableUinput()
        Else
            ms = "Sensor # ( " + dg1.CurrentRow.Index.ToString + " ) is already active."
            Call smBox.show(ms)
        End If
    End Sub

    Private Sub ButtonRemoveSensorPreserveID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveSensorPreserveID.Click
        Dim ms As String

        If dg1.Item(1, dg1.CurrentRow.Index).Value Is "na" Then
            ms = "Sensor # ( " + dg1.CurrentRow.Index.ToString + " ) is Not on the Network."
            Call smBox.show(ms)
        Else
            Call disableUinput()
            Call labelBusyShow("Removing sensor ( " + dg1.CurrentRow.Index.ToString + " )")
            DUTcommand.SensorRemovePreserveID(dg1.CurrentRow.Index)
            System.Threading.Thread.Sleep(500)
            LabelBusy.Visible = False
            Call dgUpdate()
            Call enableUinput()

        End If

    End Sub

    Private Sub ButtonRemoveSensor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRemoveSensor.Click
        Dim ms As String

        ' Unlike the PreserveID handler, this erases the sensor's network ID; it also refuses rows
        ' whose status is "na".
        If dg1.Item(1, dg1.CurrentRow.Index).Value Is "na" Then
            ms = "Sensor # ( " + dg1.CurrentRow.Index.ToString + " ) is Not on the Network."
            Call smBox.show(ms)
        Else
            Call disableUinput()
            Call labelBusyShow("Erasing sensor net ID ( " + dg1.CurrentRow.Index.ToString + " )")
            DUTcommand.SensorEraseNetID(dg1.CurrentRow.Index)
            System.Threading.Thread.Sleep(500)
            LabelBusy.Visible = False
            Call dgUpdate()
            Call enableUinput()
        End If
    End Sub

    ''' <summary>
    ''' Refresh paints the label at once, because the device call that follows blocks the UI thread
    ''' and no repaint would occur until it returns.
    ''' </summary>
    Private Sub labelBusyShow(ByVal mstr As String)
        LabelBusy.Text = mstr
        LabelBusy.BackColor = Color.Yellow
        LabelBusy.Visible = True
        Me.Refresh()
    End Sub

    Public Sub dgUpdate()
        Dim x As Integer

        ' Each row is reset to "na" and then set to "Active" only if IsActive(x) is true. For
        ' example, with only sensor 3 active, row 3 reads "Active" and rows 1, 2, 4, 5 and 6 read
        ' "na".
        For x = 1 To 6
            dg1.Item(1, x).Value = "na"
            If DUTcommand.SensorsOnNetwork.IsActive(x) Then
                dg1.Item(1, x).Value = "Active"
            End If
        Next
        dg1.ClearSelection()
        ' Leaves a sensor row current rather than label row 0.
        dg1.CurrentCell = dg1.Item(1, 2)
    End Sub

    Private Sub disableUinput()
        ButtonAddSensor.Enabled = False
        ButtonDetectAll.Enabled = False
        ButtonRemoveSensorPreserveID.Enabled = False
        ButtonRemoveSensor.Enabled = False
        Me.Refresh()
    End Sub

    Private Sub enableUinput()
        LabelBusy.Hide()
        ButtonAddSensor.Enabled = True
        ButtonDetectAll.Enabled = True
        ButtonRemoveSensorPreserveID.Enabled = True
        ButtonRemoveSensor.Enabled = True
        Me.Refresh()
        Application.DoEvents()
    End Sub

    Private Sub dg1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellClick
        ' Row 0 is the label row, not a sensor, so the current row moves to sensor 1.
        If dg1.CurrentRow.Index = 0 Then
            dg1.ClearSelection()
            dg1.CurrentCell = dg1.Item(1, 1)
        End If
    End Sub

    ''' <summary>
    ''' Double clicks get the same redirect away from the label row as single clicks.
    ''' </summary>
    Private Sub dg1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dg1.CellMouseDoubleClick
        If dg1.CurrentRow.Index = 0 Then
            dg1.ClearSelection()
            dg1.CurrentCell = dg1.Item(1, 1)
        End If
    End Sub

    Private Sub ButtonChangeChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonChangeChannel.Click
        ' This form receives the control object through a property, while the search form takes it
        ' as a ShowDialog argument.
        FormNetworkChannel.DutCon = DUTcommand
        FormNetworkChannel.ShowDialog()
    End Sub

    Private Sub ButtonSearchChannels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSearchChannels.Click
        FormNetworkSearch.ShowDialog(DUTcommand)
    End Sub

    ''' <summary>
    ''' A small modal message box, built once per FormNetwork and reused; each show call lays its
    ''' controls out again.
    ''' </summary>
    Private Class superMessageBox
        Private mf As New Form
        Private lbl As New Label
        Private bt As New Button

        Private Sub Bt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            mf.Close()
        End Sub

        Public Sub show(ByVal mstr As String)
            ' Removing before adding keeps exactly one Click handler across repeated calls, since
            ' RemoveHandler does nothing when the handler is not attached.
            RemoveHandler bt.Click, AddressOf Bt_Click
            AddHandler bt.Click, AddressOf Bt_Click
            mf.Icon = My.Resources.Analog
            mf.MaximizeBox = False
            mf.MinimizeBox = False
            mf.Text = "ADIS16000 Network"
            mf.StartPosition = FormStartPosition.CenterParent
            mf.Height = 200
            mf.Width = 270
            mf.Controls.Add(lbl)
            lbl.TextAlign = ContentAlignment.MiddleCenter
            lbl.Top = 5
            lbl.Left = 5
            ' With a 270 by 200 form, the label is 244 wide and 140 minus the button height tall.
            ' Its bottom edge is then 5 pixels above the button top set below.
            lbl.Width = mf.Width - 26
            lbl.Height = mf.Height - bt.Height - 60
            lbl.BorderStyle = BorderStyle.None
            lbl.Text = mstr

            mf.Controls.Add(bt)
            bt.Top = mf.Height - bt.Height - 50
            ' The button is centered on the form's outer width; the division yields a Double that
            ' is converted to an Integer on assignment.
            bt.Left = (mf.Width / 2) - (bt.Width / 2)
            bt.Text = "OK"
            mf.Refresh()
            ' A form closed after ShowDialog is hidden rather than disposed, which lets the same
            ' mf be shown again on the next call.
            mf.ShowDialog()
        End Sub
    End Class
End Class
