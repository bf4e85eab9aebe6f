''' <summary>
''' Scans the wireless network channels 0 to 50 for sensors with assigned IDs and shows the results
''' in a grid with one row per channel. Column 0 marks the channel being scanned, column 1 holds the
''' channel number, and columns 2 to 7 hold sensor IDs 1 to 6. ShowDialog stores the command object
''' and fills the grid, then Start runs searchloop. For each channel, searchloop calls setChannel to
''' write the device registers, asks the command object to detect sensors, and then waits in
''' waitForUserInput. The shared fields channelNum, SearchInProgress and allowFormClose let a Pause
''' or a form close stop the loop between channels, and let a later Resume continue from the next
''' channel.
''' </summary>
Public Class FormNetworkSearch
    ''' <summary>
    ''' Command object passed to ShowDialog; searchloop needs it, so ShowDialog must run before a
    ''' search starts.
    ''' </summary>
    Private DUTcommand As adisVibeControlBase
    Private SearchInProgress As Boolean = False
    Private allowFormClose As Boolean = True
    ''' <summary>
    ''' Set once a search starts, so that closing the form reports which channel the device was left
    ''' on.
    ''' </summary>
    Private channelChanged As Boolean = False
    ''' <summary>
    ''' Index of the next channel to scan; it keeps its value across Pause so that Resume continues
    ''' from there.
    ''' </summary>
    Private channelNum As Integer = 0
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Overloads Sub ShowDialog(ByVal Dutcmd As adisVibeControlBase)
        DUTcommand = Dutcmd
        Me.Owner = FormNetwork ' so it sticks out on a different form and no lost in the background
        Me.LabelSearching.Visible = False
        Me.label1.Text = "This process will search all channels (0 - 50) for sensors" & _
                        " which have been assigned an ID." & vbCrLf & _
                        "The process requires 15 minutes to complete." & _
                        vbCrLf & vbCrLf & _
                        "You can Pause the process when the pause button is enabled after each 12 sec. channel scan."
        Me.ButtonPause.Enabled = False
        Me.ButtonStart.Text = "Start"
        channelChanged = False
        channelNum = 0
        DataGridView1.Rows.Clear()
        DataGridView1.Rows.Add(51)
        Dim DUTch As Integer
        For DUTch = 0 To 50
            DataGridView1.Item(1, DUTch).Value = DUTch
        Next
        DataGridView1.ClearSelection()
        ' The form is modal, so the lines after this run only once the dialog has closed.
        MyBase.ShowDialog()
        Me.Top = FormNetwork.Top - 200
    End Sub

 
    Private Sub ButtonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStart.Click
        searchloop()
    End Sub
    ' exit with  FormNetworkSearch.SearchInProgress = False
    Public Sub searchloop()
        ' After a completed scan (channelNum = 51), the next Start begins again at channel 0 with
        ' an empty grid.
        If channelNum > 50 Then
            channelNum = 0
            clearAllCellData()
        End If
        ' start search
        Dim searchSensorId As Integer
        Dim originalSensorNum As Integer
        ' The detect calls can change the selected sensor, so the original selection is saved here
        ' and restored after the loop.
        originalSensorNum = DUTcommand.SensorSelected
        Me.ButtonStart.Text = "Resume"
        Me.ButtonStart.Enabled = False
        Me.LabelSearching.BackColor = Color.Yellow
        Me.LabelSearching.Text = "Searching..."
        Me.LabelSearching.Visible = True
        SearchInProgress = True
        channelChanged = True
        ' A Resume keeps the results of the channels already scanned.
        If channelNum = 0 Then clearAllCellData()

        While SearchInProgress And channelNum < 51
            ' Lets Pause and close clicks be handled between channels, because the loop runs on
            ' the UI thread.
            Application.DoEvents()
            ' set channel to DUTch
            DataGridView1.Item(0, channelNum).Value = "-->"
            ' highlight sensor to search
            DataGridView1.ClearSelection()
            DataGridView1.Item(0, channelNum).Selected = True
            ' Scrolls so the current row is the twelfth visible row once the scan passes channel
            ' 10. For example, channel 15 makes row 4 the top row.
            If (channelNum - 11) > -1 Then
                DataGridView1.FirstDisplayedScrollingRowIndex() = channelNum - 11
            End If
            DataGridView1.Refresh()
            setChannel(channelNum)
            DUTcommand.SensorDetectAll()
            For searchSensorId = 1 To 6
                ' are there any sensors active
                If DUTcommand.SensorsOnNetwork.IsActive(searchSensorId) Then
                    ' Sensor ID n goes in column n + 1, so ID 1 lands in column 2 and ID 6 in
                    ' column 7.
                    DataGridView1.Item(searchSensorId + 1, channelNum).Value = searchSensorId
                    DataGridView1.Item(searchSensorId + 1, channelNum).Style.BackColor = Color.LightGreen
                Else
                    DataGridView1.Item(searchSensorId + 1, channelNum).Value = "na"
                End If
            Next
            DataGridView1.Item(0, channelNum).Value = " "
            DataGridView1.Refresh()
            ' Advanced before the wait, so a Pause here makes Resume start at the next channel
            ' rather than rescanning this one.
            channelNum += 1
            waitForUserInput()
        End While
        Me.ButtonStart.Enabled = True
        'reset the original sensor selection
        DUTcommand.SensorSelected = originalSensorNum

        Me.LabelSearching.BackColor = Color.White
        Me.LabelSearching.Text = "Search paused."
        If channelNum > 50 Then
            Me.LabelSearching.Text = "Search Completed."
            Me.ButtonStart.Text = "Start"
        End If
    End Sub

    Public Sub setChannel(ByVal channelNum As Integer)
        Dim TX_POWER_CTRL_16kRegisterValue As UInt32 = 0 '0 = rx, 1 = tx
        Dim TX_enable As UInt32 = 0 ' enable 
        Dim newTxCntrl As UInt32 = 0 ' new TX_POWER_CTRL_16K value
        ' The closing handler cancels any close while this flag is False, so the register writes
        ' below are not cut off.
        allowFormClose = False 'do not allow form to close until Write is completed
        If channelNum > 50 Then
            MsgBox("ERROR, chanelNumber > 50; sub writeChannel", MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' new word = old word with new bits set
        '-----------------------------------------------------------------------

        ' tx and enable do not change
        TX_POWER_CTRL_16kRegisterValue = Dut.ReadUnsigned(Reg("TX_POWER_CTRL_16K"))
        ' Keeps only the low five bits of the register (mask 31), which are carried over
        ' unchanged.
        TX_enable = TX_POWER_CTRL_16kRegisterValue And 31
        'channel setting 
        newTxCntrl = channelNum * 256.0 ' set the channel with the channelNum
        newTxCntrl = newTxCntrl Or TX_enable

        ' write the new value; enable this channel of the DUT
        System.Threading.Thread.Sleep(10)
        Dut.WriteUnsigned(Reg("TX_POWER_CTRL_16K"), newTxCntrl)
        ' COMMAND_16K is written with 64 and then 128, with a 500 ms wait after each, before
        ' control returns to searchloop for sensor detection.
        Dut.WriteUnsigned(Reg("COMMAND_16K"), 64UI)

        ' allow extra time for command to work - 125 ms command average
        System.Threading.Thread.Sleep(500)
        Dut.WriteUnsigned(Reg("COMMAND_16K"), 128UI)
        System.Threading.Thread.Sleep(500)
        allowFormClose = True
    End Sub
    Private Function GetChannelNumber() As UInt32
        Dim TX_POWER_CTRL_16kRegisterValue As UInt32 = 0 '0 = rx, 1 = tx
        Dim channelnumber As UInt32 = 0
        Try
            TX_POWER_CTRL_16kRegisterValue = Dut.ReadUnsigned(Reg("TX_POWER_CTRL_16K"))
            ' Mask 16128 keeps bits 8 to 13, and dividing by 256 shifts them down. For example,
            ' 773 And 16128 = 768, and 768 / 256 = 3.
            channelnumber = (TX_POWER_CTRL_16kRegisterValue And 16128) / 256
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Critical)
        End Try
        ' If the read throws, the message is shown and the function returns 0.
        Return CUInt(channelnumber)
    End Function


    Private Sub ButtonPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPause.Click
        ' Clears the flag that both waitForUserInput and the searchloop While condition check, so
        ' the search stops after the current channel.
        SearchInProgress = False
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Pumps messages until either Timer1 ticks or Pause clears SearchInProgress. This gives the
    ''' user a window after each channel in which Pause is enabled.
    ''' </summary>
    Public Sub waitForUserInput()
        Timer1.Enabled = True
        Me.ButtonPause.Enabled = True
        Do While Timer1.Enabled
            Threading.Thread.Sleep(1)
            Application.DoEvents()
            If SearchInProgress = False Then Timer1.Enabled = False
        Loop
        Me.ButtonPause.Enabled = False
    End Sub

    Private Sub DataGridView1_CellLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellLeave
        'stop highlighting
        DataGridView1.ClearSelection()
    End Sub

    Private Sub DataGridView1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGridView1.Click
        DataGridView1.ClearSelection()
    End Sub
    ''' <summary>
    ''' Blanks all 8 columns of all 51 rows and resets their colour, then writes the channel number
    ''' back into column 1.
    ''' </summary>
    Private Sub clearAllCellData()
        Dim dgv_row As Integer
        Dim dgv_col As Integer
        For dgv_row = 0 To 50
            For dgv_col = 0 To 7
                DataGridView1.Item(dgv_col, dgv_row).Value = " "
                DataGridView1.Item(dgv_col, dgv_row).Style.BackColor = Color.White
                If dgv_col = 1 Then
                    DataGridView1.Item(dgv_col, dgv_row).Value = dgv_row.ToString
                End If
            Next
        Next
        DataGridView1.FirstDisplayedScrollingRowIndex() = 0
        DataGridView1.Refresh()
    End Sub
    Private Sub FormNetworkSearch_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Holds the form open while setChannel is writing registers.
        If allowFormClose = False Then
            e.Cancel = True
            Exit Sub
        End If
        SearchInProgress = False
        Me.LabelSearching.BackColor = Color.White
        Me.LabelSearching.Text = "Search Paused"
        If channelChanged Then
            Dim mytxt As String = ""
            ' channelNum has already been advanced past the last channel scanned. For example,
            ' after scanning channels 0 to 4, channelNum is 5 and the message shows 4.
            mytxt = "The adis16000 channel has been set to ( " & (channelNum - 1).ToString & " )" & vbNewLine & vbNewLine
            mytxt = mytxt & "    Use the Set Channel Function in the Network Form to change the setting."
            MsgBox(mytxt, MsgBoxStyle.Exclamation)
            FormNetwork.dgUpdate()
        End If


    End Sub
 
    ''' <summary>
    ''' Ending the wait here lets waitForUserInput return, so searchloop moves to the next channel.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'pause the sample for three seconds
        Timer1.Enabled = False
    End Sub

End Class
