''' <summary>
''' Make_PMEtanCodeFile called directly, in a temporary working directory.
''' </summary>
Public Class PMEtanテスト
    ''' <summary>
    ''' The call goes through メッセージを閉じて実行 so that any modal message it opens is closed and the test
    ''' can go on.
    ''' </summary>
    Private Shared Sub 分割(入力 As String)
        メッセージを閉じて実行(Sub() Make_PMEtanCodeFile(入力))
    End Sub

    <Fact>
    Public Sub ShiftJISで名前ごとに書く()
        一時フォルダで実行(
            Sub()
                分割("_S A" & vbCrLf & "_CN0 無限体力" & vbCrLf & "_S B" & vbCrLf & "_CN0 y")
                ' Each _S line starts code/cwc_conv/<name>.txt, ending in _END; A's name text is
                ' Japanese, so it is read back as Shift-JIS, while B's ASCII text reads the same
                ' in the default encoding.
                Assert.Equal(行("_CN0 無限体力", "_END"), IO.File.ReadAllText("code/cwc_conv/A.txt", Text.Encoding.GetEncoding("Shift-JIS")))
                Assert.Equal(行("_CN0 y", "_END"), IO.File.ReadAllText("code/cwc_conv/B.txt"))
            End Sub)
    End Sub

    <Fact>
    Public Sub フォルダの外へ出る名前は拒む()
        一時フォルダで実行(
            Sub()
                分割("_S A" & vbCrLf & "_S ../x" & vbCrLf & "_CN0 y")
                ' The _S line naming ../x starts no file: it stays in A's file as plain content.
                Assert.Equal(行("_S ../x", "_CN0 y", "_END"), IO.File.ReadAllText("code/cwc_conv/A.txt"))
                Assert.False(IO.File.Exists("code/x.txt"))
            End Sub)
    End Sub

    <Fact>
    Public Sub S行がなければ書かない()
        一時フォルダで実行(
            Sub()
                分割("_CN0 y" & vbCrLf & "_NWR 0x20000000 0x00012345 0x00000063")
                ' Text before any _S line goes to no file, yet GetFiles would throw if the folder
                ' were absent, so the folder must still be created.
                Assert.Empty(IO.Directory.GetFiles("code/cwc_conv"))
            End Sub)
    End Sub
End Class
