''' <summary>
''' Each job through the main window, as a user runs it: text in the code box, a button pressed,
''' the result box read.
''' </summary>
Public Class ウィンドウテスト
    ''' <summary>
    ''' Each call builds and shows a fresh window, so no text carries over between tests, and Using
    ''' disposes it after the result is read.
    ''' </summary>
    Private Shared Function ボタンで変換(入力 As String, ボタン As Func(Of メインフォーム, Button)) As String
        Using フォーム As New メインフォーム
            フォーム.Show()
            フォーム.コードボックス.Text = 入力
            ボタン(フォーム).PerformClick()
            Return フォーム.結果ボックス.Text
        End Using
    End Function

    <Fact>
    Public Sub CWC2PMEボタン()
        ' The _C0 name line becomes _CN0 with a trailing space, and the 2-type write becomes a
        ' 32-bit _NWR.
        Assert.Equal(行("_CN0 Infinite HP ", "_NWR 0x80000000 0x00012345 0x0000270F"),
                     ボタンで変換("_C0 Infinite HP" & vbCrLf & "_L 0x20012345 0x0000270F", Function(F) F.CWC2PMEボタン))
    End Sub

    <Fact>
    Public Sub CWC2PARボタン()
        ' For PAR the name line keeps _C0, and the address 0x12345 appears as 0x08812345.
        Assert.Equal(行("_C0 Infinite HP ", "_M 0x08812345 0x0000270F"),
                     ボタンで変換("_C0 Infinite HP" & vbCrLf & "_L 0x20012345 0x0000270F", Function(F) F.CWC2PARボタン))
    End Sub

    <Fact>
    Public Sub PSPAR2PMEボタン()
        ' A line that is not code is copied through; the 8-type line becomes a 16-bit write.
        Assert.Equal(行("Max money", "_NWR 0x40000000 0x00012345 0x0000270F"),
                     ボタンで変換("Max money" & vbCrLf & "80012345 270F", Function(F) F.PSPAR2PMEボタン))
    End Sub

    <Fact>
    Public Sub PMEtanボタン()
        一時フォルダで実行(
            Sub()
                Using フォーム As New メインフォーム
                    フォーム.Show()
                    フォーム.結果ボックス.Text = "_S ULJS-00001" & vbCrLf & "_G Game" & vbCrLf & "_CN0 x" & vbCrLf & "_NWR 0x20000000 0x00012345 0x00000063"
                    メッセージを閉じて実行(AddressOf フォーム.PMEtanボタン.PerformClick)
                End Using
                ' The _S line names the file and the _G line is left out, so only the cheat lines
                ' and _END are written.
                Assert.Equal(行("_CN0 x", "_NWR 0x20000000 0x00012345 0x00000063", "_END"),
                             IO.File.ReadAllText("code/cwc_conv/ULJS-00001.txt"))
            End Sub)
    End Sub

    <Fact>
    Public Sub カーソル位置ラベル()
        Using フォーム As New メインフォーム
            フォーム.Show()
            フォーム.コードボックス.Text = "ab" & vbCrLf & "cdef" & vbCrLf & "ghi"
            フォーム.コードボックス.SelectionStart = 11
            'キー入力でカーソルが動いたときと同じ経路で表示を更新する
            GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(フォーム.コードボックス, {New KeyEventArgs(Keys.Right)})
            ' Index 11 falls just after "g" on the third row, so the row and column shown are 3
            ' and 2.
            Assert.Equal("3行 2列", フォーム.カーソル位置ラベル.Text)
        End Using
    End Sub
End Class
