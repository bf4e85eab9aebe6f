''' <summary>
''' The connected device's alarm limits, a row for each sample rate option (0-3) and alarm level
''' (1-6), and its alarm status words. Write sends the grid back to the device.
''' </summary>
Public Class FormAlarms
    Inherits Form

    ' Late bound: adis16227control shadows the alarm methods.
    Private ReadOnly DUTcommand As Object
    ''' <summary>
    ''' Set only for adis16227control: it adds the Z1 and Z2 columns, and it makes the Load and
    ''' Write handlers use cells 8 and 9. Both handlers depend on the column order built here.
    ''' </summary>
    Private ReadOnly hasZ As Boolean
    Friend ReadOnly gridLimits As New DataGridView
    Friend ReadOnly ButtonWrite As New Button
    Friend ReadOnly LabelStatus As New Label

    Public Sub New(ByVal device As Object)
        DUTcommand = device
        hasZ = TypeOf device Is adis16227control
        Text = "Alarms"
        ClientSize = New Size(660, 420)
        StartPosition = FormStartPosition.CenterParent

        LabelStatus.SetBounds(12, 12, 500, 20)
        ButtonWrite.SetBounds(570, 8, 75, 23)
        ButtonWrite.Text = "Write"
        gridLimits.SetBounds(12, 40, 636, 368)
        gridLimits.AllowUserToAddRows = False
        gridLimits.RowHeadersVisible = False
        Dim headers As New List(Of String)(New String() {"Rate option", "Level", "Freq low", "Freq high", "X1", "X2", "Y1", "Y2"})
        If hasZ Then headers.AddRange(New String() {"Z1", "Z2"})
        For Each header In headers
            ' Add returns the new column's index, and that index is used to set the width. The
            ' column name is the header without spaces, so "Freq low" becomes "Freqlow".
            gridLimits.Columns(gridLimits.Columns.Add(header.Replace(" ", ""), header)).Width = 62
        Next
        ' The rate option and level columns only label the rows. ButtonWrite_Click finds each row
        ' by its position, not by these values.
        gridLimits.Columns(0).ReadOnly = True
        gridLimits.Columns(1).ReadOnly = True
        Controls.AddRange(New Control() {LabelStatus, ButtonWrite, gridLimits})
        AddHandler Load, AddressOf FormAlarms_Load
        AddHandler ButtonWrite.Click, AddressOf ButtonWrite_Click
    End Sub

    Private Sub FormAlarms_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' The returned array is indexed by rate option and needs entries 0 to 3. Index 0 of each
        ' limit array is never shown.
        Dim limits As AlarmsClass.LsbValuesArray() = DUTcommand.AlarmsReadAll()
        For option_ As Integer = 0 To 3
            For level As Integer = 1 To 6
                Dim l As AlarmsClass.LsbValuesArray = limits(option_)
                ' Rows are added option by option, 6 levels each, giving 24 rows: option 2, level
                ' 3 becomes row 2*6+2 = 14.
                Dim row As New List(Of Object)(New Object() {option_, level, l.frequencyLow(level), l.frequencyHigh(level), l.X1(level), l.X2(level), l.Y1(level), l.Y2(level)})
                If hasZ Then row.AddRange(New Object() {l.Z1(level), l.Z2(level)})
                gridLimits.Rows.Add(row.ToArray())
            Next
        Next
        Dim status As List(Of UInt32) = DUTcommand.AlarmStatusRead()
        Dim axes As String() = {"X", "Y", "Z"}
        ' Status word i is labelled by axes(i) and shown as four hex digits, so a first word of 5
        ' shows as "X: 0x0005".
        LabelStatus.Text = "Alarm status  " & String.Join("  ", status.Select(Function(word, i) axes(i) & ": 0x" & word.ToString("X4")))
    End Sub

    Private Sub ButtonWrite_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim limits(3) As AlarmsClass.LsbValuesArray
        For option_ As Integer = 0 To 3
            limits(option_) = New AlarmsClass.LsbValuesArray
            For level As Integer = 1 To 6
                ' This index matches the load order, so option 1, level 1 is row 6. The grid rows
                ' must stay in that order.
                Dim cells As DataGridViewCellCollection = gridLimits.Rows(option_ * 6 + level - 1).Cells
                Dim l As AlarmsClass.LsbValuesArray = limits(option_)
                ' CUInt converts the edited cell text. Text that isn't a number, or a negative
                ' number, throws before AlarmsWrite is reached, so nothing is sent.
                l.frequencyLow(level) = CUInt(cells(2).Value)
                l.frequencyHigh(level) = CUInt(cells(3).Value)
                l.X1(level) = CUInt(cells(4).Value)
                l.X2(level) = CUInt(cells(5).Value)
                l.Y1(level) = CUInt(cells(6).Value)
                l.Y2(level) = CUInt(cells(7).Value)
                If hasZ Then
                    l.Z1(level) = CUInt(cells(8).Value)
                    l.Z2(level) = CUInt(cells(9).Value)
                End If
            Next
        Next
        ' All four rate options go to the device in one call. Without Z columns, the Z arrays are
        ' sent as zeros.
        DUTcommand.AlarmsWrite(limits)
    End Sub
End Class
