Friend Module テスト補助
    ''' <summary>
    ''' The lines joined as the converters write them, each ending in CRLF.
    ''' </summary>
    Friend Function 行(ParamArray 各行 As String()) As String
        Return String.Join(vbCrLf, 各行) & vbCrLf
    End Function

    ''' <summary>
    ''' MsgBox is modal: a Timer started here closes each modal form that opens while 処理 runs.
    ''' </summary>
    Friend Sub メッセージを閉じて実行(処理 As Action)
        Using タイマー As New Timer With {.Interval = 100}
            AddHandler タイマー.Tick, Sub()
                                        For Each F As Form In New Collections.ArrayList(Application.OpenForms)
                                            If F.Modal Then F.Close()
                                        Next
                                    End Sub
            タイマー.Start()
            処理()
        End Using
    End Sub

    ''' <summary>
    ''' Runs 処理 with a new empty folder as the working directory, then goes back.
    ''' </summary>
    Friend Sub 一時フォルダで実行(処理 As Action)
        Dim 元 As String = Environment.CurrentDirectory
        Dim 一時 As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(一時)
        Environment.CurrentDirectory = 一時
        Try
            処理()
        Finally
            Environment.CurrentDirectory = 元
            IO.Directory.Delete(一時, True)
        End Try
    End Sub
End Module
