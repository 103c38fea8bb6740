''' <summary>
''' Turns text into a hex string and back, using a seed built from a semicolon-separated value list,
''' and parses decoded text into a CodeInfo with an expiry check. GenerateCode and ReadCode fold
''' each list entry into one seed through CalVal, then call Code or Decode. Code chains characters
''' with three additive passes, then adds a seeded pseudo-random byte to each overlapping 8-bit
''' window and reverses its bits. Decode draws the same random sequence and undoes every step in
''' reverse order. The generator state lives in RandomInitValGlob, so RandomInit must run before
''' GenRandom.
''' </summary>
Friend Class CodeGen

#Region "Generator-Funktionen"

#Region "Init-Vars"
    Private RandomInitValGlob
    Private ArrByte() As Byte
#End Region

    Sub RandomInit(ByVal RandomInitVal)
        RandomInitValGlob = RandomInitVal
    End Sub

    ''' <summary>
    ''' Advances the state to CalVal(CalVal(state·3621)+1), reduces it below 10000 with ADRMOD, and
    ''' returns that state reduced by ModoluVal. From state 1: 3621, then 3622, and with ModoluVal
    ''' 255 the result is 3622 − 14·255 = 52.
    ''' </summary>
    Function GenRandom(ByVal ModoluVal As Integer)
        Dim RandomInitValGlobSave
        ' Addition + Modulo
        RandomInitValGlobSave = CalVal(RandomInitValGlob * 3621)
        RandomInitValGlobSave = CalVal(1 + RandomInitValGlobSave)
        RandomInitValGlob = ADRMOD(RandomInitValGlobSave, 10000)
        Return ADRMOD(RandomInitValGlob, ModoluVal)
    End Function

    ''' <summary>
    ''' Computes a remainder without Mod: it cuts the integer part off the fixed-point text of the
    ''' quotient at the decimal comma and multiplies the fraction back by basis, rounding with CInt.
    ''' For 3622 and 255: (14.2039… − 14)·255 = 52. A negative v keeps its sign, so −3622 gives −52.
    ''' </summary>
    Function ADRMOD(ByVal v As Double, ByRef basis As Integer) As Integer
        ' Addion + Modulo
        Dim v1 As Double = v / basis    'aufgrund des großen Datentyps kein MOD
        Dim v1str As String = Replace(Format(v1, "0.00000000000000000000000000000000000000000000000"), ".", ",")
        Return CInt((v1 - CInt(Left(v1str, InStr(v1str, ",") - 1))) * basis)
    End Function

    ''' <summary>
    ''' Chains left to right: from the second character on, each one is added to the previous output
    ''' character modulo 256, so one change alters everything after it. "AB" becomes "A" followed by
    ''' Chr(131).
    ''' </summary>
    Function VerBuxelLeft(ByVal VerStr As String) As String
        'Verschlüsselung durch Addition eines Buxel mit vorangegengen
        Dim TempStr As String
        Dim Counter As Integer
        Dim Temp As Short
        TempStr = Left(VerStr, 1)
        For Counter = 2 To Len(VerStr)
            Temp = Asc(Mid(VerStr, Counter, 1)) + Asc(Right(TempStr, 1))
            If Temp >= 256 Then Temp = Temp - 256
            TempStr = TempStr & Chr(Temp)
        Next Counter
        Return TempStr
    End Function

    ''' <summary>
    ''' Same chaining from the right: each character is added to the output character after it,
    ''' modulo 256, and the last character stays unchanged.
    ''' </summary>
    Function VerBuxelRight(ByVal VerStr As String) As String
        'Verschlüsselung durch Addition eines Buxel mit nachfolgendem
        Dim TempStr As String
        Dim Counter As Integer
        Dim Temp As Short
        TempStr = Right(VerStr, 1)
        For Counter = Len(VerStr) To 2 Step -1
            Temp = Asc(Mid(VerStr, Counter - 1, 1)) + Asc(Left(TempStr, 1))
            Do
                If Temp >= 256 Then Temp = Temp - 256 Else Exit Do
            Loop
            TempStr = Chr(Temp) & TempStr
        Next Counter
        Return TempStr
    End Function

    ''' <summary>
    ''' Inverse of VerBuxelLeft: each character minus its predecessor in the input, plus 256 when
    ''' negative. Chr(131) after "A" gives 131 − 65 = 66, "B".
    ''' </summary>
    Function EntBuxelLeft(ByVal EntStr As String) As String
        'Entschlüsselung durch Subtraktion eines Buxel vom vorangegeangenen
        Dim TempStr As String
        Dim Counter As Integer
        Dim Temp As Short
        TempStr = Left(EntStr, 1)
        For Counter = 2 To Len(EntStr)
            Temp = Asc(Mid(EntStr, Counter, 1)) - Asc(Mid(EntStr, Counter - 1, 1))
            If Temp < 0 Then Temp = Temp + 256
            TempStr = TempStr & Chr(Temp)
        Next Counter
        Return TempStr
    End Function

    ''' <summary>
    ''' Inverse of VerBuxelRight: each character minus the input character after it, wrapped into
    ''' 0–255.
    ''' </summary>
    Function EntBuxelRight(ByVal EntStr As String) As String
        'Entschlüsselung durch Subtraktion eines Buxels vom nachfolgenden
        Dim TempStr As String
        Dim Counter As Integer
        Dim Temp As Short
        TempStr = Right(EntStr, 1)
        For Counter = Len(EntStr) To 2 Step -1
            Temp = Asc(Mid(EntStr, Counter - 1, 1)) - Asc(Mid(EntStr, Counter, 1))
            If Temp < 0 Then Temp = Temp + 256
            TempStr = Chr(Temp) & TempStr
        Next Counter
        Return TempStr
    End Function

    '*Bitweises Lefthift eines Bytes
    Function LSH(ByVal SByte_Renamed As Byte, ByVal ShiftCount As Short, Optional ByRef RapAroundEnable As Boolean = True)
        Dim TempByteStrartFlag As Boolean
        Dim TempByteEmdFlag As Boolean
        Dim Counter As Short
        ' Shifts one bit per pass, left for positive and right for negative ShiftCount. With
        ' RapAroundEnable the bit pushed out re-enters at the other end. LSH(&H81, 1) gives &H03
        ' with wrap and &H02 without, because the top bit is cleared before doubling to keep the
        ' Byte below 256.
        For Counter = 1 To Math.Abs(ShiftCount)
            If (SByte_Renamed And &H80) = &H80 Then
                If ShiftCount > 0 Then SByte_Renamed = SByte_Renamed And &H7F
                TempByteStrartFlag = True
            End If
            If (SByte_Renamed And &H1) = &H1 Then TempByteEmdFlag = True
            If ShiftCount < 0 Then 'rechts
                SByte_Renamed = Fix(SByte_Renamed / 2)
                If TempByteEmdFlag And RapAroundEnable Then
                    SByte_Renamed = SByte_Renamed Or &H80
                    TempByteEmdFlag = False
                End If
            Else 'links
                SByte_Renamed = SByte_Renamed * 2
                If TempByteStrartFlag And RapAroundEnable Then
                    SByte_Renamed = SByte_Renamed Or &H1
                    TempByteStrartFlag = False
                End If
            End If
        Next Counter
        Return SByte_Renamed
    End Function

    '*Bitweises Reversen eines Bytes
    Function BitReverse(ByVal SByte_Renamed As Byte)
        Dim Counter As Short
        Dim RetByte As Byte = 0
        ' Bit 7−Counter of the input becomes bit Counter of the result, so &H01 gives &H80 and
        ' &HC0 gives &H03. The pass with Counter 8 tests a zero mask and ORs in zero.
        For Counter = 0 To 8
            If (LSH(&H80, -Counter, False) And SByte_Renamed) = LSH(&H80, -Counter, False) Then
                RetByte = RetByte Or LSH(&H80, -(7 - Counter), False)
            End If
        Next Counter
        Return RetByte
    End Function

    ''' <summary>
    ''' Writes Ins's first character into the string read as a bit stream. Bit n lies in character
    ''' n\8+1 at position n Mod 8, counted from the low bit. The low n Mod 8 bits of that character
    ''' and the high bits of the next one are kept. For n 3 and Ins &amp;HFF over two zero
    ''' characters, the result is &amp;HF8, &amp;H07.
    ''' </summary>
    Function SetBitBytePos(ByVal Bytes As String, ByVal Ins As String, ByVal n As Short) As String
        Dim BuxelSh As Byte
        Dim BuxelVor As Byte
        Dim BuxelNach As Byte
        Dim LastByte As Short

        Dim TmpBytes As String
        TmpBytes = Mid(Bytes, 1, Fix(n / 8))
        Dim TmpBytesRest As String
        TmpBytesRest = Mid(Bytes, Fix(n / 8) + 3, Len(Bytes))
        LastByte = n - Fix(n / 8) * 8

        'Füllung vorangegangener Buchstabe
        BuxelVor = Asc(Ins)

        BuxelVor = LSH(BuxelVor, LastByte, False)

        BuxelSh = &HFF
        ' This mask holds the low bits that stay. For LastByte 0 it is 0, so Ins replaces the
        ' character whole and nothing carries into the next one.
        BuxelSh = LSH(BuxelSh, -(8 - LastByte), False)

        BuxelSh = Asc(Mid(Bytes, Fix(n / 8) + 1, 1)) And BuxelSh
        BuxelSh = BuxelSh Or BuxelVor
        TmpBytes = TmpBytes & Chr(BuxelSh)

        'Füllung folgender Buchstabe
        BuxelNach = Asc(Ins)
        BuxelNach = LSH(BuxelNach, -(8 - LastByte), False)

        ' Past the end, the next character counts as empty and is appended. Code keeps n below
        ' 8·(length−1), so there the length never changes.
        If Fix(n / 8) + 2 <= Len(Bytes) Then
            BuxelVor = &HFF
            BuxelVor = LSH(BuxelVor, LastByte, False)
            BuxelVor = Asc(Mid(Bytes, Fix(n / 8) + 2, 1)) And BuxelVor
        Else
            BuxelVor = 0
        End If
        TmpBytes = TmpBytes & Chr(BuxelVor Or BuxelNach)

        Return TmpBytes & TmpBytesRest
    End Function

    ''' <summary>
    ''' Reads the 8-bit window at bit n in SetBitBytePos's bit order. It takes the character at
    ''' n\8+1 shifted right by n Mod 8, ORed with the next character shifted left by the rest, with
    ''' a missing next character counting as zero. Over &amp;HF8, &amp;H07 with n 3 it returns
    ''' &amp;HFF.
    ''' </summary>
    Function GetBitBytePos(ByVal Bytes As String, ByVal n As Short) As String
        Dim BuxelVor As Byte
        Dim BuxelNach As Byte
        Dim LastByte As Short
        Dim ZielByte As Byte
        Dim TmpBytes As String
        TmpBytes = Mid(Bytes, 1, Fix(n / 8))
        Dim TmpBytesRest As String
        TmpBytesRest = Mid(Bytes, Fix(n / 8) + 3, Len(Bytes))
        LastByte = n - Fix(n / 8) * 8

        ' bit-tausch
        BuxelVor = Asc(Mid(Bytes, Fix(n / 8) + 1, 1))
        If Fix(n / 8) + 2 <= Len(Bytes) Then BuxelNach = Asc(Mid(Bytes, Fix(n / 8) + 2, 1))
        BuxelVor = LSH(BuxelVor, -LastByte, False)
        BuxelNach = LSH(BuxelNach, 8 - LastByte, False)
        ZielByte = BuxelVor Or BuxelNach

        Return Chr(ZielByte)
    End Function

    Public Function Code(ByVal codestr As String, ByVal InitValRndGen As Object) As String
        codestr = VerBuxelLeft(codestr)
        codestr = VerBuxelRight(codestr)
        codestr = VerBuxelLeft(codestr)

        ' BitLenPass is 16·(length−1): a 5-character text gives 64 random values, and the swap
        ' loop visits offsets 0 to 31.
        Dim BitLenPass As Integer, Counter As Integer
        '*Länge des zu verschlüsselnden Passworts
        BitLenPass = Len(codestr) * 16 - 16
        '*Array zur Verscklüsselung resev.
        Dim VerBit(BitLenPass - 1) As Integer

        '*Init des Zufallsgenerator
        RandomInit(InitValRndGen)
        '*Erzegung des Zufallwertes, der zur verschlüsselung luasreicht
        For Counter = BitLenPass - 1 To 0 Step -1
            ' The array is filled from its top index down, so low indices get the last values
            ' drawn. Decode must draw the same count in the same order to match.
            VerBit(Counter) = GenRandom(&HFF)
        Next Counter

        '*Bittauschung
        For Counter = 0 To CInt(BitLenPass / 2 - 1)
            ' At each bit offset the window is read, the random byte is added and cut to 0–255,
            ' and the bits are reversed and written back. Windows overlap by seven bits, so each
            ' step works on the previous step's output.
            codestr = SetBitBytePos(codestr, Chr(BitReverse(&HFF And (VerBit(Counter) + Asc(GetBitBytePos(codestr, Counter))))), Counter)
        Next Counter

        Dim HexStr As String = ""
        For Counter = 1 To Len(codestr)
            ' Each character becomes a space plus two upper-case hex digits, so byte 10 gives "
            ' 0A".
            HexStr = HexStr & " " & Right("00" & Hex(Asc(Mid(codestr, Counter, 1))), 2)
        Next Counter
        Return HexStr
    End Function

    Function Decode(ByVal codestr As String, ByVal InitValRndGen As Object)

        Dim VerStr As String = "", Counter As Integer
        codestr = Replace(codestr, " ", "")
        Dim VerBit() As Integer
        Dim BitLenPass As Integer


        For Counter = 1 To Len(codestr) Step 2
            VerStr = VerStr & Chr(Val("&H" & Mid(codestr, Counter, 2)))
        Next Counter


        BitLenPass = Len(VerStr) * 16 - 16
        ReDim VerBit(BitLenPass - 1)
        RandomInit(InitValRndGen)
        For Counter = BitLenPass - 1 To 0 Step -1
            VerBit(Counter) = GenRandom(&HFF)
        Next Counter

        ' Highest offset first: once all later steps are undone, the window at an offset is
        ' exactly what Code wrote there. Reversing its bits and subtracting the random byte
        ' restores the earlier value.
        For Counter = CInt(BitLenPass / 2 - 1) To 0 Step -1
            VerStr = SetBitBytePos(VerStr, Chr(&HFF And (BitReverse(Asc(GetBitBytePos(VerStr, Counter))) - VerBit(Counter))), Counter)
        Next Counter

        VerStr = EntBuxelLeft(VerStr)
        VerStr = EntBuxelRight(VerStr)
        VerStr = EntBuxelLeft(VerStr)

        Return VerStr
    End Function

#End Region

    ''' <summary>
    ''' Multiplies the character codes from the end, taking Mod 17647 after each product; the empty
    ''' string gives 1. For "AB": 66, then 65·66 = 4290.
    ''' </summary>
    Function StringToNumber(ByVal str_Renamed As String) As Integer
        If Len(str_Renamed) = 0 Then
            Return 1
        Else
            Return Asc(Left(str_Renamed, 1)) * StringToNumber(Mid(str_Renamed, 2)) Mod 17647
        End If
    End Function

    ''' <summary>
    ''' Builds the seed from valstr. Each semicolon-separated entry that converts to Decimal counts
    ''' as a number, and any other entry counts as StringToNumber of its text, so an empty entry
    ''' counts as 1. The running product is folded by CalVal after each factor: "12;AB" gives
    ''' 12·4290 = 51480.
    ''' </summary>
    Function GenerateCode(ByVal codestr As String, ByVal valstr As String) As String
        Dim tmp

        Dim tmpval
        tmp = Split(valstr, ";")
        Dim SchutzValue As Object = 1
        Dim i As Short
        For i = LBound(tmp) To UBound(tmp)
            On Error Resume Next
            tmpval = CDec(tmp(i))
            If Err.Number Then
                tmp(i) = StringToNumber((tmp(i)))
            Else
                tmp(i) = tmpval
            End If
            On Error GoTo 0
            SchutzValue *= tmp(i)
            SchutzValue = CDec(SchutzValue)
            SchutzValue = CalVal(SchutzValue)
        Next i
        codestr = Replace(codestr, ";", "")
        Return Trim(Code(codestr, SchutzValue))
    End Function

    '''<summary>
    ''' Liest den Wert 'codestr' aus
    ''' </summary>
    <DebuggerNonUserCode()> <DebuggerStepThrough()>
    Public Function ReadCode(ByVal codestr As String, ByVal valstr As String) As CodeInfo
        Dim tmp

        Dim tmpval
        ' Derives the seed the same way as GenerateCode, so the same valstr must be given or
        ' Decode restores different characters.
        tmp = Split(valstr, ";")
        Dim SchutzValue As Object = 1
        Dim i As Short
        For i = LBound(tmp) To UBound(tmp)
            On Error Resume Next
            If Not Decimal.TryParse(tmp(i), tmpval) Then
                tmpval = StringToNumber(tmp(i))
            End If
            tmp(i) = tmpval
            On Error GoTo 0
            SchutzValue *= tmp(i)
            SchutzValue = CDec(SchutzValue)
            SchutzValue = CalVal(SchutzValue)
        Next i
        codestr = Trim(Decode(codestr, SchutzValue))

        Return New CodeInfo(codestr, "", "")

    End Function

    ''' <summary>
    ''' True only when Schutz has exactly two characters that match, ignoring case, the first and
    ''' last character of name; "Sample" and "se" pass.
    ''' </summary>
    Private Function check_Schutz(ByVal name As String, ByVal Schutz As String) As Boolean
        Dim tmp As Boolean
        tmp = False
        If Len(Schutz) = 2 Then
            If UCase(Left(name, 1)) = UCase(Left(Schutz, 1)) Then
                If UCase(Right(name, 1)) = UCase(Right(Schutz, 1)) Then tmp = True
            End If
        End If

        Return tmp
    End Function

    ''' <summary>
    ''' Works in Decimal. The first loop subtracts 2147483648·10^k, for k from 15 down to 1, while
    ''' the value is that large, then subtracts 2^32 while the value is at least 2^31. The second
    ''' loop raises negatives the same way. 3000000000 becomes −1294967296.
    ''' </summary>
    Function CalVal(ByVal IVal)
        'Umsterzung des Überlaufes neg.<->pop.
        IVal = CDec(IVal)
        Dim Counter As Short
        Dim Factor
        For Counter = 15 To 0 Step -1
            Factor = CDec(&H80000000L)
            Factor = CDec(Factor * 10 ^ Counter)
            Do While IVal >= Factor
                If Counter = 0 Then
                    IVal = CDec(IVal - Factor * 2)
                Else
                    IVal = CDec(IVal - Factor)
                End If
            Loop
        Next Counter
        IVal = CDec(IVal)
        For Counter = 15 To 0 Step -1
            Factor = CDec(&H80000000L)
            Factor = CDec(Factor * 10 ^ Counter)
            Do While IVal <= -Factor
                If Counter = 0 Then
                    IVal = CDec(IVal + Factor * 2)
                Else
                    IVal = CDec(IVal + Factor)
                End If
            Loop
        Next Counter

        Return IVal

    End Function

    Private Structure codedata
        Public AppNr As String
        Public AcadSN As String
        Public DongleNr As String
        Public ADate As String
        Public FName As String
        Public Schutz As String
    End Structure

End Class

Public Class CodeInfo

    Public EndDat As String
    Public Comment As String
    Public LicenseNR As String
    Public AppNr As String
    Public Version As String
    Public Customername As String
    Public AnwenderName As String
    Public RetryActivation As Boolean
    Public isTestCode As Boolean

    ''' <summary>
    ''' Splits from the right: the last 8 characters are EndDat, the 4 before them Version, and the
    ''' rest AppNr. Codes of 1 to 11 characters make Left or Mid throw. An empty code sets EndDat to
    ''' "0", so CodeOK is False.
    ''' </summary>
    Public Sub New(ByVal codestr As String, ByVal tLicenseNR As String, ByVal tComment As String)
        If codestr = "" Then
            EndDat = 0
            Exit Sub
        End If
        ' Format Volllizenz-Nummer / EndDat
        ' 1000000001-1
        EndDat = Right(codestr, 8)
        Version = Mid(codestr, Len(codestr) - 8 - 4 + 1, 4)
        AppNr = Left(codestr, Len(codestr) - 8 - 4)
        LicenseNR = tLicenseNR
        Comment = tComment
    End Sub

    Public Sub New()
        EndDat = "19000101"
    End Sub

    ''' <summary>
    ''' True only when EndDat, read as a number, is later than today as yyyyMMdd. An expiry on today
    ''' counts as expired, and non-numeric text reads as 0.
    ''' </summary>
    ReadOnly Property CodeOK As Boolean
        Get
            Return Val(Me.EndDat) > Val(Now.ToString("yyyyMMdd"))
        End Get
    End Property

End Class
