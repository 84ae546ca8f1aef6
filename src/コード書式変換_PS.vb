''' <summary>
''' Converts text made of lines holding two hex words into lines of mnemonics such as _NWR, _CPY,
''' _PST, _TES, _OFF, _MLS and _PAD, and copies other lines through unchanged. PSPAR2PME drives the
''' conversion with a small state machine kept in CodeState_PSPAR2PME. Most codes produce output at
''' once, but serial, extended serial and copy headers only store parameters and are written when
''' the next code line arrives. Conditional codes need to know how many output lines follow them, so
''' PSPAR2PME calls CalcPMECodeLength, which replays the same state rules over later lines without
''' writing anything. Both functions read the split lines in LS and the module-level LineLength,
''' which PSPAR2PME fills and sets before any lookahead runs.
''' </summary>
Module コード書式変換_PS
    ''' <summary>
    ''' Holds the decoded fields of the current code line and the parameters that a header carries
    ''' over to its data line; CodeType selects which rules apply to the next code line.
    ''' </summary>
    Private Structure CodeState_PSPAR2PME
        Dim CodeType As Integer

        ''' <summary>
        ''' Flag0 is bits 28–31 of the first word, Flag1 is bits 24–27, and Address holds the low 24
        ''' bits.
        ''' </summary>
        Dim Flag0 As Integer
        Dim Flag1 As Integer

        Dim Address As Int64
        Dim Value As Int64
        ''' <summary>
        ''' Set by a copy header (Flag0 12): the source address and the repeat count minus one, kept
        ''' until the next line supplies the destination.
        ''' </summary>
        Dim AddressBuf As Int64
        Dim ValueBuf As Int64

        ''' <summary>
        ''' Set by serial headers: the address step, the value step and the loop count minus one,
        ''' later written into the _OFF and _MLS lines around the data line.
        ''' </summary>
        Dim AddressOffset As Int64
        Dim ValueOffset As Int64
        Dim LoopCount As Integer
    End Structure

    ''' <summary>
    ''' These are the values for CodeState.CodeType. CT_通常 means the next line starts a new code;
    ''' the others mean the next code line completes a pending header.
    ''' </summary>
    Private Const CT_通常 As Integer = 0
    Private Const CT_ポインタ As Integer = 1
    Private Const CT_シリアル As Integer = 2
    Private Const CT_シリアルXT As Integer = 3
    Private Const CT_コピー As Integer = 4

    '変換中の文の最終行
    Private LineLength As Integer

    ''' <summary>
    ''' Returns how many output lines PSPAR2PME would emit for input lines Start through
    ''' Start+Length. It uses a fresh state that begins in CT_通常 and the same per-branch counts as
    ''' PSPAR2PME, so any change to the lines one function emits must be mirrored in the other.
    ''' Nothing is written, and the caller's state is not touched.
    ''' </summary>
    Private Function CalcPMECodeLength(ByVal Start As Integer, ByVal Length As Integer) As Integer
        Dim Counter As Integer
        Dim CodeState As CodeState_PSPAR2PME

        CalcPMECodeLength = 0
        CodeState.CodeType = CT_通常
        ' The range is inclusive, so a call with Length 1 examines two lines, enough for a serial
        ' or copy header and the data line it needs.
        For Counter = Start To Start + Length
            ' Stops at the last line index stored by PSPAR2PME, so lookahead near the end of the
            ' text stays within the filled LS entries.
            If Counter > LineLength Then Exit For
            ' Lines that fail these checks are not counted and leave the state as it was.
            If (LS(Counter).Length >= 2) Then
                If ((Check_16進数(LS(Counter)(0)) And Check_16進数(LS(Counter)(1))) = 1) Then
                    ' Decoding is identical to PSPAR2PME; for example, the word 30123456 gives
                    ' Flag0 3, Flag1 0 and Address 0x123456.
                    CodeState.Flag0 = (CLng("&H" + LS(Counter)(0)) >> 28) And 15
                    CodeState.Flag1 = (CLng("&H" + LS(Counter)(0)) >> 24) And 15
                    CodeState.Address = CLng("&H" + LS(Counter)(0)) And 16777215
                    CodeState.Value = CLng("&H" + LS(Counter)(1))

                    Select Case CodeState.CodeType
                        Case CT_通常
                            ' Each count equals the number of lines the matching branch of
                            ' PSPAR2PME appends: one for an 8- or 16-bit write, two for a
                            ' copy/paste pair or a compare, and none for headers that only change
                            ' the state.
                            Select Case CodeState.Flag0
                                Case 3
                                    CalcPMECodeLength = CalcPMECodeLength + 1
                                Case 8
                                    CalcPMECodeLength = CalcPMECodeLength + 1
                                Case &H1
                                    Select Case CodeState.Flag1
                                        Case 0
                                            CalcPMECodeLength = CalcPMECodeLength + 2
                                        Case 1
                                            CalcPMECodeLength = CalcPMECodeLength + 2
                                        Case &HF
                                            CalcPMECodeLength = CalcPMECodeLength + 1
                                    End Select
                                ' Serial headers add nothing yet; their output is counted when the
                                ' data line is reached in the CT_シリアル branch.
                                Case 5
                                    CodeState.AddressOffset = CodeState.Address And &HFF
                                    CodeState.ValueOffset = CodeState.Value And &HFFFF
                                    CodeState.LoopCount = ((CodeState.Address >> 8) And &HFF) - 1
                                    CodeState.CodeType = CT_シリアル
                                Case 11
                                    CodeState.AddressOffset = CodeState.Address And &HFFFF
                                    CodeState.ValueOffset = CodeState.Value And &HFFFF
                                    CodeState.LoopCount = ((CLng("&H" + LS(Counter)(0)) >> 16) And &HFFF) - 1
                                    CodeState.CodeType = CT_シリアルXT
                                Case 9
                                    CalcPMECodeLength = CalcPMECodeLength + 2
                                Case 7, 13
                                    Select Case CodeState.Flag1
                                        Case 0, 1, 2, 3
                                            CalcPMECodeLength = CalcPMECodeLength + 2
                                        Case 4
                                            CalcPMECodeLength = CalcPMECodeLength + 1
                                    End Select
                                Case 14
                                    CalcPMECodeLength = CalcPMECodeLength + 1
                                    ' Flag1 0–3 add a _TES line after the _CPY; any other Flag1
                                    ' leaves only the _CPY.
                                    If CodeState.Flag1 <= 3 Then CalcPMECodeLength = CalcPMECodeLength + 1
                                Case 2
                                    If CodeState.Flag1 <= 1 Then CalcPMECodeLength = CalcPMECodeLength + 2
                                Case 12
                                    Select Case CodeState.CodeType
                                        Case CT_ポインタ

                                        Case CT_通常, CT_シリアル
                                            CodeState.AddressBuf = CodeState.Address
                                            CodeState.ValueBuf = CodeState.Value - 1
                                            CodeState.CodeType = CT_コピー
                                    End Select
                                Case 4, 6, 10

                                Case Else

                            End Select
                        Case CT_ポインタ

                        ' Mirrors the pending-header branches of PSPAR2PME. An accepted data line
                        ' counts three lines (_OFF, the write, _MLS), anything else counts one
                        ' error line, and the state always returns to CT_通常.
                        Case CT_シリアル
                            Select Case CodeState.Flag0
                                Case 3, 8
                                    CalcPMECodeLength = CalcPMECodeLength + 3
                                    CodeState.CodeType = CT_通常
                                Case 4, 6, 7
                                    CalcPMECodeLength = CalcPMECodeLength + 1
                                    CodeState.CodeType = CT_通常
                                Case Else
                                    CalcPMECodeLength = CalcPMECodeLength + 1
                                    CodeState.CodeType = CT_通常
                            End Select

                        Case CT_シリアルXT
                            Select Case CodeState.Flag0
                                Case 1
                                    CalcPMECodeLength = CalcPMECodeLength + 3
                                    CodeState.CodeType = CT_通常
                                Case Else
                                    CalcPMECodeLength = CalcPMECodeLength + 1
                                    CodeState.CodeType = CT_通常
                            End Select

                        ' The line after a copy header always yields the _CPY, _PST, _MLS triple,
                        ' whatever its Flag0.
                        Case CT_コピー
                            CalcPMECodeLength = CalcPMECodeLength + 3
                            CodeState.CodeType = CT_通常
                    End Select
                End If
            End If
        Next Counter
    End Function

    ''' <summary>
    ''' Converts the whole text in one pass and returns it with every line ending in CRLF. All lines
    ''' are split into LS and LineLength is set before conversion, because conditional codes look
    ''' ahead through CalcPMECodeLength, which reads both.
    ''' </summary>
    Public Function PSPAR2PME(ByVal CodeString As String) As String
        Dim CodeState As CodeState_PSPAR2PME

        ' CRLF is turned into LF before lone CR is, so a CRLF pair becomes one break rather than
        ' two, and all three line-ending styles split the same way.
        CodeString = CodeString.Replace(vbCrLf, vbLf)
        CodeString = CodeString.Replace(vbCr, vbLf)

        ' Text that ends in a line break yields a final empty element, which is passed through as
        ' an empty line.
        Dim LineS() As String = CodeString.Split(New Char() {vbLf})
        Dim OutString As New System.Text.StringBuilder

        Dim Counter As Integer

        CodeState.CodeType = CT_通常
        ' This is the index of the last line, and CalcPMECodeLength uses it as its stopping point.
        LineLength = LineS.Length - 1
        ' Every line is split before any is converted, since lookahead from a conditional code
        ' reads LS entries of lines not yet reached.
        For Counter = 0 To LineS.Length - 1
            LS(Counter) = Split(LineS(Counter), " ")
        Next Counter

        For Counter = 0 To LineS.Length - 1
            ' Lines with fewer than two space-separated fields, or whose first two fields fail the
            ' Check_16進数 test, are copied unchanged. They do not touch CodeState, so a pending
            ' serial or copy header still applies to the next code line after them.
            If (LS(Counter).Length < 2) Then
                OutString.Append(LineS(Counter) + vbCrLf)
                Continue For
            End If
            If ((Check_16進数(LS(Counter)(0)) And Check_16進数(LS(Counter)(1))) = 0) Then
                OutString.Append(LineS(Counter) + vbCrLf)
                Continue For
            End If
            ' For example, "30123456 000000FF" gives Flag0 3, Flag1 0, Address 0x123456 and Value
            ' 0xFF. The CT_通常 branch then writes "_NWR 0x20000000 0x00123456 0x000000FF".
            CodeState.Flag0 = (CLng("&H" + LS(Counter)(0)) >> 28) And 15
            CodeState.Flag1 = (CLng("&H" + LS(Counter)(0)) >> 24) And 15
            CodeState.Address = CLng("&H" + LS(Counter)(0)) And 16777215
            CodeState.Value = CLng("&H" + LS(Counter)(1))

            Select Case CodeState.CodeType
                Case CT_通常
                    Select Case CodeState.Flag0
                        Case 3
                            ' An 8-bit write keeps only the low byte of Value under mode
                            ' 0x20000000; Flag0 8 keeps the low 16 bits under 0x40000000.
                            OutString.Append(String.Format("_NWR 0x20000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value And 255))
                        Case 8
                            OutString.Append(String.Format("_NWR 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value And 65535))
                        Case &H1
                            Select Case CodeState.Flag1
                                Case 0
                                    ' Flag1 0 and 1 produce a _CPY/_PST pair that differ only in
                                    ' the _CPY mode word. Flag1 F writes a byte to Address with 1F
                                    ' placed before its six hex digits. Any other Flag1 writes
                                    ' nothing.
                                    OutString.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value))
                                    OutString.Append(String.Format("_PST 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                                Case 1
                                    OutString.Append(String.Format("_CPY 0x40100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value))
                                    OutString.Append(String.Format("_PST 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                                Case &HF
                                    OutString.Append(String.Format("_NWR 0x20000000 0x1F{0,6:X6} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value And 255))
                            End Select
                        ' A serial header writes nothing now. For example, 5000020A 00000004 gives
                        ' AddressOffset 0x0A, ValueOffset 4 and LoopCount ((0x20A >> 8) And 0xFF)
                        ' - 1 = 1, all used when the next code line arrives.
                        Case 5
                            CodeState.AddressOffset = CodeState.Address And &HFF
                            CodeState.ValueOffset = CodeState.Value And &HFFFF
                            CodeState.LoopCount = ((CodeState.Address >> 8) And &HFF) - 1
                            CodeState.CodeType = CT_シリアル
                        Case 11
                            CodeState.AddressOffset = CodeState.Address And &HFFFF
                            CodeState.ValueOffset = CodeState.Value And &HFFFF
                            ' The count comes from bits 16–27 of the first word, which overlap
                            ' Flag1. For B0030010 it is 3 - 1 = 2, and AddressOffset is 0x0010.
                            CodeState.LoopCount = ((CLng("&H" + LS(Counter)(0)) >> 16) And &HFFF) - 1
                            CodeState.CodeType = CT_シリアルXT
                        Case 9
                            OutString.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                            ' Flag0 9 always tests with a fixed count of 1 and mode 0x00100000,
                            ' unlike the 7/D branch, which asks CalcPMECodeLength for the count.
                            OutString.Append(String.Format("_TES 0x00100000 0x00000001 0x{0,8:X8}" + vbCrLf, CodeState.Value And 65535))
                        Case &H7, &HD
                            Select Case CodeState.Flag1
                                Case 0
                                    OutString.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                                    ' The second field of _TES is the number of output lines that
                                    ' follow it, computed from the next input lines. Flag1 0–3
                                    ' choose the mode word 0x00000000, 0x00100000, 0x00300000 or
                                    ' 0x00400000, and the compared value is the low 16 bits.
                                    OutString.Append(String.Format("_TES 0x00000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 65535))
                                Case 1
                                    OutString.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                                    OutString.Append(String.Format("_TES 0x00100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 65535))
                                Case 2
                                    OutString.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                                    OutString.Append(String.Format("_TES 0x00300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 65535))
                                Case 3
                                    OutString.Append(String.Format("_CPY 0x40000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                                    OutString.Append(String.Format("_TES 0x00400000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 65535))
                                Case 4
                                    ' Flag1 4 writes a single _PAD line with the low 16 bits of
                                    ' Value and no _CPY.
                                    OutString.Append(String.Format("_PAD 0x00000000 0x00000001 0x{0,8:X8}" + vbCrLf, CodeState.Value And 65535))
                            End Select
                        Case 14
                            ' The _CPY is written for every Flag1, but a _TES follows only for
                            ' Flag1 0–3. This branch compares the low 8 bits rather than 16.
                            OutString.Append(String.Format("_CPY 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                            Select Case CodeState.Flag1
                                Case 0
                                    OutString.Append(String.Format("_TES 0x00000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 255))
                                Case 1
                                    OutString.Append(String.Format("_TES 0x00100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 255))
                                Case 2
                                    OutString.Append(String.Format("_TES 0x00300000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 255))
                                Case 3
                                    OutString.Append(String.Format("_TES 0x00400000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CalcPMECodeLength(Counter + 1, 1), CodeState.Value And 255))
                            End Select

                        Case 2
                            Select Case CodeState.Flag1
                                Case 0
                                    OutString.Append(String.Format("_CPY 0x20000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value))
                                    OutString.Append(String.Format("_PST 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                                Case 1
                                    OutString.Append(String.Format("_CPY 0x20100000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value))
                                    OutString.Append(String.Format("_PST 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                            End Select
                        ' A copy header stores the source address and Value minus one, and the
                        ' next code line supplies the destination. For example, C0100000 00000004
                        ' stores AddressBuf 0x100000 and ValueBuf 3.
                        Case 12
                            Select Case CodeState.CodeType
                                Case CT_ポインタ

                                Case CT_通常, CT_シリアル
                                    CodeState.AddressBuf = CodeState.Address
                                    CodeState.ValueBuf = CodeState.Value - 1
                                    CodeState.CodeType = CT_コピー
                            End Select
                        ' Flag0 4, 6 and 10, and any Flag0 not listed, write nothing in this
                        ' state, so those lines are dropped from the output.
                        Case 4, 6, 10

                    End Select
                Case CT_ポインタ

                Case CT_シリアル
                    Select Case CodeState.Flag0
                        Case 3
                            OutString.Append(String.Format("_OFF 0x00100000 0x00000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueOffset))
                            OutString.Append(String.Format("_NWR 0x20000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value And 255))
                            OutString.Append(String.Format("_MLS 0x00000000 0x{0,8:X8} 0x0002{1,4:X4}" + vbCrLf, CodeState.AddressOffset, CodeState.LoopCount))
                            CodeState.CodeType = CT_通常
                        Case 8
                            OutString.Append(String.Format("_OFF 0x00100000 0x00000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueOffset))
                            OutString.Append(String.Format("_NWR 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value And 65535))
                            OutString.Append(String.Format("_MLS 0x00000000 0x{0,8:X8} 0x0002{1,4:X4}" + vbCrLf, CodeState.AddressOffset, CodeState.LoopCount))
                            CodeState.CodeType = CT_通常
                        Case 4, 6, 7
                            ' Any other code after a serial header is written back with the error
                            ' text appended directly, and the header's parameters are discarded.
                            OutString.Append(LineS(Counter) + "書式エラー" + vbCrLf)
                            CodeState.CodeType = CT_通常
                        Case Else
                            OutString.Append(LineS(Counter) + "書式エラー" + vbCrLf)
                            CodeState.CodeType = CT_通常
                    End Select
                ' The extended serial header accepts only Flag0 1 as its data line. That line is
                ' written as a 16-bit write under 0x40000000, wrapped in the same _OFF/_MLS pair
                ' as the plain serial case.
                Case CT_シリアルXT
                    Select Case CodeState.Flag0
                        Case &H1
                            OutString.Append(String.Format("_OFF 0x00100000 0x00000000 0x{0,8:X8}" + vbCrLf, CodeState.ValueOffset))
                            OutString.Append(String.Format("_NWR 0x40000000 0x{0,8:X8} 0x{1,8:X8}" + vbCrLf, CodeState.Address, CodeState.Value And 65535))
                            OutString.Append(String.Format("_MLS 0x00000000 0x{0,8:X8} 0x0002{1,4:X4}" + vbCrLf, CodeState.AddressOffset, CodeState.LoopCount))
                            CodeState.CodeType = CT_通常
                        Case Else
                            OutString.Append(LineS(Counter) + "書式エラー" + vbCrLf)
                            CodeState.CodeType = CT_通常
                    End Select
                Case CT_コピー
                    OutString.Append(String.Format("_CPY 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.AddressBuf))
                    OutString.Append(String.Format("_PST 0x20000000 0x{0,8:X8} 0x00000000" + vbCrLf, CodeState.Address))
                    OutString.Append(String.Format("_MLS 0x00000000 0x00000001 0x0002{0,4:X4}" + vbCrLf, CodeState.ValueBuf))
                    CodeState.CodeType = CT_通常
            End Select
        Next Counter

        ' Every appended piece ends with CRLF, so the result ends with a line break even when the
        ' input did not.
        Return OutString.ToString
    End Function

End Module
