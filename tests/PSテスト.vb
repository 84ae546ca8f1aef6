''' <summary>
''' PSPAR2PME's rules, and the skip count of its conditional codes.
''' </summary>
Public Class PSテスト
    <Fact>
    Public Sub 末尾の条件コードは今の文だけを数える()
        ' The condition covers the single following line, hence the skip count of 1, and the
        ' 8-type line becomes a 16-bit _NWR.
        Dim 入力 As String = "D0012000 0005" & vbCrLf & "80012346 0001"
        Dim 期待 As String = 行("_CPY 0x40000000 0x00012000 0x00000000", "_TES 0x00000000 0x00000001 0x00000005", "_NWR 0x40000000 0x00012346 0x00000001")
        '起動直後と同じく、まだ一度も分割されていない行
        LS(2) = Nothing
        Assert.Equal(期待, PSPAR2PME(入力))
        ' A longer text runs between the two identical calls; the second assertion requires that
        ' it leave the skip count of 1 unchanged.
        PSPAR2PME("80012345 0001" & vbCrLf & "80012345 0001" & vbCrLf & "80012345 0001" & vbCrLf & "80012345 0001")
        Assert.Equal(期待, PSPAR2PME(入力))
    End Sub

    <Fact>
    Public Sub シリアルコード()
        Dim シリアル As String = "50000A02 0001" & vbCrLf & "30012346 00FF"
        ' The count 0x0A is stored less one as 9, the step 2 goes in the middle word, and the
        ' 3-type line under it becomes an 8-bit write.
        Dim 三行 As String = 行("_OFF 0x00100000 0x00000000 0x00000001", "_NWR 0x20000000 0x00012346 0x000000FF", "_MLS 0x00000000 0x00000002 0x00020009")
        Assert.Equal(三行, PSPAR2PME(シリアル))
        ' A condition in front counts the serial's three output lines.
        Assert.Equal(行("_CPY 0x40000000 0x00012000 0x00000000", "_TES 0x00000000 0x00000003 0x00000005") & 三行,
                     PSPAR2PME("D0012000 0005" & vbCrLf & シリアル))
        ' A serial followed by a 4-type line gives that line with 書式エラー appended.
        Assert.Equal(行("40012346 00FF書式エラー"), PSPAR2PME("50000A02 0001" & vbCrLf & "40012346 00FF"))
    End Sub

    <Fact>
    Public Sub コピーコード()
        ' The copy length 0x10 is written less one as 0x0F, from 0x12000 to 0x12346, and the
        ' condition's count of 3 spans all three lines.
        Assert.Equal(行("_CPY 0x40000000 0x00012000 0x00000000", "_TES 0x00000000 0x00000003 0x00000005", "_CPY 0x20000000 0x00012000 0x00000000", "_PST 0x20000000 0x00012346 0x00000000", "_MLS 0x00000000 0x00000001 0x0002000F"),
                     PSPAR2PME("D0012000 0005" & vbCrLf & "C2012000 0010" & vbCrLf & "80012346 0000"))
    End Sub

    <Fact>
    Public Sub 副種別Fの1型は1F領域へ書く()
        ' With sub-type F the 1-type line keeps its full address 0x1F800010 and becomes an 8-bit
        ' write.
        Assert.Equal(行("_CPY 0x40000000 0x00012000 0x00000000", "_TES 0x00000000 0x00000001 0x00000005", "_NWR 0x20000000 0x1F800010 0x00000012"),
                     PSPAR2PME("D0012000 0005" & vbCrLf & "1F800010 0012"))
    End Sub

    <Fact>
    Public Sub 非16進数の行はそのまま写す()
        Assert.Equal(行("XYZ 00FF"), PSPAR2PME("XYZ 00FF"))
    End Sub
End Class
