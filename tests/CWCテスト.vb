''' <summary>
''' CWC2PME's multi-line codes with the skip counts that they give, and CWC2PAR's rules.
''' </summary>
Public Class CWCテスト
    ' Covers the next two lines with a 16-bit test, so its _TES count is that of those two lines.
    Private Const 二行の条件 As String = "_L 0xE0020005 0x00001000" & vbCrLf
    ''' <summary>
    ''' The {0,8:X8} slot is filled per test with the expected _TES skip count as eight hex digits,
    ''' e.g. 4 gives 0x00000004.
    ''' </summary>
    Private Const 二行の条件PME As String = "_CPY 0x40000000 0x00001000 0x00000000" & vbCrLf & "_TES 0x00000000 0x{0,8:X8} 0x00000005" & vbCrLf

    <Fact>
    Public Sub 二段ポインターの行数()
        ' The three pointer lines expand to four PME lines, and the skip count is 4, so the count
        ' follows the output lines: base 0x2000, offsets 4 and 8 from the third line's two words,
        ' then the final offset 0x10 for the write of 0x63.
        Assert.Equal(String.Format(二行の条件PME, 4) & 行("_PIN 0x80000000 0x00002000 0x00000000", "_PTR 0x80000000 0x00000004 0x00000000", "_PTR 0x80000000 0x00000008 0x00000000", "_PWR 0x20000000 0x00000010 0x00000063"),
                     CWC2PME(二行の条件 & "_L 0x60002000 0x00000063" & vbCrLf & "_L 0x00000002 0x00000010" & vbCrLf & "_L 0x20000004 0x20000008"))
    End Sub

    ''' <summary>
    ''' In each case below, the expected skip count equals the number of PME lines the covered code
    ''' expands to: 3 for serial and copy, 2 for add and pointer.
    ''' </summary>
    <Fact>
    Public Sub 複数行のコードと行数()
        ' 4-type serial: the count 5 is stored less one, the step of 2 words as 8 bytes.
        Assert.Equal(String.Format(二行の条件PME, 3) & 行("_OFF 0x00100000 0x00000000 0x00000001", "_NWR 0x80000000 0x00001000 0x0000000A", "_MLS 0x00000000 0x00000008 0x00020004"),
                     CWC2PME(二行の条件 & "_L 0x40001000 0x00050002" & vbCrLf & "_L 0x0000000A 0x00000001"))
        ' 5-type copy: the length 0x10 is written less one.
        Assert.Equal(String.Format(二行の条件PME, 3) & 行("_CPY 0x20000000 0x00001000 0x00000000", "_PST 0x20000000 0x00002000 0x00000000", "_MLS 0x00000000 0x00000001 0x0002000F"),
                     CWC2PME(二行の条件 & "_L 0x50001000 0x00000010" & vbCrLf & "_L 0x00002000 0x00000000"))
        ' 3-type 32-bit add: the amount comes on the next line.
        Assert.Equal(String.Format(二行の条件PME, 2) & 行("_CPY 0x80000000 0x00001000 0x00000064", "_PST 0x80000000 0x00001000 0x00000000"),
                     CWC2PME(二行の条件 & "_L 0x30500000 0x00001000" & vbCrLf & "_L 0x00000064 0x00000000"))
        ' Single-level pointer with a 16-bit write.
        Assert.Equal(String.Format(二行の条件PME, 2) & 行("_PIN 0x80000000 0x00001000 0x00000000", "_PWR 0x40000000 0x00000010 0x00000063"),
                     CWC2PME(二行の条件 & "_L 0x60001000 0x00000063" & vbCrLf & "_L 0x00010001 0x00000010"))
        ' 13-type test over a 3-type increment.
        Assert.Equal(行("_CPY 0x40000000 0x00001000 0x00000000", "_TES 0x00000000 0x00000002 0x00000005", "_CPY 0x20000000 0x00002000 0x00000005", "_PST 0x20000000 0x00002000 0x00000000"),
                     CWC2PME("_L 0xD0001000 0x00000005" & vbCrLf & "_L 0x30100005 0x00002000"))
        ' A 13-type line whose second word starts with 4 yields only the 変換不可 line, with no
        ' partial output.
        Assert.Equal(行("変換不可"), CWC2PME("_L 0xD0001000 0x40002000"))
    End Sub

    <Fact>
    Public Sub 奇数アドレスの8ビット条件()
        ' At the odd address 0x1001 the test reads the even word at 0x1000 (shown as 0x08801000),
        ' with the 0x42 value and the 0xFF mask shifted to the upper byte: 0x00FF4200.
        Assert.Equal(行("_M 0x98801000 0x00FF4200"), CWC2PAR("_L 0xE1010042 0x00001001"))
        Assert.Equal(行("_M 0x98801000 0x00FF4200"), CWC2PAR("_L 0xD0001001 0x20000042"))
        ' At the even address the mask sits high and the value low: 0xFF000042.
        Assert.Equal(行("_M 0x98801000 0xFF000042"), CWC2PAR("_L 0xD0001000 0x20000042"))
    End Sub

    <Fact>
    Public Sub 条件ブロックを閉じる()
        ' A 13-type test covers one line, so the 0xD0000000 terminator comes right after the first
        ' write.
        Assert.Equal(行("_M 0x98801000 0x00000005", "_M 0x28801000 0x00000001", "_M 0xD0000000 0x00000000", "_M 0x28801001 0x00000002"),
                     CWC2PAR("_L 0xD0001000 0x00000005" & vbCrLf & "_L 0x00001000 0x00000001" & vbCrLf & "_L 0x00001001 0x00000002"))
        ' The 14-type test covers two lines, so the terminator comes after both writes.
        Assert.Equal(行("_M 0x98801000 0x00000005", "_M 0x28801000 0x00000001", "_M 0x28801001 0x00000002", "_M 0xD0000000 0x00000000"),
                     CWC2PAR(二行の条件 & "_L 0x00001000 0x00000001" & vbCrLf & "_L 0x00001001 0x00000002"))
    End Sub

    <Fact>
    Public Sub PARの加減算とポインター()
        ' Subtracting 5 is written as a load, an add of 0xFFFFFFFB (0x100000000 − 5), a store back
        ' to 0x08801000 and a reset line.
        Assert.Equal(行("_M 0xDB000000 0x08801000", "_M 0xD4000000 0xFFFFFFFB", "_M 0xD8000000 0x08801000", "_M 0xD3000000 0x00000000"),
                     CWC2PAR("_L 0x30200005 0x00001000"))
        ' Each pointer level becomes a DC offset line followed by a B0 line; the final offset 0x10
        ' and the 8-bit write of 0x63 come last, then the reset and the block terminator.
        Assert.Equal(行("_M 0x68802000 0x00000000", "_M 0xB8802000 0x00000000", "_M 0xDC000000 0x00000004", "_M 0xB0000000 0x00000000", "_M 0xDC000000 0x00000008", "_M 0xB0000000 0x00000000", "_M 0xDC000000 0x00000010", "_M 0x20000000 0x00000063", "_M 0xD3000000 0x00000000", "_M 0xD0000000 0x00000000"),
                     CWC2PAR("_L 0x60002000 0x00000063" & vbCrLf & "_L 0x00000002 0x00000010" & vbCrLf & "_L 0x20000004 0x20000008"))
    End Sub

    <Fact>
    Public Sub PARに変換できないコード()
        Assert.Equal(行("変換不可"), CWC2PAR("_L 0x70001000 0x00000001"))
        ' Both notes join their text with a full-width space, and the last digit of the second
        ' word picks the variant: 1 gives the plain note, 3 the Joker one.
        Assert.Equal(行("変換不可　簡易パッドコード"), CWC2PAR("_L 0xD0000001 0x10000001"))
        Assert.Equal(行("変換不可　簡易パッドコードJoker"), CWC2PAR("_L 0xD0000001 0x30000001"))
    End Sub
End Class
