''' <summary>
''' The helpers in ゆーてぃりてぃ that the converters and the window rest on.
''' </summary>
Public Class ゆーてぃりてぃテスト
    <Fact>
    Public Sub カーソル位置()
        Using フォーム As New Form, Box As New TextBox
            Box.Multiline = True
            フォーム.Controls.Add(Box)
            フォーム.Show()
            ' Characters: a0 b1 CR2 LF3 c4 d5 e6 f7, so index 7 falls on row 1, column 3, and the
            ' row begins at index 4.
            Box.Text = "ab" & vbCrLf & "cdef"
            Box.SelectionStart = 7
            Assert.Equal(1, カーソル位置を取得_X(Box))
            Assert.Equal(3, カーソル位置を取得_Y(Box))
            Assert.Equal(4, ラインインデックスを取得(Box))
        End Using
    End Sub

    <Fact>
    Public Sub 桁の読み書き()
        ' Digit 0 is the most significant hex digit: digit 0 of 0x12345678 is 1, and digit 7 is 8.
        Assert.Equal(1UL, GetFlag(&H12345678UL, 0))
        Assert.Equal(8UL, GetFlag(&H12345678UL, 7))
        Assert.Equal(&HA2345678UL, SetFlag(&H12345678UL, 0, &HA))
        Assert.Equal(&H123A5678UL, SetFlag(&H12345678UL, 3, &HA))
        ' With False the input is read as 0x hex and returned in &H form; with True the string is
        ' handled digit by digit, and a non-decimal replacement "A" leaves it unchanged.
        Assert.Equal("&H12F45678", SetFlagString("0x12345678", 2, "F", False))
        Assert.Equal("19345", SetFlagString("12345", 1, "9", True))
        Assert.Equal("12345", SetFlagString("12345", 1, "A", True))
    End Sub

    <Fact>
    Public Sub LimitCutの範囲()
        ' False clamps to the nearest end of the range; True wraps around, so above the top gives
        ' the bottom and below the bottom gives the top.
        Assert.Equal(3, CInt(LimitCut(5, 0, 3, False)))
        Assert.Equal(0, CInt(LimitCut(-1, 0, 3, False)))
        Assert.Equal(0, CInt(LimitCut(4, 0, 3, True)))
        Assert.Equal(3, CInt(LimitCut(-1, 0, 3, True)))
    End Sub

    <Fact>
    Public Sub 値と文字の変換()
        ' False reads the bytes little-endian and True big-endian, so both arrays give 0x1234.
        Assert.Equal(&H1234L, CLng(配列を値に変換(New Byte() {&H34, &H12}, 0, 2, False)))
        Assert.Equal(&H1234L, CLng(配列を値に変換(New Byte() {&H12, &H34}, 0, 2, True)))
        Assert.Equal(1L, Check_16進数("1A2B"))
        Assert.Equal(0L, Check_16進数("XYZ"))
        Assert.Equal(&H1AL, C言語0x変換("0x1A"))
        Assert.Equal(0L, C言語0x変換("zz"))
        ' Joins the items from index 1 on, each followed by a space, and returns the fallback when
        ' that leaves none.
        Assert.Equal("b c ", 配列を文字に変換(New String() {"a", "b", "c"}, 1, "なし"))
        Assert.Equal("なし", 配列を文字に変換(New String() {"a"}, 1, "なし"))
    End Sub
End Class
