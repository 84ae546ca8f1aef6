''' <summary>
''' The program's main window: the code text goes into コードボックス, each conversion button writes
''' its result into 結果ボックス, and the PMEtan button splits the result text into files.
''' </summary>
Public Class メインフォーム
    Inherits Form

    ''' <summary>
    ''' The two boxes carry all the data: each conversion button reads コードボックス and replaces the
    ''' whole of 結果ボックス, and PMEtanボタン reads 結果ボックス, so the text to split must be in the result box
    ''' (converted or typed there) before that button is pressed.
    ''' </summary>
    Friend WithEvents コードボックス As New TextBox
    Friend WithEvents 結果ボックス As New TextBox
    Friend WithEvents CWC2PMEボタン As New Button
    Friend WithEvents CWC2PARボタン As New Button
    Friend WithEvents PSPAR2PMEボタン As New Button
    Friend WithEvents PMEtanボタン As New Button
    Friend カーソル位置ラベル As New Label

    Public Sub New()
        Text = "改造コード変換"
        ClientSize = New Size(760, 480)
        ' Both boxes get the same multi-line, unwrapped, two-way scrolling setup, so a long code
        ' line stays on one row instead of folding.
        For Each Box As TextBox In {コードボックス, 結果ボックス}
            Box.Multiline = True
            Box.ScrollBars = ScrollBars.Both
            Box.WordWrap = False
            Box.Size = New Size(360, 400)
        Next
        コードボックス.Location = New Point(10, 10)
        結果ボックス.Location = New Point(390, 10)
        CWC2PMEボタン.Text = "CWC→PME 変換"
        CWC2PARボタン.Text = "CWC→PAR 変換"
        PSPAR2PMEボタン.Text = "PS PAR→PME 変換"
        PMEtanボタン.Text = "PMEtanファイル作成"
        ' Buttons sit left to right on a 185-pixel pitch (175 wide plus a 10-pixel gap), giving x
        ' = 10, 195, 380 and 565.
        Dim Pos As Integer = 10
        For Each Btn As Button In {CWC2PMEボタン, CWC2PARボタン, PSPAR2PMEボタン, PMEtanボタン}
            Btn.Location = New Point(Pos, 420)
            Btn.Size = New Size(175, 26)
            Pos += 185
        Next
        カーソル位置ラベル.Location = New Point(10, 452)
        カーソル位置ラベル.AutoSize = True
        ' Controls created as fields are not shown until added here.
        Controls.AddRange({コードボックス, 結果ボックス, CWC2PMEボタン, CWC2PARボタン, PSPAR2PMEボタン, PMEtanボタン, カーソル位置ラベル})
    End Sub

    Private Sub CWC2PMEボタン_Click(sender As Object, e As EventArgs) Handles CWC2PMEボタン.Click
        結果ボックス.Text = CWC2PME(コードボックス.Text)
    End Sub

    Private Sub CWC2PARボタン_Click(sender As Object, e As EventArgs) Handles CWC2PARボタン.Click
        結果ボックス.Text = CWC2PAR(コードボックス.Text)
    End Sub

    Private Sub PSPAR2PMEボタン_Click(sender As Object, e As EventArgs) Handles PSPAR2PMEボタン.Click
        結果ボックス.Text = PSPAR2PME(コードボックス.Text)
    End Sub

    ''' <summary>
    ''' Unlike the three converters, this reads the result box and writes nothing back to the
    ''' window.
    ''' </summary>
    Private Sub PMEtanボタン_Click(sender As Object, e As EventArgs) Handles PMEtanボタン.Click
        Make_PMEtanCodeFile(結果ボックス.Text)
    End Sub

    ''' <summary>
    ''' Handling both KeyUp and MouseUp refreshes the label after keyboard and mouse moves; the
    ''' helpers count from zero, so "ab", "cdef", "ghi" with the cursor at index 11 (after "g")
    ''' shows 3行 2列.
    ''' </summary>
    Private Sub コードボックス_カーソル移動(sender As Object, e As EventArgs) Handles コードボックス.KeyUp, コードボックス.MouseUp
        'カーソルの行と列を1から数えて表示する
        カーソル位置ラベル.Text = String.Format("{0}行 {1}列", カーソル位置を取得_X(コードボックス) + 1, カーソル位置を取得_Y(コードボックス) + 1)
    End Sub
End Class
