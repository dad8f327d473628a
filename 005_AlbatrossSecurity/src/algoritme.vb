''' <summary>
''' Computes a hexadecimal digest string from an uppercased prefix plus input text, using 32-bit
''' words kept as byte arrays. SecureHashAlgorithm packs the text into a 16-word block, expands it
''' to 80 words, and runs rounds over five working registers seeded from fixed starting values. It
''' then adds the registers back into those values and prints them as hex. The Word helpers supply
''' the 32-bit addition, bitwise logic and left rotation that the rounds are built from. Assigning
''' an UnsignedWord copies only its array reference, so two words can share the same bytes.
''' </summary>
Public Module algoritme


    ''' <summary>
    ''' Holds one 32-bit word. Every word here gets a six-element array (indices 0 to 5), but only
    ''' indices 1 to 4 are read or written. Index 1 is the low byte and index 4 the high byte, as
    ''' the carries in WordAdd and WordRotate and the hex output order show.
    ''' </summary>
    Public Structure UnsignedWord
        Public WordByte() As Byte
    End Structure

    ''' <summary>
    ''' Returns the digest of Prefix followed by strAttempt, uppercased first so letter case never
    ''' changes the result; for example, prefix "ab" with attempt "c" hashes the same as prefix "AB"
    ''' with attempt "C".
    ''' </summary>
    Public Function SecureHashAlgorithm(ByVal strAttempt As String, ByVal Prefix As String) As String
        strAttempt = UCase(Prefix & strAttempt)

        Dim RegisterA As UnsignedWord
        Dim RegisterB As UnsignedWord
        Dim RegisterC As UnsignedWord
        Dim RegisterD As UnsignedWord
        Dim RegisterE As UnsignedWord
        Dim RegisterH0 As UnsignedWord
        Dim RegisterH1 As UnsignedWord
        Dim RegisterH2 As UnsignedWord
        Dim RegisterH3 As UnsignedWord
        Dim RegisterH4 As UnsignedWord

        Dim A As Integer
        Dim LoopVariable As Long
        ' The length is taken after uppercasing and the prefix join, and it drives both the
        ' packing loop and the bit count stored in word 15.
        Dim StrLength As Long = Len(strAttempt)
        Dim CurrentIndex As Long
        Dim HashResult As String
        Dim OutputHash As String
        Dim Index1 As Integer

        Dim RegisterT As UnsignedWord
        Dim RegisterF As UnsignedWord
        Dim RegisterVT As UnsignedWord
        Dim RegisterF1 As UnsignedWord
        Dim RegisterF2 As UnsignedWord
        Dim RegisterF3 As UnsignedWord

        Dim RegisterTempD As UnsignedWord
        Dim RegisterTempC As UnsignedWord
        Dim RegisterTempB As UnsignedWord

        Dim RegisterKT As UnsignedWord

        Dim RegisterCK11 As UnsignedWord
        Dim RegisterCK21 As UnsignedWord
        Dim RegisterCK31 As UnsignedWord
        Dim RegisterCK41 As UnsignedWord

        ' Round constants, one for each case of the round Select, stored with the high byte in
        ' index 4 while indices 0 and 5 stay zero.
        RegisterCK11.WordByte = New Byte(5) {}
        RegisterCK11.WordByte(4) = 90
        RegisterCK11.WordByte(3) = 130
        RegisterCK11.WordByte(2) = 121
        RegisterCK11.WordByte(1) = 153

        RegisterCK21.WordByte = New Byte(5) {}
        RegisterCK21.WordByte(4) = 110
        RegisterCK21.WordByte(3) = 217
        RegisterCK21.WordByte(2) = 235
        RegisterCK21.WordByte(1) = 161

        RegisterCK31.WordByte = New Byte(5) {}
        RegisterCK31.WordByte(4) = 143
        RegisterCK31.WordByte(3) = 27
        RegisterCK31.WordByte(2) = 188
        RegisterCK31.WordByte(1) = 220

        RegisterCK41.WordByte = New Byte(5) {}
        RegisterCK41.WordByte(4) = 202
        RegisterCK41.WordByte(3) = 98
        RegisterCK41.WordByte(2) = 193
        RegisterCK41.WordByte(1) = 214

        ' These are the chaining values. The working registers start from them, and at the end
        ' they receive the registers' sums that form the output.
        RegisterH0.WordByte = New Byte(5) {}
        RegisterH0.WordByte(4) = 103
        RegisterH0.WordByte(3) = 69
        RegisterH0.WordByte(2) = 35
        RegisterH0.WordByte(1) = 1

        RegisterH1.WordByte = New Byte(5) {}
        RegisterH1.WordByte(4) = 239
        RegisterH1.WordByte(3) = 205
        RegisterH1.WordByte(2) = 171
        RegisterH1.WordByte(1) = 137

        RegisterH2.WordByte = New Byte(5) {}
        RegisterH2.WordByte(4) = 152
        RegisterH2.WordByte(3) = 186
        RegisterH2.WordByte(2) = 220
        RegisterH2.WordByte(1) = 254

        RegisterH3.WordByte = New Byte(5) {}
        RegisterH3.WordByte(4) = 16
        RegisterH3.WordByte(3) = 50
        RegisterH3.WordByte(2) = 84
        RegisterH3.WordByte(1) = 118

        RegisterH4.WordByte = New Byte(5) {}
        RegisterH4.WordByte(4) = 195
        RegisterH4.WordByte(3) = 210
        RegisterH4.WordByte(2) = 225
        RegisterH4.WordByte(1) = 240

        ' This is the 80-word message schedule. Each word gets its own array so that writes to one
        ' never show up in another.
        Dim RegisterM(79) As UnsignedWord

        For Index As Integer = 0 To 79
            RegisterM(Index).WordByte = New Byte(5) {}
        Next

        ' Clears bytes 1 to 4 of words 0 to 15, the block that the text, the end marker and the
        ' length are written into.
        For A = 0 To 15
            RegisterM(A).WordByte(1) = 0
            RegisterM(A).WordByte(2) = 0
            RegisterM(A).WordByte(3) = 0
            RegisterM(A).WordByte(4) = 0
        Next

        ' Packs four characters per word, with the first into the high byte. The outer loop runs
        ' to StrLength \ 4, so one more word than the full groups is always visited and always
        ' receives the marker.
        For CurrentIndex = 0 To StrLength \ 4
            For LoopVariable = 4 To 1 Step -1
                ' Tests whether the zero-based character position exists. Mid$ is one-based, hence
                ' the +1 in the next line.
                If StrLength > (CurrentIndex * 4 + (4 - LoopVariable)) Then
                    RegisterM(CurrentIndex).WordByte(LoopVariable) = Asc(Mid$(strAttempt, CurrentIndex * 4 + 4 - LoopVariable + 1, 1))
                Else
                    ' Marks the end of the text with &H80 and leaves the rest of the word zero.
                    ' For "AB", word 0 gets 65 in byte 4, 66 in byte 3 and &H80 in byte 2. For
                    ' "ABCD", word 0 is full and word 1 gets &H80 in byte 4.
                    RegisterM(CurrentIndex).WordByte(LoopVariable) = &H80
                    Exit For
                End If
            Next LoopVariable
        Next CurrentIndex

        ' Stores the length in bits in the low byte only, so "ABC" stores 24. The product must fit
        ' a Byte, which holds for a combined prefix and text length of at most 31 characters.
        RegisterM(15).WordByte(1) = StrLength * 8

        ' Expands the block: each new word is words i-3, i-8, i-14 and i-16 XORed together, then
        ' rotated left one bit. This depends on words 0 to 15 being complete first.
        For Index1 = 16 To 79
            RegisterTempD = WordXOR(RegisterM(Index1 - 3), RegisterM(Index1 - 8))
            RegisterTempC = WordXOR(RegisterTempD, RegisterM(Index1 - 14))
            RegisterTempB = WordXOR(RegisterTempC, RegisterM(Index1 - 16))
            RegisterM(Index1) = WordRotate(RegisterTempB, 1)
        Next Index1

        ' These assignments share the H arrays rather than copying them, so any in-place change to
        ' a working register's bytes also shows in the matching H value.
        RegisterA = RegisterH0
        RegisterB = RegisterH1
        RegisterC = RegisterH2
        RegisterD = RegisterH3
        RegisterE = RegisterH4

        ' Each round builds T as M(i) + E + A rotated left 5 + the round constant + a mixing
        ' function of B, C and D, all added modulo 2^32.
        For Index1 = 0 To 5
            RegisterT = RegisterM(Index1)
            RegisterT = WordAdd(RegisterT, RegisterE)
            RegisterVT = WordRotate(RegisterA, 5)
            RegisterT = WordAdd(RegisterT, RegisterVT)
            Select Case Index1
                ' Choice: for each bit, T takes C's bit where B is 1 and D's bit where B is 0.
                Case 0 To 19
                    RegisterT = WordAdd(RegisterT, RegisterCK11)
                    RegisterF1 = WordAnd(RegisterB, RegisterC)
                    RegisterF2 = WordNot(RegisterB)
                    RegisterF3 = WordAnd(RegisterF2, RegisterD)
                    RegisterF = WordOr(RegisterF1, RegisterF3)
                    RegisterT = WordAdd(RegisterT, RegisterF)
                ' Parity: XOR of B, C and D.
                Case 20 To 39
                    RegisterT = WordAdd(RegisterT, RegisterCK21)
                    RegisterF1 = WordXOR(RegisterB, RegisterC)
                    RegisterF2 = WordXOR(RegisterF1, RegisterD)
                    RegisterT = WordAdd(RegisterT, RegisterF2)
                ' Majority: a bit is set where at least two of B, C and D have it set.
                Case 40 To 59
                    RegisterT = WordAdd(RegisterT, RegisterCK31)
                    RegisterF1 = WordAnd(RegisterB, RegisterC)
                    RegisterF2 = WordAnd(RegisterB, RegisterD)
                    RegisterF3 = WordAnd(RegisterC, RegisterD)
                    RegisterF = WordOr(RegisterF1, RegisterF2)
                    RegisterKT = WordOr(RegisterF, RegisterF3)
                    RegisterT = WordAdd(RegisterT, RegisterKT)
                ' This is the same parity function as rounds 20 to 39, with a different constant.
                Case 60 To 79
                    RegisterT = WordAdd(RegisterT, RegisterCK41)
                    RegisterF1 = WordXOR(RegisterB, RegisterC)
                    RegisterF2 = WordXOR(RegisterF1, RegisterD)
                    RegisterT = WordAdd(RegisterT, RegisterF2)
            End Select
            ' The order matters, because each register must be read before it is overwritten. E
            ' takes D before D takes C, and B is rotated into C before B takes A. A rotation of 30
            ' left equals 2 right.
            RegisterE = RegisterD
            RegisterD = RegisterC
            RegisterC = WordRotate(RegisterB, 30)
            RegisterB = RegisterA
            RegisterA = RegisterT
        Next Index1

        ' Adds the final working registers into the chaining values. WordAdd drops the carry out
        ' of the top byte.
        RegisterH0 = WordAdd(RegisterH0, RegisterA)
        RegisterH1 = WordAdd(RegisterH1, RegisterB)
        RegisterH2 = WordAdd(RegisterH2, RegisterC)
        RegisterH3 = WordAdd(RegisterH3, RegisterD)
        RegisterH4 = WordAdd(RegisterH4, RegisterE)

        ' Hex does not pad, so a byte of 10 adds "A" while 171 adds "AB". The result therefore has
        ' 20 to 40 uppercase digits, high byte of H0 first.
        HashResult = Hex(RegisterH0.WordByte(4)) & Hex(RegisterH0.WordByte(3)) & Hex(RegisterH0.WordByte(2)) & Hex(RegisterH0.WordByte(1))
        HashResult = HashResult & Hex(RegisterH1.WordByte(4)) & Hex(RegisterH1.WordByte(3)) & Hex(RegisterH1.WordByte(2)) & Hex(RegisterH1.WordByte(1))
        HashResult = HashResult & Hex(RegisterH2.WordByte(4)) & Hex(RegisterH2.WordByte(3)) & Hex(RegisterH2.WordByte(2)) & Hex(RegisterH2.WordByte(1))
        HashResult = HashResult & Hex(RegisterH3.WordByte(4)) & Hex(RegisterH3.WordByte(3)) & Hex(RegisterH3.WordByte(2)) & Hex(RegisterH3.WordByte(1))
        HashResult = HashResult & Hex(RegisterH4.WordByte(4)) & Hex(RegisterH4.WordByte(3)) & Hex(RegisterH4.WordByte(2)) & Hex(RegisterH4.WordByte(1))
        OutputHash = HashResult

        SecureHashAlgorithm = OutputHash

    End Function

    ''' <summary>
    ''' Adds two words modulo 2^32 byte by byte, from the low byte upward. The nested Ifs cover
    ''' every combination of carries between bytes 1 to 4.
    ''' </summary>
    Public Function WordAdd(ByVal FirstWord As UnsignedWord, ByVal SecondWord As UnsignedWord) As UnsignedWord
        Dim WorkWord As UnsignedWord

        WorkWord.WordByte = New Byte(5) {}

        ' An overflowing Byte sum raises error 6 (overflow), which skips that assignment and
        ' leaves Err.Number set. The following Ifs use this as the carry flag and clear it before
        ' the next test.
        On Error Resume Next
        'VB ERROR TRAPPING:
        WorkWord.WordByte(1) = FirstWord.WordByte(1) + SecondWord.WordByte(1)
        If Err.Number = 6 Then
            Err.Clear()
            ' Recomputes the sum without overflow and subtracts 256. For example, 200 + 100 stores
            ' 44 and carries 1 into byte 2.
            WorkWord.WordByte(1) = CLng(FirstWord.WordByte(1)) + CLng(SecondWord.WordByte(1)) - 256
            ' Adds the carry-in. If the total reaches 256, either the Byte sum or its conversion
            ' back to Byte raises error 6 again.
            WorkWord.WordByte(2) = FirstWord.WordByte(2) + SecondWord.WordByte(2) + 1
            If Err.Number = 6 Then
                Err.Clear()
                ' Subtracting 255 equals adding the carry and removing 256. For example, 255 + 1
                ' with carry gives 257 - 256 = 1.
                WorkWord.WordByte(2) = CLng(FirstWord.WordByte(2)) + CLng(SecondWord.WordByte(2)) - 255
                WorkWord.WordByte(3) = FirstWord.WordByte(3) + SecondWord.WordByte(3) + 1
                If Err.Number = 6 Then
                    Err.Clear()
                    WorkWord.WordByte(3) = CLng(FirstWord.WordByte(3)) + CLng(SecondWord.WordByte(3)) - 255
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4) + 1
                    If Err.Number = 6 Then
                        Err.Clear()
                        ' The carry out of byte 4 is discarded, which makes the whole sum wrap at
                        ' 2^32.
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 255
                    End If
                Else
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4)
                    If Err.Number = 6 Then
                        Err.Clear()
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 256
                    End If
                End If
            Else
                WorkWord.WordByte(3) = FirstWord.WordByte(3) + SecondWord.WordByte(3)
                If Err.Number = 6 Then
                    Err.Clear()
                    WorkWord.WordByte(3) = CLng(FirstWord.WordByte(3)) + CLng(SecondWord.WordByte(3)) - 256
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4) + 1
                    If Err.Number = 6 Then
                        Err.Clear()
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 255
                    End If
                Else
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4)
                    If Err.Number = 6 Then
                        Err.Clear()
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 256
                    End If
                End If
            End If
        Else
            ' This branch runs when byte 1 produced no carry, so byte 2 is added without the +1.
            ' It then mirrors the carry handling above.
            WorkWord.WordByte(2) = FirstWord.WordByte(2) + SecondWord.WordByte(2)
            If Err.Number = 6 Then
                Err.Clear()
                WorkWord.WordByte(2) = CLng(FirstWord.WordByte(2)) + CLng(SecondWord.WordByte(2)) - 256
                WorkWord.WordByte(3) = FirstWord.WordByte(3) + SecondWord.WordByte(3) + 1
                If Err.Number = 6 Then
                    Err.Clear()
                    WorkWord.WordByte(3) = CLng(FirstWord.WordByte(3)) + CLng(SecondWord.WordByte(3)) - 255
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4) + 1
                    If Err.Number = 6 Then
                        Err.Clear()
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 255
                    End If
                Else
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4)
                    If Err.Number = 6 Then
                        Err.Clear()
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 256
                    End If
                End If
            Else
                WorkWord.WordByte(3) = FirstWord.WordByte(3) + SecondWord.WordByte(3)
                If Err.Number = 6 Then
                    Err.Clear()
                    WorkWord.WordByte(3) = CLng(FirstWord.WordByte(3)) + CLng(SecondWord.WordByte(3)) - 256
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4) + 1
                    If Err.Number = 6 Then
                        Err.Clear()
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 255
                    End If
                Else
                    WorkWord.WordByte(4) = FirstWord.WordByte(4) + SecondWord.WordByte(4)
                    If Err.Number = 6 Then
                        Err.Clear()
                        WorkWord.WordByte(4) = CLng(FirstWord.WordByte(4)) + CLng(SecondWord.WordByte(4)) - 256
                    End If
                End If
            End If
        End If

        WordAdd = WorkWord

        Exit Function

    End Function

    ''' <summary>
    ''' Bitwise OR of bytes 1 to 4 into a new array, so neither input is changed.
    ''' </summary>
    Public Function WordOr(ByVal FirstWord As UnsignedWord, ByVal SecondWord As UnsignedWord) As UnsignedWord
        Dim A As Integer
        Dim WorkWord As UnsignedWord

        WorkWord.WordByte = New Byte(5) {}

        For A = 1 To 4
            WorkWord.WordByte(A) = FirstWord.WordByte(A) Or _
             SecondWord.WordByte(A)
        Next A

        WordOr = WorkWord

    End Function

    ''' <summary>
    ''' Complements bytes 1 to 4 into a new array. Indices 0 and 5 stay zero rather than being
    ''' inverted.
    ''' </summary>
    Public Function WordNot(ByVal FirstWord As UnsignedWord) As UnsignedWord
        Dim A As Integer
        Dim WorkWord As UnsignedWord

        WorkWord.WordByte = New Byte(5) {}

        For A = 1 To 4
            WorkWord.WordByte(A) = (Not FirstWord.WordByte(A))
        Next A

        WordNot = WorkWord

    End Function

    ''' <summary>
    ''' Bitwise AND of bytes 1 to 4 into a new array.
    ''' </summary>
    Public Function WordAnd(ByVal FirstWord As UnsignedWord, ByVal SecondWord As UnsignedWord) As UnsignedWord
        Dim A As Integer
        Dim WorkWord As UnsignedWord

        WorkWord.WordByte = New Byte(5) {}

        For A = 1 To 4
            WorkWord.WordByte(A) = FirstWord.WordByte(A) And _
             SecondWord.WordByte(A)
        Next A

        WordAnd = WorkWord

    End Function

    ''' <summary>
    ''' Bitwise XOR of bytes 1 to 4 into a new array.
    ''' </summary>
    Public Function WordXOR(ByVal FirstWord As UnsignedWord, ByVal SecondWord As UnsignedWord) As UnsignedWord
        Dim A As Integer
        Dim WorkWord As UnsignedWord

        WorkWord.WordByte = New Byte(5) {}

        For A = 1 To 4
            WorkWord.WordByte(A) = FirstWord.WordByte(A) Xor _
             SecondWord.WordByte(A)
        Next A

        WordXOR = WorkWord

    End Function

    ''' <summary>
    ''' Rotates the word left by RotateCount bits, one bit per pass. For example, a word whose only
    ''' set bit is the top bit of byte 4 becomes a word whose only set bit is the low bit of byte 1.
    ''' </summary>
    Public Function WordRotate(ByVal PassedWorkWord As UnsignedWord, ByVal RotateCount As Integer) As UnsignedWord
        Dim A As Integer
        Dim B As Integer
        Dim C As Boolean
        Dim D As Boolean
        Dim E As Boolean
        Dim F As Boolean
        Dim WorkWordRotate As UnsignedWord

        ' Gives the return value its own array, which the loop at the end fills.
        WordRotate.WordByte = New Byte(5) {}

        ' This copies only the array reference, so the loop below rotates the caller's own bytes
        ' as well as producing the result.
        WorkWordRotate = PassedWorkWord

        For A = 1 To RotateCount
            C = False
            D = False
            E = False
            F = False
            ' Each byte's top bit is saved in a flag, then cleared before doubling so that the
            ' doubled value fits in a Byte. For example, 200 becomes 72 and then 144, with D set.
            If WorkWordRotate.WordByte(1) >= 128 Then
                WorkWordRotate.WordByte(1) = WorkWordRotate.WordByte(1) - 128
                D = True
            End If
            WorkWordRotate.WordByte(1) = WorkWordRotate.WordByte(1) * 2
            If WorkWordRotate.WordByte(2) >= 128 Then
                WorkWordRotate.WordByte(2) = WorkWordRotate.WordByte(2) - 128
                E = True
            End If
            WorkWordRotate.WordByte(2) = WorkWordRotate.WordByte(2) * 2
            If WorkWordRotate.WordByte(3) >= 128 Then
                WorkWordRotate.WordByte(3) = WorkWordRotate.WordByte(3) - 128
                F = True
            End If
            WorkWordRotate.WordByte(3) = WorkWordRotate.WordByte(3) * 2
            If WorkWordRotate.WordByte(4) >= 128 Then
                WorkWordRotate.WordByte(4) = WorkWordRotate.WordByte(4) - 128
                C = True
            End If
            WorkWordRotate.WordByte(4) = WorkWordRotate.WordByte(4) * 2
            ' The carries are added only after all four bytes are doubled, so a carried-in bit is
            ' not shifted again. Byte 4's top bit wraps around into byte 1.
            If D = True Then
                WorkWordRotate.WordByte(2) = WorkWordRotate.WordByte(2) + 1
            End If
            If E = True Then
                WorkWordRotate.WordByte(3) = WorkWordRotate.WordByte(3) + 1
            End If
            If F = True Then
                WorkWordRotate.WordByte(4) = WorkWordRotate.WordByte(4) + 1
            End If
            If C = True Then
                WorkWordRotate.WordByte(1) = WorkWordRotate.WordByte(1) + 1
            End If
        Next A

        ' Copies the rotated bytes into the fresh result array.
        For B = 1 To 4
            WordRotate.WordByte(B) = WorkWordRotate.WordByte(B)
        Next B

    End Function

End Module
