' STAND-IN: replaces the sensor maker's RegMapClasses library, which cannot be had here.
' Only the members that the program calls are present. Register maps and command lists load
' from plain comma-separated files (see the files in src/Data).
Imports System.IO

Namespace RegMapClasses

    ''' <summary>One register: where it lives and how its raw words turn into a value.</summary>
    Public Class RegClass
        Public Property Label As String
        Public Property Page As UInteger
        Public Property Address As UInteger
        Public Property IsTwosComp As Boolean
        Public Property Scale As Double = 1.0
    End Class

    ''' <summary>Registers by label. File lines: Label,Page,Address,IsTwosComp,Scale</summary>
    Public Class RegMapCollection
        Implements IEnumerable(Of RegClass)

        Private ReadOnly _list As New List(Of RegClass)
        Private ReadOnly _byLabel As New Dictionary(Of String, RegClass)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(ByVal fileName As String)
            For Each fields In DataFile.ReadRows(fileName)
                Dim r As New RegClass
                r.Label = fields(0)
                r.Page = CUInt(DataFile.ParseNumber(fields(1)))
                r.Address = CUInt(DataFile.ParseNumber(fields(2)))
                r.IsTwosComp = Boolean.Parse(fields(3))
                r.Scale = Double.Parse(fields(4), Globalization.CultureInfo.InvariantCulture)
                Add(r)
            Next
        End Sub

        Public Sub Add(ByVal reg As RegClass)
            _list.Add(reg)
            _byLabel(reg.Label) = reg
        End Sub

        Default Public ReadOnly Property Item(ByVal label As String) As RegClass
            Get
                Dim reg As RegClass = Nothing
                If Not _byLabel.TryGetValue(label, reg) Then
                    Throw New KeyNotFoundException("Register " & label & " is not in the register map.")
                End If
                Return reg
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of RegClass) Implements IEnumerable(Of RegClass).GetEnumerator
            Return _list.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>A named write: the bits of Mask in register RegLabel take Value.</summary>
    Public Class CommandClass
        Public Property Key As String
        Public Property RegLabel As String
        Public Property Mask As UInteger
        Public Property Value As UInteger
        Public Property Delay As Integer
    End Class

    ''' <summary>Commands by key. File lines: Key,RegLabel,Mask,Value,Delay</summary>
    Public Class CommandCollection
        Private ReadOnly _byKey As New Dictionary(Of String, CommandClass)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal fileName As String)
            For Each fields In DataFile.ReadRows(fileName)
                Dim c As New CommandClass
                c.Key = fields(0)
                c.RegLabel = fields(1)
                c.Mask = CUInt(DataFile.ParseNumber(fields(2)))
                c.Value = CUInt(DataFile.ParseNumber(fields(3)))
                c.Delay = CInt(DataFile.ParseNumber(fields(4)))
                _byKey(c.Key) = c
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As CommandClass
            Get
                Dim cmd As CommandClass = Nothing
                If Not _byKey.TryGetValue(key, cmd) Then
                    Throw New KeyNotFoundException("Command " & key & " is not in the command list.")
                End If
                Return cmd
            End Get
        End Property
    End Class

    ''' <summary>Reads the plain data files: one record a line, fields split by commas, # starts a comment.</summary>
    Public Module DataFile
        Public Function ReadRows(ByVal fileName As String) As List(Of String())
            Dim rows As New List(Of String())
            For Each line In File.ReadAllLines(fileName)
                Dim text As String = line.Split("#"c)(0).Trim()
                If text <> "" Then rows.Add(text.Split(","c).Select(Function(f) f.Trim()).ToArray())
            Next
            Return rows
        End Function

        ''' <summary>Decimal, or hexadecimal with a 0x prefix.</summary>
        Public Function ParseNumber(ByVal text As String) As Long
            text = text.Trim()
            If text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                Return Convert.ToInt64(text.Substring(2), 16)
            End If
            Return Long.Parse(text, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module
End Namespace
