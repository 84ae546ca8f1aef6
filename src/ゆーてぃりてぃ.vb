' Shared helpers: Win32 caret and edit-control message imports, caret row and column lookup for a
' text box, clamping or wrapping a number into a range, reading and writing single hex digits of a
' 32-bit value or its text, and turning hex text or byte arrays into numbers. The functions do not
' depend on each other, and the cursor helpers pass wParam -1 so the message refers to the line
' holding the caret.
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Module ゆーてぃりてぃ
    Public Declare Function CreateCaret Lib "user32" (ByVal hWnd As IntPtr, ByVal hBitmap As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As Boolean
    Public Declare Function ShowCaret Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function HideCaret Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function SetCaretBlinkTime Lib "user32" (ByVal uMSeconds As ULong) As Boolean

    <DllImport("User32.Dll")> Public Function SendMessage(
         ByVal hWnd As IntPtr, ByVal Msg As Integer,
         ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    Public Const EM_LINEINDEX = &HBB
    Public Const EM_LINEFROMCHAR = &HC9

    ''' <summary>
    ''' Every "0x" becomes "&amp;H" so that CLng parses the text as hex, e.g. "0x1F" gives 31; any
    ''' text CLng rejects gives 0.
    ''' </summary>
    Public Function C言語0x変換(Value As String) As Long

        Try
            '文字列をすべて変換
            Return CLng(Regex.Replace(Value, "0x", "&H"))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Joins the elements from zero-based index 先頭位置 onward, each followed by a space, e.g. {1,2,3}
    ''' from 1 gives "2 3 "; a start at or past the end returns 代替文字.
    ''' </summary>
    Public Function 配列を文字に変換(配列 As Object, 先頭位置 As Integer, 代替文字 As String) As String
        Dim NewChar As New System.Text.StringBuilder
        If 配列.length > 先頭位置 Then
        Else
            Return 代替文字
        End If
        For P As Integer = 先頭位置 + 1 To 配列.length
            NewChar.Append(配列(P - 1))
            NewChar.Append(" ")
        Next
        Return NewChar.ToString
    End Function

    Public Function カーソル位置を取得_X(TextBox As Object) As Integer
        Dim Pos As Integer
        ' EM_LINEFROMCHAR with -1 yields the zero-based line number of the caret, so this returns
        ' the row.
        Pos = SendMessage(TextBox.Handle, EM_LINEFROMCHAR, -1, 0)
        Return Pos
    End Function
    Public Function カーソル位置を取得_Y(TextBox As Object) As Integer
        Dim Pos As Integer
        Dim LinePos As Integer
        LinePos = SendMessage(TextBox.Handle, EM_LINEINDEX, -1, 0)
        ' The column is the selection start minus the character index where the caret's line
        ' begins.
        Pos = CInt(TextBox.SelectionStart - LinePos)
        Return Pos
    End Function
    Public Function ラインインデックスを取得(TextBox As Object)
        Return SendMessage(TextBox.Handle, EM_LINEINDEX, -1, 0) 'カーソル行の先頭位置を取得
    End Function


    ''' <summary>
    ''' Without ループ the value is clamped, so 12 in 0..9 gives 9; with ループ it jumps to the opposite
    ''' bound, so 12 gives 0 and -1 gives 9.
    ''' </summary>
    Public Function LimitCut(ByVal 値 As Long, 最小値 As Integer, 最大値 As Integer, ループ As Boolean)

        If ループ = False Then
            'ループ処理なし
            If 値 < 最小値 Then Return 最小値
            If 値 > 最大値 Then Return 最大値
            Return 値
        Else
            If ループ = True Then
                'ループ
                If 値 < 最小値 Then Return 最大値
                If 値 > 最大値 Then Return 最小値

                Return 値
            Else
                '処理は行われない
                Return 値
            End If
        End If

    End Function

    Public Function GetFlag(ByVal 元値 As ULong, 桁 As Integer) As ULong
        Dim SetValue As ULong
        桁 = (7 - 桁) * 4
        SetValue = 元値 >> 桁
        SetValue = SetValue And &HF
        Return SetValue
    End Function


    Public Function SetFlag(ByVal 元値 As ULong, 桁 As Integer, 書き込み値 As Integer) As ULong
        Dim NewValue As ULong
        桁 = (7 - 桁) * 4
        ' Subtraction binds tighter than And, so the mask is &HFFFFFFFF minus the target nibble;
        ' that nibble and every bit above 32 are cleared before the new value is added.
        NewValue = 元値 And &HFFFFFFFFUL - (&HF << 桁)
        Return NewValue + (CULng(書き込み値) << 桁)
    End Function


    Public Function SetFlagString(ByVal 元値 As String, 桁 As Integer, 書き込み値 As String, ByVal 十進数 As Boolean) As Object

        If 十進数 = False Then
            '16進数操作
            元値 = Regex.Replace(元値, "0x", "")
            元値 = Regex.Replace(元値, "&H", "")
            桁 += 1
            ' 桁 was made one-based for Mid, so in "&H1234" digit 0 replaces the "1".
            Mid(元値, 桁, 1) = 書き込み値
            Return "&H" & 元値

        Else
            If 十進数 = True Then
                '10進数操作
                桁 += 1
                ' String comparison keeps only a single character "0" to "9"; anything else leaves
                ' the text unchanged.
                If 書き込み値 >= "0" And 書き込み値 <= "9" Then
                    Mid(元値, 桁, 1) = 書き込み値
                Else
                End If
                Return 元値
            Else
                '操作は行われない
                Return 0
            End If
        End If

    End Function

    Public Function 配列を値に変換(ByVal 配列 As Object, 開始位置 As Long, ByVal Length As Byte, ByVal BigEndian As Boolean)
        Dim Value As Long = 0
        Dim Pos As Integer
        For Pos = 0 To Length - 1
            ' Bytes are combined least significant first unless BigEndian: bytes 34 12 with Length 2
            ' give &H1234, or with BigEndian &H3412.
            Value += CLng(配列(開始位置 + Pos)) << (8 * If(BigEndian, Length - 1 - Pos, Pos))
        Next
        Return Value
    End Function

    Public Function Check_16進数(ByVal Value As String) As Long
        Value = "&H" & Value
        Try
            Dim L As Long
            ' CLng accepts the value only as hex with the "&H" prefix, so a parse gives 1 and a
            ' failure gives 0.
            L = CLng(Value)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Module
