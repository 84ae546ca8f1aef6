''' <summary>
''' Converts CWC code text into PME or PAR code text, and splits converted text into per-name files
''' under code/cwc_conv/. Each entry point normalises line endings, splits every line into words in
''' the shared LS array and sets LineLength, so LS always describes the text of the most recent
''' call. Both converters walk the lines once. A code type that needs a second line only stores
''' fields in a CodeState structure and changes CodeType; the next _L line then emits the output and
''' resets CodeType to CT_通常. CalcPMECodeLength re-reads LS, so it is only meaningful while
''' CWC2PME's text is loaded. CWC2PAR keeps countdowns in TestCount, armed through SetTestLoopCount.
''' </summary>
Module コード書式変換_CWC

    ''' <summary>
    ''' State carried by CWC2PME from the first line of a multi-line CWC code to its follow-up
    ''' lines; CalcPMECodeLength uses only CodeType. A New instance starts with every field at zero,
    ''' and zero equals CT_通常.
    ''' </summary>
    Private Structure CodeState_CWC2PME
        Dim CodeType As Integer 'コードの状態を表す
        Dim AddressBuf As Long 'アドレスの一時記憶場所
        Dim ValueBuf As Long '書き込む値の一時記憶場所
        Dim LoopCount As Long 'ループカウント
        Dim AddressOffset As Long 'アドレスオフセット
        ''' <summary>
        ''' Leading byte of the PME write prefix chosen by the pointer setup line: 0x20, 0x40, 0x80,
        ''' 0x21, 0x41 or 0x81. Integer-dividing it by 32 gives 1, 2 or 4, which the serial pointer
        ''' branch uses as the stride multiplier.
        ''' </summary>
        Dim ByteType As Integer
    End Structure

    ''' <summary>
    ''' State for CWC2PAR, with extra fields for pointer writes. For pointer codes (type 6),
    ''' AddressBuf already includes the added 0x8800000. For the other multi-line codes it does not,
    ''' and their second-line output adds it when printing.
    ''' </summary>
    Private Structure CodeState_CWC2PAR
        Dim CodeType As Integer 'コードの状態を表す
        Dim AddressBuf As Long 'アドレスの一時記憶場所
        Dim ValueBuf As Long '書き込む値の一時記憶場所
        Dim AddressOffset As Long 'アドレスオフセット
        Dim LoopCount As Long 'ループカウント
        ''' <summary>
        ''' Element size in bytes (1, 2 or 4), set by the pointer setup line; the serial pointer
        ''' write multiplies (count - 1) by it to get the DC step.
        ''' </summary>
        Dim ByteINI As Integer
        ''' <summary>
        ''' Leading hex digit of the final pointer write line: 2, 1 or 0, the same digits that the
        ''' one-line types 0, 1 and 2 use. The serial pointer branch adds 6 to it to choose D6, D7
        ''' or D8.
        ''' </summary>
        Dim ByteType As Integer '_Lx %x
        ''' <summary>
        ''' Either 0 or 1, passed to PAR_PointerCalc for the last, stored offset: 0 prints that
        ''' offset as is, and 1 prints its 16-bit negative form.
        ''' </summary>
        Dim PointerType As Integer '_Lx &x
        ''' <summary>
        ''' Mask applied to ValueBuf on the final pointer write line: &amp;HFF, &amp;HFFFF or
        ''' &amp;HFFFFFFFF, chosen per selector by the pointer setup line.
        ''' </summary>
        Dim AndMask As Long
    End Structure

    '内部定義値
    Private LineLength As Integer

    'CWコード状態定数
    Private Const CT_通常 As Integer = 0
    ''' <summary>
    ''' CodeType states. CT_通常 means the next _L line starts a new code; every other value means the
    ''' next _L line continues the code whose fields are already stored.
    ''' </summary>
    Private Const CT_4Byte加算 As Integer = 1
    Private Const CT_4Byte減算 As Integer = 2
    Private Const CT_コピー As Integer = 3
    Private Const CT_4Byteシリアル As Integer = 4
    Private Const CT_12Byteシリアル As Integer = 5
    ''' <summary>
    ''' Some pointer codes span three lines. CT_ポインター初期 reads the second line and may move on to
    ''' CT_ポインター2nd for a third line.
    ''' </summary>
    Private Const CT_ポインター初期 As Integer = 6
    Private Const CT_ポインター2nd As Integer = 7

    ''' <summary>
    ''' Words of each input line, split on single spaces and indexed by line number. The fixed bound
    ''' allows 100001 lines; a longer input throws IndexOutOfRangeException while this array is
    ''' filled. Every entry point overwrites it only from index 0 up to LineLength. Split keeps
    ''' empty words, so two spaces in a row shift the later fields by one.
    ''' </summary>
    Public LS(100000)() As String
    ''' <summary>
    ''' Counts how many PME lines CWC2PME produces for input lines Start through Start + Length
    ''' inclusive, so Length 0 covers one line. It replays CWC2PME's state machine with its own
    ''' CodeState, starting at CT_通常, and adds a fixed count per code kind. Example: a type-0 line,
    ''' a type-3 subtype-1 line and a type-4 first line, with Length 2, give 1 + 2 + 0 = 3, because
    ''' the type-4 follow-up line lies outside the range.
    ''' </summary>
    Private Function CalcPMECodeLength(ByVal Start As Integer, ByVal Length As Integer) As Integer
        Dim Result As Integer = 0
        Dim CodeState As New CodeState_CWC2PME
        CodeState.CodeType = CT_通常
        Dim i As Integer

        'Start行目からLength行の間に何行のＰＭＥコードに該当するかどうかを計算する
        For i = Start To Start + Length
            ' Stops at the last line of the current text, so a span that runs past the end is cut
            ' short rather than raising an error.
            If i > LineLength Then Exit For
            ' A _C0 or _C1 line ends the count even when Length would reach past it.
            Select Case LS(i)(0)
                Case "_C0"
                    Exit For
                Case "_C1"
                    Exit For
                Case "_L"
                    ' Lines with fewer than three words are skipped and leave the state unchanged.
                    If LS(i).Length < 3 Then Continue For
                    Select Case CodeState.CodeType
                        Case CT_通常
                            ' First line of a code. The value of GetFlag(word 1, 0) decides
                            ' between an immediate count and a state change; after a state change,
                            ' the count is added when the follow-up line arrives.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                ' Types 0, 1 and 2 each become one _NWR line.
                                Case 0, 1, 2
                                    Result += 1
                                Case 3
                                    ' Type 3 subtypes 1 to 4 become a _CPY line and a _PST line.
                                    ' Subtypes 5 and 6 defer to the next line, which then adds 2.
                                    Select Case GetFlag(C言語0x変換(LS(i)(1)), 2)
                                        Case 1, 2, 3, 4
                                            Result += 2
                                        Case 5
                                            CodeState.CodeType = CT_4Byte加算
                                        Case 6
                                            CodeState.CodeType = CT_4Byte減算
                                        Case Else

                                    End Select
                                ' Types 4, 5, 6 and 8 add nothing now; their follow-up line adds
                                ' the count in the state branches below.
                                Case 4
                                    CodeState.CodeType = CT_4Byteシリアル
                                Case 5
                                    CodeState.CodeType = CT_コピー
                                Case 6
                                    CodeState.CodeType = CT_ポインター初期
                                Case 7
                                    Result += 1
                                Case 8
                                    CodeState.CodeType = CT_12Byteシリアル
                                Case 12
                                    Result += 1
                                ' Type 13 sub-kinds 0 and 2 emit a _CPY line plus a _TES line (2
                                ' lines), and sub-kinds 1 and 3 emit one _PAD line.
                                Case 13
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0, 2
                                            Result += 2
                                        Case 1, 3
                                            Result += 1
                                        Case Else

                                    End Select
                                ' Type 14 adds 2 here, for a _CPY line and a _TES line.
                                Case 14
                                    Result += 2
                                Case Else

                            End Select
                        ' Follow-up line of a pending code: add its count and return to CT_通常. The
                        ' 4-byte add and subtract codes add 2 lines; the copy code and both serial
                        ' codes add 3.
                        Case CT_4Byte加算
                            Result += 2
                            CodeState.CodeType = CT_通常
                        Case CT_4Byte減算
                            Result += 2
                            CodeState.CodeType = CT_通常
                        Case CT_コピー
                            Result += 3
                            CodeState.CodeType = CT_通常
                        Case CT_4Byteシリアル
                            Result += 3
                            CodeState.CodeType = CT_通常
                        Case CT_12Byteシリアル
                            Result += 3
                            CodeState.CodeType = CT_通常
                        Case CT_ポインター初期
                            ' Pointer second line. If GetFlag(word 1, 7) is 0, the state stays as
                            ' it is. If it is 1, the code finishes with _PIN and _PWR (2 lines).
                            ' Any other value waits for a third line in CT_ポインター2nd.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 7)
                                Case 0
                                Case 1
                                    Result += 2
                                    CodeState.CodeType = CT_通常
                                Case Else
                                    CodeState.CodeType = CT_ポインター2nd
                            End Select
                        Case CT_ポインター2nd
                            ' Pointer third line, keyed by GetFlag(word 1, 0). A value of 1 gives
                            ' four lines (_PIN, _PCP, _PPS, _MLS). Values 2 and 3 give _PIN, one
                            ' or two _PTR lines and _PWR, so 3 or 4 lines depending on word 2. A
                            ' value of 9 gives four lines. Visual Basic Case blocks never fall
                            ' through, so values 4 to 8 do nothing and keep the state.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                Case 1
                                    Result += 4
                                    CodeState.CodeType = CT_通常
                                Case 2, 3
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0
                                            Result += 3
                                        Case 2
                                            Result += 4
                                        Case 3
                                            Result += 4
                                        Case Else
                                    End Select
                                    CodeState.CodeType = CT_通常
                                Case 4
                                Case 5
                                Case 6
                                Case 7
                                Case 8
                                Case 9
                                    Result += 4
                                    CodeState.CodeType = CT_通常
                                Case Else
                            End Select
                    End Select
                Case Else

            End Select
        Next i

        Return Result
    End Function
    ''' <summary>
    ''' Converts CWC text to PME text one input line at a time, and every output line ends in CRLF.
    ''' Here word n means LS(i)(n) parsed through C言語0x変換, and X8 prints eight upper-case hex
    ''' digits. _C0 and _C1 lines become _CN0 lines, and _L lines with at least three words go
    ''' through the CodeState machine. Other lines, including _L lines of unlisted types, are copied
    ''' unchanged. CalcPMECodeLength is called from here, on the LS contents this call fills, to
    ''' size the _TES and _PAD blocks.
    ''' </summary>
    Public Function CWC2PME(ByVal CodeString As String) As String
        ' CRLF is replaced before lone CR, so each Windows line break becomes one LF rather than
        ' two. The split then yields one entry per line, plus a trailing empty entry when the text
        ' ends in a line break.
        CodeString = CodeString.Replace(vbCrLf, vbLf)
        CodeString = CodeString.Replace(vbCr, vbLf)
        Dim CodeStringList() As String = CodeString.Split({vbLf}, StringSplitOptions.None)
        Dim Result As New System.Text.StringBuilder()
        Dim CodeState As New CodeState_CWC2PME
        CodeState.CodeType = CT_通常
        Dim i As Integer

        '行数の定数化
        LineLength = CodeStringList.Length - 1
        For i = 0 To LineLength
            ' All lines are split before conversion starts, because CalcPMECodeLength looks ahead
            ' at later lines. Splitting an empty line yields one empty word, so LS(i)(0) always
            ' exists to be tested.
            LS(i) = Split(CodeStringList(i), " ")
        Next i

        ' CodeState lives across iterations; this is how a first line hands its stored fields to
        ' the next _L line.
        For i = 0 To LineLength
            Select Case LS(i)(0)
                Case "_C0", "_C1"
                    ' Both header kinds become _CN0, with the words from index 1 passed through
                    ' ゆーてぃりてぃ.配列を文字に変換. CodeState is not reset here, so a pending multi-line code
                    ' still waits for its next _L line.
                    Result.Append("_CN0 " + ゆーてぃりてぃ.配列を文字に変換(LS(i), 1, "") + vbCrLf)
                Case "_L"
                    ' Short _L lines are copied unchanged and neither advance nor reset the
                    ' pending state.
                    If LS(i).Length < 3 Then
                        Result.Append(CodeStringList(i) + vbCrLf)
                        Continue For
                    End If
                    ' The pending state decides how this line is read: CT_通常 starts a new code,
                    ' and any other state treats the line as the continuation of the stored code.
                    Select Case CodeState.CodeType
                        Case CT_通常
                            ' A new code's type is the value of GetFlag(word 1, 0).
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                Case 0
                                    ' Types 0, 1 and 2 differ only in the prefix. The address is
                                    ' word 1 cut to its low 28 bits, and the value is word 2 as
                                    ' parsed. Example: 0x21234567 And 0xFFFFFFF = 0x01234567.
                                    Result.Append(String.Format("_NWR 0x20000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2))))
                                Case 1
                                    Result.Append(String.Format("_NWR 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2))))
                                Case 2
                                    Result.Append(String.Format("_NWR 0x80000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2))))
                                Case 3
                                    ' Type 3 reads its address from word 2 and its amount from the
                                    ' low bits of word 1: 8 bits for subtypes 1 and 2, 16 bits for
                                    ' subtypes 3 and 4. Each emits a _CPY/_PST pair on that
                                    ' address. Subtypes 5 and 6 keep the address and wait for the
                                    ' amount on the next line. Any other subtype produces no
                                    ' output.
                                    Select Case GetFlag(C言語0x変換(LS(i)(1)), 2)
                                        Case 1
                                            Result.Append(String.Format("_CPY 0x20000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF, C言語0x変換(LS(i)(1)) And &HFF))
                                            Result.Append(String.Format("_PST 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                        Case 2
                                            Result.Append(String.Format("_CPY 0x20100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF, C言語0x変換(LS(i)(1)) And &HFF))
                                            Result.Append(String.Format("_PST 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                        Case 3
                                            Result.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PST 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                        Case 4
                                            Result.Append(String.Format("_CPY 0x40100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PST 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                        Case 5
                                            CodeState.AddressBuf = C言語0x変換(LS(i)(2)) And &HFFFFFFF
                                            CodeState.CodeType = CT_4Byte加算
                                        Case 6
                                            CodeState.AddressBuf = C言語0x変換(LS(i)(2)) And &HFFFFFFF
                                            CodeState.CodeType = CT_4Byte減算
                                        Case Else

                                    End Select
                                Case 4
                                    ' Type 4 takes the start address from word 1. From word 2 it
                                    ' takes the count (high 16 bits minus one) and the step (low
                                    ' 16 bits times four). Example: word 2 = 0x00050002 gives
                                    ' LoopCount 4 and AddressOffset 8, which the second line
                                    ' prints as 0x00000008 0x00020004 in its _MLS line.
                                    CodeState.AddressBuf = C言語0x変換(LS(i)(1)) And &HFFFFFFF
                                    CodeState.LoopCount = ((C言語0x変換(LS(i)(2)) >> &H10) And &HFFFF) - 1
                                    CodeState.AddressOffset = (C言語0x変換(LS(i)(2)) And &HFFFF) * 4
                                    CodeState.CodeType = CT_4Byteシリアル
                                Case 5
                                    ' Type 5 stores the source address and a length of word 2's
                                    ' low 16 bits minus one; the second line supplies the
                                    ' destination. Example: 0x00000010 gives ValueBuf 0x0F, which
                                    ' is printed as 0x0002000F.
                                    CodeState.AddressBuf = C言語0x変換(LS(i)(1)) And &HFFFFFFF
                                    CodeState.ValueBuf = ((C言語0x変換(LS(i)(2)) And &HFFFF) - 1)
                                    CodeState.CodeType = CT_コピー
                                Case 6
                                    ' Type 6 starts a pointer code. Word 1 is the base address.
                                    ' Word 2 is kept in ValueBuf and later printed as the _PWR
                                    ' value, or as the _MLS count in the GetFlag 1 third-line
                                    ' form.
                                    CodeState.AddressBuf = C言語0x変換(LS(i)(1)) And &HFFFFFFF
                                    CodeState.ValueBuf = C言語0x変換(LS(i)(2)) And &HFFFFFFFF
                                    CodeState.CodeType = CT_ポインター初期
                                Case 7
                                    ' Type 7 picks one of six _NWR prefixes from GetFlag(word 2,
                                    ' 3). The value is masked to 8 bits for even selectors and to
                                    ' 16 bits for odd ones. Other selectors emit nothing.
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 3)
                                        Case 0
                                            Result.Append(String.Format("_NWR 0x20200000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2)) And &HFF))
                                        Case 1
                                            Result.Append(String.Format("_NWR 0x40200000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2)) And &HFFFF))
                                        Case 2
                                            Result.Append(String.Format("_NWR 0x20100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2)) And &HFF))
                                        Case 3
                                            Result.Append(String.Format("_NWR 0x40100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2)) And &HFFFF))
                                        Case 4
                                            Result.Append(String.Format("_NWR 0x20300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2)) And &HFF))
                                        Case 5
                                            Result.Append(String.Format("_NWR 0x40300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2)) And &HFFFF))
                                        Case Else

                                    End Select
                                Case 8
                                    ' Type 8 stores the address and count the same way as type 4,
                                    ' but keeps the step unscaled. Its second line doubles the
                                    ' step only for the 0x40000000 form.
                                    CodeState.AddressBuf = C言語0x変換(LS(i)(1)) And &HFFFFFFF
                                    CodeState.LoopCount = ((C言語0x変換(LS(i)(2)) >> &H10) And &HFFFF) - 1
                                    CodeState.AddressOffset = C言語0x変換(LS(i)(2)) And &HFFFF
                                    CodeState.CodeType = CT_12Byteシリアル
                                Case 12
                                    ' Type 12 uses the prefix 0x84000000 and passes word 2 through
                                    ' unmasked.
                                    Result.Append(String.Format("_NWR 0x84000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF, C言語0x変換(LS(i)(2))))
                                ' Type 13 is sub-keyed by GetFlag(word 2, 0). Sub-kinds 0 and 2
                                ' emit a _CPY of word 1's address followed by a _TES line,
                                ' sub-kinds 1 and 3 emit a single _PAD line, and sub-kinds 4 to 7
                                ' emit the 変換不可 marker.
                                Case 13
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0
                                            Result.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF))
                                            Select Case GetFlag(C言語0x変換(LS(i)(2)), 2)
                                                Case 0
                                                    ' The _TES line's second field is the PME line count
                                                    ' of exactly the next input line (Length 0), and its
                                                    ' third field is word 2's low 16 bits. GetFlag(word
                                                    ' 2, 2) values 0, 1, 2 and 3 map to 0x00000000,
                                                    ' 0x00100000, 0x00300000 and 0x00200000, so 2 and 3
                                                    ' are out of digit order.
                                                    Result.Append(String.Format("_TES 0x00000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case 1
                                                    Result.Append(String.Format("_TES 0x00100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case 2
                                                    Result.Append(String.Format("_TES 0x00300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case 3
                                                    Result.Append(String.Format("_TES 0x00200000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case Else
                                            End Select
                                        Case 2
                                            ' Same as sub-kind 0, but with the 0x20000000 _CPY
                                            ' prefix and the _TES value cut to 8 bits.
                                            Result.Append(String.Format("_CPY 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF))
                                            Select Case GetFlag(C言語0x変換(LS(i)(2)), 2)
                                                Case 0
                                                    Result.Append(String.Format("_TES 0x00000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFF))
                                                Case 1
                                                    Result.Append(String.Format("_TES 0x00100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFF))
                                                Case 2
                                                    Result.Append(String.Format("_TES 0x00300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFF))
                                                Case 3
                                                    Result.Append(String.Format("_TES 0x00200000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, 0), C言語0x変換(LS(i)(2)) And &HFF))
                                                Case Else
                                            End Select
                                        Case 1
                                            ' _PAD covers the next (word 1 And 0xFF) + 1 input
                                            ' lines, because CalcPMECodeLength includes both ends;
                                            ' its last field is word 2's low 28 bits. Example:
                                            ' when word 1 ends in 0x02, the count covers lines i+1
                                            ' to i+3.
                                            Result.Append(String.Format("_PAD 0x00000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, C言語0x変換(LS(i)(1)) And &HFF), C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                        Case 3
                                            Result.Append(String.Format("_PAD 0x00100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, C言語0x変換(LS(i)(1)) And &HFF), C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                        Case 4, 5, 6, 7
                                            Result.Append("変換不可" + vbCrLf)
                                        Case Else
                                    End Select
                                Case 14
                                    ' Type 14 reverses the roles of the words. Word 2 holds the
                                    ' _CPY address, and word 1 holds the test value in its low
                                    ' bits and the block length in bits 16 to 23. GetFlag(word 1,
                                    ' 1) equal to 0 masks the value to 16 bits and 1 masks it to 8
                                    ' bits; other values emit nothing. The _TES prefix comes from
                                    ' GetFlag(word 2, 0), in the same 0/1/3/2 order as type 13.
                                    Select Case GetFlag(C言語0x変換(LS(i)(1)), 1)
                                        Case 0
                                            Result.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                            Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                                Case 0
                                                    ' Example: word 1 = 0x00031234 sizes the block as
                                                    ' lines i+1 through i+4, because (0x00031234 >> 16)
                                                    ' And 0xFF = 3, and puts 0x00001234 in the third
                                                    ' field.
                                                    Result.Append(String.Format("_TES 0x00000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFFFF))
                                                Case 1
                                                    Result.Append(String.Format("_TES 0x00100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFFFF))
                                                Case 2
                                                    Result.Append(String.Format("_TES 0x00300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFFFF))
                                                Case 3
                                                    Result.Append(String.Format("_TES 0x00200000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFFFF))
                                                Case Else
                                            End Select
                                        Case 1
                                            Result.Append(String.Format("_CPY 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFF))
                                            Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                                Case 0
                                                    Result.Append(String.Format("_TES 0x00000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFF))
                                                Case 1
                                                    Result.Append(String.Format("_TES 0x00100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFF))
                                                Case 2
                                                    Result.Append(String.Format("_TES 0x00300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFF))
                                                Case 3
                                                    Result.Append(String.Format("_TES 0x00200000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(i + 1, (C言語0x変換(LS(i)(1)) >> &H10) And &HFF), C言語0x変換(LS(i)(1)) And &HFF))
                                                Case Else
                                            End Select
                                        Case Else
                                    End Select
                                Case Else
                                    ' Unlisted types pass through unchanged, so lines the
                                    ' converter does not handle survive in the output.
                                    Result.Append(CodeStringList(i) + vbCrLf)
                            End Select
                        ' Second line of type 3 subtype 5: word 1 is the amount for the address
                        ' stored by the first line, and afterwards the state returns to CT_通常.
                        Case CT_4Byte加算
                            Result.Append(String.Format("_CPY 0x80000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.AddressBuf, C言語0x変換(LS(i)(1)) And &HFFFFFFFF))
                            Result.Append(String.Format("_PST 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                            CodeState.CodeType = CT_通常
                        ' The subtract variant is the same except for the _CPY prefix 0x80100000.
                        Case CT_4Byte減算
                            Result.Append(String.Format("_CPY 0x80100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.AddressBuf, C言語0x変換(LS(i)(1)) And &HFFFFFFFF))
                            Result.Append(String.Format("_PST 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                            CodeState.CodeType = CT_通常
                        Case CT_コピー
                            ' Copy code second line: _CPY reads from the first line's address,
                            ' _PST names word 1's address, and _MLS carries the stored ValueBuf in
                            ' its last four digits.
                            Result.Append(String.Format("_CPY 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                            Result.Append(String.Format("_PST 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF))
                            Result.Append(String.Format("_MLS 0x00000000 0x00000001 0x0002{0,4:X4}" + vbCrLf, CodeState.ValueBuf))
                            CodeState.CodeType = CT_通常
                        Case CT_4Byteシリアル
                            ' 4-byte serial second line: word 2 becomes the _OFF field and word 1
                            ' the _NWR value, followed by _MLS with the step and count from the
                            ' first line. A count field of 0 leaves LoopCount at -1, which X4
                            ' prints as sixteen F digits instead of four.
                            Result.Append(String.Format("_OFF 0x00100000 0x00000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFFF))
                            Result.Append(String.Format("_NWR 0x80000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.AddressBuf, C言語0x変換(LS(i)(1)) And &HFFFFFFFF))
                            Result.Append(String.Format("_MLS 0x00000000 0x{0,8:X8} 0x0002{1,4:X4}" + vbCrLf, CodeState.AddressOffset, CodeState.LoopCount))
                            CodeState.CodeType = CT_通常
                        Case CT_12Byteシリアル
                            ' 12-byte serial second line. GetFlag(word 1, 0) equal to 0 selects
                            ' 0x20000000 with the step as stored, and 1 selects 0x40000000 with
                            ' the step doubled. Any other value emits nothing and keeps the state,
                            ' so the next _L line is read as this second line again.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                Case 0
                                    Result.Append(String.Format("_OFF 0x00100000 0x00000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFFF))
                                    Result.Append(String.Format("_NWR 0x20000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.AddressBuf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                    Result.Append(String.Format("_MLS 0x00000000 0x{0,8:X8} 0x0002{1,4:X4}" + vbCrLf, CodeState.AddressOffset, CodeState.LoopCount))
                                    CodeState.CodeType = CT_通常
                                Case 1
                                    Result.Append(String.Format("_OFF 0x00100000 0x00000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFFF))
                                    Result.Append(String.Format("_NWR 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.AddressBuf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                    ' Example: a stored step of 3 prints 0x00000006 in this form.
                                    Result.Append(String.Format("_MLS 0x00000000 0x{0,8:X8} 0x0002{1,4:X4}" + vbCrLf, CodeState.AddressOffset * 2, CodeState.LoopCount))
                                    CodeState.CodeType = CT_通常
                                Case Else
                            End Select
                        Case CT_ポインター初期
                            ' Pointer second line. GetFlag(word 1, 7) equal to 0 leaves the state
                            ' unchanged, 1 completes a single-level write, and any other value
                            ' stores settings for a third line.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 7)
                                Case 0
                                Case 1
                                    Result.Append(String.Format("_PIN 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    ' Bits 16 to 31 of word 1 choose the _PWR prefix: selectors 0
                                    ' to 2 give 0x20, 0x40 and 0x80, and selectors 3 to 5 give
                                    ' 0x21, 0x41 and 0x81. Word 2 is the offset and ValueBuf the
                                    ' value from the type 6 line. Any other selector leaves only
                                    ' the _PIN line.
                                    Select Case (C言語0x変換(LS(i)(1)) >> 16) And &HFFFF
                                        Case 0
                                            Result.Append(String.Format("_PWR 0x20000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)), CodeState.ValueBuf))
                                        Case 1
                                            Result.Append(String.Format("_PWR 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)), CodeState.ValueBuf))
                                        Case 2
                                            Result.Append(String.Format("_PWR 0x80000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)), CodeState.ValueBuf))
                                        Case 3
                                            Result.Append(String.Format("_PWR 0x21000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)), CodeState.ValueBuf))
                                        Case 4
                                            Result.Append(String.Format("_PWR 0x41000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)), CodeState.ValueBuf))
                                        Case 5
                                            Result.Append(String.Format("_PWR 0x81000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)), CodeState.ValueBuf))
                                        Case Else
                                    End Select
                                    CodeState.CodeType = CT_通常
                                Case Else
                                    ' Third-line form: LoopCount comes from word 1's low 16 bits
                                    ' and AddressOffset from word 2, and the same 0 to 5 selector
                                    ' becomes the ByteType prefix byte. An out-of-range selector
                                    ' keeps the ByteType from an earlier pointer code in this
                                    ' call, or 0 if there was none.
                                    CodeState.LoopCount = C言語0x変換(LS(i)(1)) And &HFFFF
                                    CodeState.AddressOffset = C言語0x変換(LS(i)(2)) And &HFFFFFFFF
                                    Select Case (C言語0x変換(LS(i)(1)) >> 16) And &HFFFF
                                        Case 0
                                            CodeState.ByteType = &H20
                                        Case 1
                                            CodeState.ByteType = &H40
                                        Case 2
                                            CodeState.ByteType = &H80
                                        Case 3
                                            CodeState.ByteType = &H21
                                        Case 4
                                            CodeState.ByteType = &H41
                                        Case 5
                                            CodeState.ByteType = &H81
                                        Case Else
                                    End Select
                                    CodeState.CodeType = CT_ポインター2nd
                            End Select
                        Case CT_ポインター2nd
                            ' Third line, keyed by GetFlag(word 1, 0). Each handled branch emits
                            ' _PIN on the stored base address and returns to CT_通常.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                Case 1
                                    Result.Append(String.Format("_PIN 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    ' GetFlag 1 form: _PCP uses the stored AddressOffset, _PPS
                                    ' uses word 1's low 28 bits, and _MLS uses the type 6 value
                                    ' minus one. Example: ValueBuf 0x20 prints 0x0003001F.
                                    Result.Append(String.Format("_PCP 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressOffset))
                                    Result.Append(String.Format("_PPS 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFF))
                                    Result.Append(String.Format("_MLS 0x00000000 0x00000001 0x0003{0,4:X4}" + vbCrLf, CodeState.ValueBuf - 1))
                                    CodeState.CodeType = CT_通常
                                Case 2
                                    Result.Append(String.Format("_PIN 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    ' GetFlag(word 2, 0) sets the pointer levels. A value of 0
                                    ' gives one _PTR from word 1; 2 adds a second _PTR from word 2
                                    ' with prefix 0x80000000, and 3 adds one with prefix
                                    ' 0x81000000. The final _PWR prints ByteType as two digits
                                    ' followed by 000000, so 0x41 becomes 0x41000000. Other values
                                    ' leave only the _PIN line.
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0
                                            Result.Append(String.Format("_PTR 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PWR 0x{0,2:X2}000000 0x{1,8:X8} 0x{2,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.AddressOffset, CodeState.ValueBuf))
                                        Case 2
                                            Result.Append(String.Format("_PTR 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PTR 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF))
                                            Result.Append(String.Format("_PWR 0x{0,2:X2}000000 0x{1,8:X8} 0x{2,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.AddressOffset, CodeState.ValueBuf))
                                        Case 3
                                            Result.Append(String.Format("_PTR 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PTR 0x81000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF))
                                            Result.Append(String.Format("_PWR 0x{0,2:X2}000000 0x{1,8:X8} 0x{2,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.AddressOffset, CodeState.ValueBuf))
                                    End Select
                                    CodeState.CodeType = CT_通常
                                Case 3
                                    ' Same as the branch above, except that the first _PTR uses
                                    ' the prefix 0x81000000.
                                    Result.Append(String.Format("_PIN 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0
                                            Result.Append(String.Format("_PTR 0x81000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PWR 0x{0,2:X2}000000 0x{1,8:X8} 0x{2,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.AddressOffset, CodeState.ValueBuf))
                                        Case 2
                                            Result.Append(String.Format("_PTR 0x81000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PTR 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF))
                                            Result.Append(String.Format("_PWR 0x{0,2:X2}000000 0x{1,8:X8} 0x{2,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.AddressOffset, CodeState.ValueBuf))
                                        Case 3
                                            Result.Append(String.Format("_PTR 0x81000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_PTR 0x81000000 0x{0,8:X8} 0x00000000" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF))
                                            Result.Append(String.Format("_PWR 0x{0,2:X2}000000 0x{1,8:X8} 0x{2,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.AddressOffset, CodeState.ValueBuf))
                                    End Select
                                    CodeState.CodeType = CT_通常

                                ' Select Case never falls through in Visual Basic, so these
                                ' selectors emit nothing and the state stays CT_ポインター2nd.
                                Case 4, 5, 6, 7, 8

                                Case 9
                                    Result.Append(String.Format("_OFF 0x00100000 0x00000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFFF))
                                    Result.Append(String.Format("_PIN 0x80000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    Result.Append(String.Format("_PWR 0x{0,2:X2}000000 0x{1,8:X8} 0x{2,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.AddressOffset, CodeState.ValueBuf))
                                    ' The stride is word 1's low 28 bits times ByteType \ 32: 1
                                    ' for 0x20 and 0x21, 2 for 0x40 and 0x41, and 4 for 0x80 and
                                    ' 0x81. The count is LoopCount - 1. Example: a stride field of
                                    ' 3 with ByteType 0x41 prints 0x00000006, and LoopCount 5
                                    ' prints 0x00030004.
                                    Result.Append(String.Format("_MLS 0x00000000 0x{0,8:X8} 0x0003{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) * (CodeState.ByteType \ 32), CodeState.LoopCount - 1))
                                    CodeState.CodeType = CT_通常
                                Case Else
                            End Select
                        Case Else
                            Result.Append(CodeStringList(i) + vbCrLf)
                    End Select
                Case Else
                    Result.Append(CodeStringList(i) + vbCrLf)
            End Select
        Next i

        Return Result.ToString()
    End Function

    ''' <summary>
    ''' Countdown slots for CWC2PAR. A value of -1 marks a free slot; a positive value is the number
    ''' of _L lines still to pass before a terminator line is emitted. CWC2PAR resets indexes 0 to 3
    ''' at the start of each call.
    ''' </summary>
    Private TestCount(4) As Long
    ''' <summary>
    ''' Arms the first free slot with Count + 1. The extra one offsets the decrement that CWC2PAR
    ''' applies at the end of the same line that armed it, so the terminator follows Count further
    ''' _L lines. Example: Count 1 stores 2; the arming line brings it to 1, and the next _L line to
    ''' 0, which appends _M 0xD0000000 after that line's output. With all four slots busy, the
    ''' request is dropped without notice.
    ''' </summary>
    Public Sub SetTestLoopCount(ByVal Count As Integer)
        Dim i As Integer
        For i = 0 To 3
            If TestCount(i) = -1 Then
                TestCount(i) = Count + 1
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Converts CWC text to PAR text, where each converted code becomes _M lines. Most addresses
    ''' are a word's low 28 bits plus 0x8800000, printed as seven digits after a one-digit code.
    ''' Example: 0x0123456 + 0x8800000 = 0x8923456, so a type 2 line prints _M 0x08923456; masked
    ''' addresses of 0x7800000 or more give eight digits and a nine-digit field. Types 13 and 14 arm
    ''' TestCount countdowns that later append _M 0xD0000000 lines.
    ''' </summary>
    Public Function CWC2PAR(ByVal CodeString As String) As String
        CodeString = CodeString.Replace(vbCrLf, vbLf)
        CodeString = CodeString.Replace(vbCr, vbLf)
        Dim CodeStringList() As String = CodeString.Split({vbLf}, StringSplitOptions.None)
        Dim Result As New System.Text.StringBuilder()
        Dim CodeState As New CodeState_CWC2PAR
        Dim i, k As Integer

        ' All four countdown slots start free, so nothing armed by an earlier call carries over.
        TestCount(0) = -1
        TestCount(1) = -1
        TestCount(2) = -1
        TestCount(3) = -1

        CodeState.CodeType = CT_通常

        '行数の定数化
        LineLength = CodeStringList.Length - 1
        For i = 0 To LineLength
            LS(i) = Split(CodeStringList(i), " ")
        Next i

        For i = 0 To LineLength
            Select Case LS(i)(0)
                Case "_C0", "_C1"
                    ' Both header kinds become _C0, with the words from index 1 passed through
                    ' ゆーてぃりてぃ.配列を文字に変換. Header lines skip the countdown below, so they never use
                    ' up a TestCount step.
                    Result.Append("_C0 " + ゆーてぃりてぃ.配列を文字に変換(LS(i), 1, "") + vbCrLf)
                Case "_L"
                    ' Short _L lines are copied, and Continue For skips the countdown, so they do
                    ' not count toward a pending terminator.
                    If LS(i).Length < 3 Then
                        Result.Append(CodeStringList(i) + vbCrLf)
                        Continue For
                    End If
                    ' CodeType persists across lines exactly as in CWC2PME, carrying a first
                    ' line's fields to the next _L line.
                    Select Case CodeState.CodeType
                        Case CT_通常
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                Case 0
                                    ' Types 0, 1 and 2 differ only in the leading digit (2, 1 or
                                    ' 0), and type 12 shares type 2's form. The value is word 2 as
                                    ' parsed.
                                    Result.Append(String.Format("_M 0x2{0,7:X7} 0x{1,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2))))
                                Case 1
                                    Result.Append(String.Format("_M 0x1{0,7:X7} 0x{1,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2))))
                                Case 2, 12
                                    Result.Append(String.Format("_M 0x0{0,7:X7} 0x{1,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2))))
                                Case 3
                                    Select Case GetFlag(C言語0x変換(LS(i)(1)), 2)
                                        Case 1
                                            ' Subtypes 1 and 2 put the amount between a DB line
                                            ' and a D8 line on the same address and close with a
                                            ' D3 line; subtypes 3 and 4 use DA and D7 instead.
                                            Result.Append(String.Format("_M 0xDB000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            Result.Append(String.Format("_M 0xD4000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFF))
                                            Result.Append(String.Format("_M 0xD8000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                        Case 2
                                            Result.Append(String.Format("_M 0xDB000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            ' Subtypes 2 and 4 print the D4 amount as 0xFFFF
                                            ' followed by 0x10000 minus its low 16 bits, which is
                                            ' the 32-bit two's complement. Example: 5 gives
                                            ' 0xFFFB, printed as 0xFFFFFFFB. An amount of 0 gives
                                            ' 0x10000, which X4 prints as five digits.
                                            Result.Append(String.Format("_M 0xD4000000 0xFFFF{0,4:X4}" + vbCrLf, &H10000 - (C言語0x変換(LS(i)(1)) And &HFFFF)))
                                            Result.Append(String.Format("_M 0xD8000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                        Case 3
                                            Result.Append(String.Format("_M 0xDA000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            Result.Append(String.Format("_M 0xD4000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_M 0xD7000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                        Case 4
                                            Result.Append(String.Format("_M 0xDA000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            Result.Append(String.Format("_M 0xD4000000 0xFFFF{0,4:X4}" + vbCrLf, &H10000 - (C言語0x変換(LS(i)(1)) And &HFFFF)))
                                            Result.Append(String.Format("_M 0xD7000000 0x{0,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                        Case 5
                                            ' Subtypes 5 and 6 keep the address without the
                                            ' 0x8800000; the second-line branches add it.
                                            CodeState.AddressBuf = C言語0x変換(LS(i)(2)) And &HFFFFFFF
                                            CodeState.CodeType = CT_4Byte加算
                                        Case 6
                                            CodeState.AddressBuf = C言語0x変換(LS(i)(2)) And &HFFFFFFF
                                            CodeState.CodeType = CT_4Byte減算
                                        Case Else

                                    End Select
                                Case 4
                                    ' Type 4 stores count - 1 and the step in bytes (word 2's low
                                    ' 16 bits times 4), as CWC2PME does; the second line prints
                                    ' the step minus 4.
                                    CodeState.AddressBuf = C言語0x変換(LS(i)(1)) And &HFFFFFFF
                                    CodeState.LoopCount = ((C言語0x変換(LS(i)(2)) >> &H10) And &HFFFF) - 1
                                    CodeState.AddressOffset = (C言語0x変換(LS(i)(2)) And &HFFFF) * 4
                                    CodeState.CodeType = CT_4Byteシリアル
                                Case 5
                                    CodeState.AddressBuf = C言語0x変換(LS(i)(1)) And &HFFFFFFF
                                    ' The length from word 2 is kept as is; unlike CWC2PME, no one
                                    ' is subtracted here.
                                    CodeState.ValueBuf = (C言語0x変換(LS(i)(2)) And &HFFFF)
                                    CodeState.CodeType = CT_コピー
                                Case 6
                                    ' Type 6 adds 0x8800000 once here, because the pointer
                                    ' branches print AddressBuf directly in their 6 and B lines.
                                    CodeState.AddressBuf = (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000
                                    CodeState.ValueBuf = C言語0x変換(LS(i)(2)) And &HFFFFFFFF
                                    CodeState.CodeType = CT_ポインター初期
                                Case 7
                                    ' Type 7 yields the 変換不可 marker line instead of code.
                                    Result.Append("変換不可" + vbCrLf)
                                Case 8
                                    ' Type 8 stores the count and step as CWC2PME does; the second
                                    ' line turns the step into the DC field as step - 1 or step *
                                    ' 2 - 2.
                                    CodeState.AddressBuf = C言語0x変換(LS(i)(1)) And &HFFFFFFF
                                    CodeState.LoopCount = ((C言語0x変換(LS(i)(2)) >> &H10) And &HFFFF) - 1
                                    CodeState.AddressOffset = C言語0x変換(LS(i)(2)) And &HFFFF
                                    CodeState.CodeType = CT_12Byteシリアル
                                Case 13
                                    ' Type 13 sub-kinds 0 (16-bit value) and 2 (8-bit value) each
                                    ' become one _M line. Its leading digit is 9, A, 7 or 8 for
                                    ' GetFlag(word 2, 2) values 0 to 3. Both then arm a countdown
                                    ' of 1, so a D0 line follows the next _L line.
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0
                                            Select Case GetFlag(C言語0x変換(LS(i)(2)), 2)
                                                Case 0
                                                    Result.Append(String.Format("_M 0x9{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case 1
                                                    Result.Append(String.Format("_M 0xA{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case 2
                                                    Result.Append(String.Format("_M 0x7{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case 3
                                                    Result.Append(String.Format("_M 0x8{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFFFF))
                                                Case Else
                                                    Result.Append("変換不可　D:未知のコード" + vbCrLf)
                                            End Select
                                            ' The countdown is armed even when the Case Else
                                            ' marker line was written instead of code.
                                            SetTestLoopCount(1)
                                        Case 2
                                            ' The byte value is placed according to the parity of
                                            ' word 1's masked address. An even address keeps its
                                            ' own address with value 0xFF0000vv; an odd address
                                            ' uses the address one lower with value 0x00FFvv00.
                                            ' Example: address 0x1235 becomes 0x1234 + 0x8800000,
                                            ' and value 0x7F prints as 0x00FF7F00.
                                            Select Case (C言語0x変換(LS(i)(1)) And &HFFFFFFF) Mod 2
                                                Case 0
                                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 2)
                                                        Case 0
                                                            Result.Append(String.Format("_M 0x9{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case 1
                                                            Result.Append(String.Format("_M 0xA{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case 2
                                                            Result.Append(String.Format("_M 0x7{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case 3
                                                            Result.Append(String.Format("_M 0x8{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case Else
                                                            Result.Append("変換不可　D:未知のコード" + vbCrLf)
                                                    End Select
                                                Case 1
                                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 2)
                                                        Case 0
                                                            Result.Append(String.Format("_M 0x9{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case 1
                                                            Result.Append(String.Format("_M 0xA{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case 2
                                                            Result.Append(String.Format("_M 0x7{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case 3
                                                            Result.Append(String.Format("_M 0x8{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(2)) And &HFF))
                                                        Case Else
                                                            Result.Append("変換不可　D:未知のコード" + vbCrLf)
                                                    End Select
                                            End Select
                                            SetTestLoopCount(1)
                                        Case 1
                                            ' Sub-kinds 1, 3 and 4 to 7 write marker text only and
                                            ' arm no countdown.
                                            Result.Append("変換不可　簡易パッドコード" + vbCrLf)
                                        Case 3
                                            Result.Append("変換不可　簡易パッドコードJoker" + vbCrLf)
                                        Case 4, 5, 6, 7
                                            Result.Append("変換エラー　アドレス比較変換未実装" + vbCrLf)
                                        Case Else
                                    End Select
                                Case 14
                                    ' Type 14 takes the address from word 2 and the value from
                                    ' word 1, the reverse of type 13. GetFlag(word 1, 1) picks the
                                    ' 16-bit form (0) or the parity-based 8-bit form (1).
                                    ' GetFlag(word 2, 0) picks the leading digit with the same
                                    ' 9/A/7/8 order.
                                    Select Case GetFlag(C言語0x変換(LS(i)(1)), 1)
                                        Case 0
                                            Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                                Case 0
                                                    Result.Append(String.Format("_M 0x9{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFFFF))
                                                Case 1
                                                    Result.Append(String.Format("_M 0xA{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFFFF))
                                                Case 2
                                                    Result.Append(String.Format("_M 0x7{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFFFF))
                                                Case 3
                                                    Result.Append(String.Format("_M 0x8{0,7:X7} 0x0000{1,4:X4}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            End Select
                                        Case 1
                                            ' Here the parity comes from word 2, which is type
                                            ' 14's address word.
                                            Select Case (C言語0x変換(LS(i)(2)) And &HFFFFFFF) Mod 2
                                                Case 0
                                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                                        Case 0
                                                            Result.Append(String.Format("_M 0x9{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFF))
                                                        Case 1
                                                            Result.Append(String.Format("_M 0xA{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFF))
                                                        Case 2
                                                            Result.Append(String.Format("_M 0x7{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFF))
                                                        Case 3
                                                            Result.Append(String.Format("_M 0x8{0,7:X7} 0xFF0000{1,2:X2}" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000, C言語0x変換(LS(i)(1)) And &HFF))
                                                    End Select
                                                Case 1
                                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                                        Case 0
                                                            Result.Append(String.Format("_M 0x9{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(1)) And &HFF))
                                                        Case 1
                                                            Result.Append(String.Format("_M 0xA{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(1)) And &HFF))
                                                        Case 2
                                                            Result.Append(String.Format("_M 0x7{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(1)) And &HFF))
                                                        Case 3
                                                            Result.Append(String.Format("_M 0x8{0,7:X7} 0x00FF{1,2:X2}00" + vbCrLf, (C言語0x変換(LS(i)(2)) And &HFFFFFFF) + &H8800000 - 1, C言語0x変換(LS(i)(1)) And &HFF))
                                                    End Select
                                            End Select
                                    End Select
                                    ' The countdown length is bits 16 to 23 of word 1, and it is
                                    ' armed for every type 14 line, whichever branch above ran.
                                    ' Example: word 1 = 0x00031234 arms 3, so the D0 line follows
                                    ' the third later _L line.
                                    SetTestLoopCount((C言語0x変換(LS(i)(1)) >> &H10) And &HFF)
                                Case Else
                                    Result.Append(CodeStringList(i) + vbCrLf)
                            End Select
                        Case CT_4Byte加算
                            ' Add second line: D9 and D6 lines on the stored address plus
                            ' 0x8800000 surround the amount in D4, and a D3 line closes the block.
                            Result.Append(String.Format("_M 0xD9000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                            Result.Append(String.Format("_M 0xD4000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFFF))
                            Result.Append(String.Format("_M 0xD6000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                            CodeState.CodeType = CT_通常
                        Case CT_4Byte減算
                            Result.Append(String.Format("_M 0xD9000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                            ' Subtract puts the amount in D4 in the same 0xFFFF-prefixed two's
                            ' complement form as type 3 subtypes 2 and 4.
                            Result.Append(String.Format("_M 0xD4000000 0xFFFF{0,4:X4}" + vbCrLf, &H10000 - (C言語0x変換(LS(i)(1)) And &HFFFF)))
                            Result.Append(String.Format("_M 0xD6000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                            CodeState.CodeType = CT_通常
                        Case CT_コピー
                            ' Copy second line: the source address goes into a D3 line, the
                            ' destination (word 1) and the length go into an F line, and a plain
                            ' D3 line follows.
                            Result.Append(String.Format("_M 0xD3000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                            Result.Append(String.Format("_M 0xF{0,7:X7} 0x{1,8:X8}" + vbCrLf, (C言語0x変換(LS(i)(1)) And &HFFFFFFF) + &H8800000, CodeState.ValueBuf))
                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                            CodeState.CodeType = CT_通常
                        Case CT_4Byteシリアル
                            ' 4-byte serial: D5 carries word 1, C0 the count - 1, D6 the start
                            ' address, DC the step minus 4 and D4 word 2, followed by D1 and D3.
                            ' Example: a first-line word 2 of 0x00050002 gives C0 0x00000004 and
                            ' DC 0x00000004.
                            Result.Append(String.Format("_M 0xD5000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFFFFFF))
                            Result.Append(String.Format("_M 0xC0000000 0x{0,8:X8}" + vbCrLf, CodeState.LoopCount))
                            Result.Append(String.Format("_M 0xD6000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                            Result.Append(String.Format("_M 0xDC000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressOffset - 4))
                            Result.Append(String.Format("_M 0xD4000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFFFFFF))
                            Result.Append(String.Format("_M 0xD1000000 0x00000000" + vbCrLf))
                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                            CodeState.CodeType = CT_通常
                        Case CT_12Byteシリアル
                            ' 12-byte serial. GetFlag(word 1, 0) equal to 0 selects D8 with DC =
                            ' step - 1 and 0xFF masks; 1 selects D7 with DC = step * 2 - 2 and
                            ' 0xFFFF masks. Any other value emits nothing and keeps the state.
                            ' Example: step 3 gives DC 2 in the first form and DC 4 in the second.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                Case 0
                                    Result.Append(String.Format("_M 0xD5000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFF))
                                    Result.Append(String.Format("_M 0xC0000000 0x{0,8:X8}" + vbCrLf, CodeState.LoopCount))
                                    Result.Append(String.Format("_M 0xD8000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                                    Result.Append(String.Format("_M 0xDC000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressOffset - 1))
                                    Result.Append(String.Format("_M 0xD4000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFF))
                                    Result.Append(String.Format("_M 0xD1000000 0x00000000" + vbCrLf))
                                    Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                    CodeState.CodeType = CT_通常
                                Case 1
                                    Result.Append(String.Format("_M 0xD5000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                    Result.Append(String.Format("_M 0xC0000000 0x{0,8:X8}" + vbCrLf, CodeState.LoopCount))
                                    Result.Append(String.Format("_M 0xD7000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressBuf + &H8800000))
                                    Result.Append(String.Format("_M 0xDC000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressOffset * 2 - 2))
                                    Result.Append(String.Format("_M 0xD4000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF))
                                    Result.Append(String.Format("_M 0xD1000000 0x00000000" + vbCrLf))
                                    Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                    CodeState.CodeType = CT_通常
                            End Select
                        Case CT_ポインター初期
                            ' Pointer second line. GetFlag(word 1, 7) equal to 0 keeps waiting, 1
                            ' completes a single-level write, and any other value stores settings
                            ' for a third line.
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 7)
                                Case 0
                                Case 1
                                    ' Each single-level form loads the base with 6 and B lines on
                                    ' AddressBuf, writes, and closes with D3 and D0. Selectors 0
                                    ' to 2 place word 2's low 16 bits in the write line itself.
                                    ' Selectors 3 to 5 emit a negative DC offset through
                                    ' PAR_PointerCalc and write at offset 0. Other selectors emit
                                    ' nothing, but the code still ends.
                                    Select Case (C言語0x変換(LS(i)(1)) >> 16) And &HFFFF
                                        Case 0
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0x2{0,7:X7} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF, CodeState.ValueBuf And &HFF))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 1
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0x1{0,7:X7} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF, CodeState.ValueBuf And &HFFFF))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 2
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0x0{0,7:X7} 0x{1,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF, CodeState.ValueBuf))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 3
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(2))))
                                            Result.Append(String.Format("_M 0x20000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueBuf And &HFF))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 4
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(2))))
                                            Result.Append(String.Format("_M 0x10000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueBuf And &HFFFF))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 5
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(2))))
                                            Result.Append(String.Format("_M 0x00000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueBuf))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                    End Select
                                    CodeState.CodeType = CT_通常
                                Case Else
                                    ' Third-line form: stores LoopCount, the 16-bit offset and
                                    ' per-selector write settings. Selectors 0 to 2 use
                                    ' PointerType 0 and selectors 3 to 5 use PointerType 1.
                                    ' ByteType/ByteINI/AndMask are 2/1/&HFF, 1/2/&HFFFF or
                                    ' 0/4/&HFFFFFFFF. An out-of-range selector keeps the earlier
                                    ' values.
                                    CodeState.LoopCount = C言語0x変換(LS(i)(1)) And &HFFFF
                                    CodeState.AddressOffset = C言語0x変換(LS(i)(2)) And &HFFFF
                                    Select Case (C言語0x変換(LS(i)(1)) >> 16) And &HFFFF
                                        Case 0
                                            CodeState.ByteType = 2
                                            CodeState.ByteINI = 1
                                            CodeState.PointerType = 0
                                            CodeState.AndMask = &HFF
                                        Case 1
                                            CodeState.ByteType = 1
                                            CodeState.ByteINI = 2
                                            CodeState.PointerType = 0
                                            CodeState.AndMask = &HFFFF
                                        Case 2
                                            CodeState.ByteType = 0
                                            CodeState.ByteINI = 4
                                            CodeState.PointerType = 0
                                            CodeState.AndMask = &HFFFFFFFF
                                        Case 3
                                            CodeState.ByteType = 2
                                            CodeState.ByteINI = 1
                                            CodeState.PointerType = 1
                                            CodeState.AndMask = &HFF
                                        Case 4
                                            CodeState.ByteType = 1
                                            CodeState.ByteINI = 2
                                            CodeState.PointerType = 1
                                            CodeState.AndMask = &HFFFF
                                        Case 5
                                            CodeState.ByteType = 0
                                            CodeState.ByteINI = 4
                                            CodeState.PointerType = 1
                                            CodeState.AndMask = &HFFFFFFFF
                                    End Select
                                    CodeState.CodeType = CT_ポインター2nd
                            End Select
                        Case CT_ポインター2nd
                            Select Case GetFlag(C言語0x変換(LS(i)(1)), 0)
                                Case 1
                                    ' GetFlag 1 form: C0 takes the type 6 value minus one, DB the
                                    ' stored offset and D8 word 1's low 16 bits, followed by D1,
                                    ' D3 and D0.
                                    Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    Result.Append(String.Format("_M 0xC0000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueBuf - 1))
                                    Result.Append(String.Format("_M 0xDB000000 0x{0,8:X8}" + vbCrLf, CodeState.AddressOffset))
                                    Result.Append(String.Format("_M 0xD8000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(1)) And &HFFFF))
                                    Result.Append(String.Format("_M 0xD1000000 0x00000000" + vbCrLf))
                                    Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                    Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                    CodeState.CodeType = CT_通常
                                Case 2
                                    ' GetFlag(word 2, 0) sets the chain. Each pointer level is a
                                    ' DC offset from PAR_PointerCalc followed by a B0000000 line.
                                    ' Word 1 is the first level (positive here), word 2 an
                                    ' optional second level (0 none, 2 positive, 3 negative), and
                                    ' the stored offset the last level. The write line's digit is
                                    ' ByteType and its value is ValueBuf And AndMask.
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(0, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            ' PointerType decides whether the last, stored offset
                                            ' is printed as is or as its 16-bit negative form.
                                            Result.Append(PAR_PointerCalc(CodeState.PointerType, CodeState.AddressOffset))
                                            Result.Append(String.Format("_M 0x{0,1:X1}0000000 0x{1,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.ValueBuf And CodeState.AndMask))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 2
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(0, C言語0x変換(LS(i)(1))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(0, C言語0x変換(LS(i)(2))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(CodeState.PointerType, CodeState.AddressOffset))
                                            Result.Append(String.Format("_M 0x{0,1:X1}0000000 0x{1,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.ValueBuf And CodeState.AndMask))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 3
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(0, C言語0x変換(LS(i)(1))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(2))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(CodeState.PointerType, CodeState.AddressOffset))
                                            Result.Append(String.Format("_M 0x{0,1:X1}0000000 0x{1,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.ValueBuf And CodeState.AndMask))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                    End Select
                                    CodeState.CodeType = CT_通常
                                Case 3
                                    ' Same chain as above, but with word 1 as a negative first
                                    ' level.
                                    Select Case GetFlag(C言語0x変換(LS(i)(2)), 0)
                                        Case 0
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(1)) And &HFFFF))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(CodeState.PointerType, CodeState.AddressOffset))
                                            Result.Append(String.Format("_M 0x{0,1:X1}0000000 0x{1,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.ValueBuf And CodeState.AndMask))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 2
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(1))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(0, C言語0x変換(LS(i)(2))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(CodeState.PointerType, CodeState.AddressOffset))
                                            Result.Append(String.Format("_M 0x{0,1:X1}0000000 0x{1,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.ValueBuf And CodeState.AndMask))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                        Case 3
                                            Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(1))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(1, C言語0x変換(LS(i)(2))))
                                            Result.Append(String.Format("_M 0xB0000000 0x00000000" + vbCrLf))
                                            Result.Append(PAR_PointerCalc(CodeState.PointerType, CodeState.AddressOffset))
                                            Result.Append(String.Format("_M 0x{0,1:X1}0000000 0x{1,8:X8}" + vbCrLf, CodeState.ByteType, CodeState.ValueBuf And CodeState.AndMask))
                                            Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))

                                    End Select
                                    CodeState.CodeType = CT_通常
                                Case 4, 5, 6, 7, 8

                                Case 9
                                    ' Serial pointer write: D5 holds the type 6 value, C0 holds
                                    ' LoopCount - 1, and D6, D7 or D8 (6 + ByteType) carry the
                                    ' stored offset. DC is (word 1's low 16 bits - 1) times
                                    ' ByteINI. Example: ByteType 1, ByteINI 2 and word 1 ending in
                                    ' 0003 give D7 and DC 0x00000004.
                                    Result.Append(String.Format("_M 0x6{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    Result.Append(String.Format("_M 0xB{0,7:X7} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                                    Result.Append(String.Format("_M 0xD5000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueBuf And &HFFFFFFFF))
                                    Result.Append(String.Format("_M 0xC0000000 0x{0,8:X8}" + vbCrLf, CodeState.LoopCount - 1))
                                    Result.Append(String.Format("_M 0xD{0,1:X1}000000 0x{1,8:X8}" + vbCrLf, 6 + CodeState.ByteType, CodeState.AddressOffset))
                                    CodeState.ByteType *= 2
                                    If CodeState.ByteType = 0 Then CodeState.ByteType = 1
                                    Result.Append(String.Format("_M 0xDC000000 0x{0,8:X8}" + vbCrLf, ((C言語0x変換(LS(i)(1)) And &HFFFF) - 1) * CodeState.ByteINI))
                                    ' D4 carries word 2's low 16 bits, before the closing D1, D3
                                    ' and D0 lines.
                                    Result.Append(String.Format("_M 0xD4000000 0x{0,8:X8}" + vbCrLf, C言語0x変換(LS(i)(2)) And &HFFFF))
                                    Result.Append(String.Format("_M 0xD1000000 0x00000000" + vbCrLf))
                                    Result.Append(String.Format("_M 0xD3000000 0x00000000" + vbCrLf))
                                    Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                                    CodeState.CodeType = CT_通常
                            End Select
                        Case Else
                            Result.Append(CodeStringList(i) + vbCrLf)
                            Continue For
                    End Select

                    ' Runs after every converted _L line, including the first line of a multi-line
                    ' code. Each slot drops by one, and the clamp keeps free slots at -1. A slot
                    ' reaching 0 appends one _M 0xD0000000 line after this line's output, so two
                    ' slots reaching 0 together append two lines.
                    For k = 0 To 3
                        TestCount(k) -= 1
                        If TestCount(k) < -1 Then TestCount(k) = -1
                        If TestCount(k) = 0 Then
                            Result.Append(String.Format("_M 0xD0000000 0x00000000" + vbCrLf))
                        End If
                    Next k
                Case Else
                    Result.Append(CodeStringList(i) + vbCrLf)
            End Select
        Next i

        Return Result.ToString()
    End Function

    ''' <summary>
    ''' Builds one DC line for a pointer offset. Flag 0 prints the low 16 bits as is, and Flag 1
    ''' prints 0xFFFF followed by 0x10000 minus them. Example: Offset 0x10 gives 0x00000010 with
    ''' Flag 0 and 0xFFFFFFF0 with Flag 1. Callers pass 0, 1 or PointerType, which the pointer setup
    ''' sets to 0 or 1.
    ''' </summary>
    Private Function PAR_PointerCalc(ByVal Flag As Integer, ByVal Offset As Long) As String
        Select Case Flag
            Case 0
                Return String.Format("_M 0xDC000000 0x{0,8:X8}" + vbCrLf, Offset And &HFFFF)
            Case 1
                Return String.Format("_M 0xDC000000 0xFFFF{0,4:X4}" + vbCrLf, &H10000 - (Offset And &HFFFF))
            Case Else
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' Returns the full path of Name plus .txt inside code/cwc_conv/, or Nothing when the name
    ''' leads out of that folder, for example through "..", or holds characters that are invalid in
    ''' a path. The base resolves against the current directory, not the program folder.
    ''' </summary>
    Private Function GetCodeFilePath(ByVal Name As String) As String
        ' GetFullPath keeps the trailing separator of code/cwc_conv/, so the prefix test below
        ' also turns away sibling folders whose names merely start with cwc_conv.
        Dim BaseDir As String = System.IO.Path.GetFullPath("code/cwc_conv/")
        Dim FullPath As String
        Try
            ' Path.Combine returns Name by itself when Name is rooted, so an absolute name reaches
            ' the prefix test and is refused there unless it points inside the folder.
            FullPath = System.IO.Path.GetFullPath(System.IO.Path.Combine(BaseDir, Name + ".txt"))
        Catch ex As Exception
            Return Nothing
        End Try
        If Not FullPath.StartsWith(BaseDir, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return FullPath
    End Function

    ''' <summary>
    ''' Splits text at _S lines into separate files. Each valid _S line names the next file, and the
    ''' lines after it, up to the next valid _S line or the end, are written there followed by _END.
    ''' Lines before the first valid _S line are dropped, and _G lines are dropped everywhere. An _S
    ''' line with no name or a refused name stays as ordinary content. The outcome is reported in a
    ''' message box, and the shared LS and LineLength are overwritten.
    ''' </summary>
    Public Sub Make_PMEtanCodeFile(ByVal CodeString As String)
        '_SでCodeファイルを識別して名前別に分割する処理

        '改行の統一
        System.IO.Directory.CreateDirectory("code/cwc_conv/")
        CodeString = CodeString.Replace(vbCrLf, vbLf)
        CodeString = CodeString.Replace(vbCr, vbLf)

        Dim CodeStringList() As String = CodeString.Split({vbLf}, StringSplitOptions.None)
        Dim Result As New System.Text.StringBuilder()
        ' True while no file is open. It turns False once the first StreamWriter exists, and it
        ' decides whether an _S line and the end of input must flush and close a file.
        Dim CalledSW As Boolean = True
        ' Files are written in Shift-JIS rather than StreamWriter's default UTF-8.
        Dim EncodePMETan As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift-JIS")
        Dim SW As System.IO.StreamWriter = Nothing
        Dim i As Integer

        LineLength = CodeStringList.Length - 1
        For i = 0 To LineLength
            ' Each line is split only so its first word can be read; the output keeps the original
            ' line text.
            LS(i) = Split(CodeStringList(i), " ")
            Select Case LS(i)(0)
                Case "_S"
                    ' An _S line needs a second word as the file name; without one it is kept as
                    ' content.
                    If LS(i).Length < 2 Then
                        Result.Append(CodeStringList(i) + vbCrLf)
                        Continue For
                    End If
                    Dim CodeFilePath As String = GetCodeFilePath(LS(i)(1))
                    If CodeFilePath Is Nothing Then
                        Result.Append(CodeStringList(i) + vbCrLf)
                        Continue For
                    End If
                    ' Only an open writer is flushed. At the first valid _S, the buffer instead
                    ' holds the lines before it, which the Clear below discards.
                    If CalledSW = False Then
                        'すでに開かれている場合は
                        '終了処理をしてからファイルを閉じる
                        Result.Append("_END" + vbCrLf) '終了処理
                        SW.Write(Result.ToString()) '書き込み
                        SW.Close() '終了処理
                    End If
                    ' The False argument overwrites, so an _S name used twice in one text leaves
                    ' only the part after its last occurrence.
                    SW = New System.IO.StreamWriter(CodeFilePath, False, EncodePMETan)
                    Result.Clear()
                    CalledSW = False
                ' _G lines are left out of every file.
                Case "_G"
                    Continue For
                Case Else
                    Result.Append(CodeStringList(i) + vbCrLf)
            End Select
        Next i
        ' Flushes and closes the last open file; the message names the folder, not the individual
        ' files.
        If CalledSW = False Then
            Result.Append("_END" + vbCrLf) '終了処理
            SW.Write(Result.ToString()) '書き込み
            SW.Close() '終了処理
            MsgBox("保存完了" + vbCrLf + "code/cwc_conv/ にファイルを保存しました。")
        Else
            MsgBox("_S [ファイル名]が見つかりませんでした。" + vbCrLf + "_S [ファイル名]を認識してファイルを作成します。")
        End If
    End Sub
End Module
