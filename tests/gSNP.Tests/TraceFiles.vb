Imports System.IO
Imports System.Reflection

''' <summary>
''' Writes small trace files of each kind from a known sequence, one clean peak per base, and
''' reaches the forms' private members.
''' </summary>
Public Module TraceFiles

    ''' <summary>
    ''' Peaks stand Spacing samples apart after Lead samples of baseline, so base k peaks at scan 40
    ''' + 12k.
    ''' </summary>
    Public Const Spacing As Integer = 12
    Public Const Lead As Integer = 40

    ''' <summary>
    ''' Rows T, G, C, A as the program holds them. A pair in brackets, such as [AG], is a mixed
    ''' base whose second peak is 0.7 of the first. Peaks of row 0 move by tShift samples.
    ''' </summary>
    Public Function Trace(ByVal seq As String, Optional ByVal tShift As Integer = 0) As Integer(,)
        Dim bases As New List(Of String)
        Dim i As Integer = 0
        While i < seq.Length
            If seq(i) = "["c Then
                ' A bracketed pair takes four characters, the brackets and two letters, and
                ' becomes one base with two letters.
                bases.Add(seq.Substring(i + 1, 2)) : i += 4
            Else
                bases.Add(seq(i).ToString) : i += 1
            End If
        End While
        ' 160 samples of baseline follow the last peak, so "ACGTAC" gives 40 + 6 × 12 + 160 = 272
        ' samples.
        Dim n As Integer = Lead + bases.Count * Spacing + 160
        Dim data(3, n - 1) As Integer
        For k As Integer = 0 To bases.Count - 1
            Dim height As Integer = 1000
            For Each letter As Char In bases(k)
                Dim row As Integer = "TGCA".IndexOf(letter)
                Dim centre As Integer = Lead + k * Spacing + If(row = 0, tShift, 0)
                For s As Integer = -6 To 6
                    ' Each peak is a Gaussian over 13 samples: 1000 at the centre, about 368 two
                    ' samples away and almost nothing at six. Values are added, so samples that
                    ' two peaks share hold their sum.
                    data(row, centre + s) += CInt(height * Math.Exp(-s * s / 4.0))
                Next
                height = 700
            Next
        Next
        Return data
    End Function

    Private Sub BE(ByVal w As BinaryWriter, ByVal v As Long, ByVal n As Integer)
        ' Writes the low n bytes of v, most significant first; v = 128 with n = 4 gives 00 00 00
        ' 80.
        For k As Integer = n - 1 To 0 Step -1
            w.Write(CByte((v >> (8 * k)) And &HFF))
        Next
    End Sub

    Public Sub WriteScf(ByVal path As String, ByVal data(,) As Integer, ByVal version As String)
        Dim n As Integer = data.GetLength(1)
        Using w As New BinaryWriter(File.Create(path))
            w.Write(Text.Encoding.ASCII.GetBytes(".scf"))
            ' The SCF header gives the sample count, a sample offset of 128 and zero for the other
            ' counts and offsets. The version and a sample size of 2 bytes follow, and 84 zero
            ' bytes pad the 44 bytes written up to 128.
            For Each v As Integer In {n, 128, 0, 0, 0, 0, 0, 0}
                BE(w, v, 4)
            Next
            w.Write(Text.Encoding.ASCII.GetBytes(version))
            BE(w, 2, 4)
            w.Write(New Byte(127 - 44) {})
            For c As Integer = 0 To 3
                For i As Integer = 0 To n - 1
                    ' The file keeps the channels in the order A, C, G, T, while the rows run T,
                    ' G, C, A.
                    Dim row As Integer = "TGCA".IndexOf("ACGT"(c))
                    If version < "3" Then
                        BE(w, data("TGCA".IndexOf("ACGT"((i * 4 + c) Mod 4)), (i * 4 + c) \ 4), 2)
                    Else
                        ' Second differences, wrapping at 16 bits.
                        Dim d As Integer = data(row, i) - 2 * If(i > 0, data(row, i - 1), 0) + If(i > 1, data(row, i - 2), 0)
                        ' Masking keeps the low 16 bits, so a negative difference is written in
                        ' two's complement; samples 0, 10, 30 are written as 0, 10, 10.
                        BE(w, d And &HFFFF, 2)
                    End If
                Next
                If version < "3" Then Exit For
            Next
            If version < "3" Then
                ' Version 2 samples are written from offset 128 as one A, C, G, T group per
                ' sample.
                w.Seek(128, SeekOrigin.Begin)
                For i As Integer = 0 To n - 1
                    For c As Integer = 0 To 3
                        BE(w, data("TGCA".IndexOf("ACGT"(c)), i), 2)
                    Next
                Next
            End If
        End Using
    End Sub

    ''' <summary>ABIF with DATA firstTag to firstTag + 3 in the order "GATC" that FWO_ names.</summary>
    Public Sub WriteAbif(ByVal path As String, ByVal data(,) As Integer, ByVal firstTag As Integer)
        Dim n As Integer = data.GetLength(1)
        Const order As String = "GATC"
        Using w As New BinaryWriter(File.Create(path))
            w.Write(Text.Encoding.ASCII.GetBytes("ABIF"))
            BE(w, 101, 2)
            w.Write(Text.Encoding.ASCII.GetBytes("tdir")) : BE(w, 1, 4) : BE(w, 1023, 2) : BE(w, 28, 2)
            ' The directory entry tells of five 28-byte entries, 140 bytes in all, at offset 128,
            ' so 94 zero bytes pad the 34 header bytes.
            BE(w, 5, 4) : BE(w, 5 * 28, 4) : BE(w, 128, 4) : BE(w, 0, 4)
            w.Write(New Byte(127 - 34) {})
            w.Write(Text.Encoding.ASCII.GetBytes("FWO_")) : BE(w, 1, 4) : BE(w, 2, 2) : BE(w, 1, 2)
            ' FWO_ keeps its four characters in the offset field itself, since its data fit in
            ' four bytes.
            BE(w, 4, 4) : BE(w, 4, 4) : w.Write(Text.Encoding.ASCII.GetBytes(order)) : BE(w, 0, 4)
            For c As Integer = 0 To 3
                w.Write(Text.Encoding.ASCII.GetBytes("DATA")) : BE(w, firstTag + c, 4) : BE(w, 4, 2) : BE(w, 2, 2)
                ' Each DATA entry lists n 2-byte values, whose block starts after the directory at
                ' 268 and follows the blocks of the channels before it.
                BE(w, n, 4) : BE(w, 2 * n, 4) : BE(w, 128 + 5 * 28 + c * 2 * n, 4) : BE(w, 0, 4)
            Next
            For c As Integer = 0 To 3
                For i As Integer = 0 To n - 1
                    BE(w, data("TGCA".IndexOf(order(c)), i), 2)
                Next
            Next
        End Using
    End Sub

    ''' <summary>MegaBace 20-byte records ending at the "BAR CODE" record (.rsd and .esd).</summary>
    Public Sub WriteRecords(ByVal path As String, ByVal data(,) As Integer)
        Using w As New BinaryWriter(File.Create(path))
            For i As Integer = 0 To data.GetLength(1) - 1
                ' Each record is 20 bytes: a zero, then the T, G, C and A values as little-endian
                ' 32-bit integers.
                w.Write(0)
                For row As Integer = 0 To 3
                    w.Write(data(row, i))
                Next
            Next
            ' The last record is 2 zero bytes, "BAR CODE" and 10 zero bytes, 20 bytes like the
            ' others.
            w.Write(New Byte() {0, 0}) : w.Write(Text.Encoding.ASCII.GetBytes("BAR CODE")) : w.Write(New Byte(9) {})
        End Using
    End Sub

    Public Function TempFile(ByVal extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & extension)
    End Function

    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        ' InvokeMember picks the overload by the number and types of args, so DrawPlot with seven
        ' or eight arguments reaches different methods; a Sub returns Nothing.
        Return target.GetType().InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static, Nothing, target, args)
    End Function

    Public Function GetField(ByVal target As Object, ByVal name As String) As Object
        ' Only non-public instance fields of the object's own type are found; for any other name
        ' GetField yields Nothing and the call then throws.
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    Public Function Sequence(ByVal frm As gSNP.Picture) As String
        Return CStr(CallPrivate(frm, "Get_Sequence", False))
    End Function

    ''' <summary>A Picture form with an .scf trace of seq loaded and drawn.</summary>
    Public Function Loaded(ByVal seq As String) As gSNP.Picture
        Dim frm As New gSNP.Picture
        Dim p As String = TempFile(".scf")
        WriteScf(p, Trace(seq), "3.00")
        SetField(frm, "strDataFile", p)
        Assert.Equal(1, CallPrivate(frm, "SCFOpen", p, False))
        Return frm
    End Function
End Module
