' Stand-in for SQL Server: one client connection speaking TDS 7.4 without encryption.
''' <summary>
''' Answers PRELOGIN (encryption not supported), LOGIN7, SQL batches and RPC calls of sp_executesql.
''' </summary>
Public Class TdsSession
    Private pClient As TcpClient
    Private pStream As NetworkStream
    Private pDbPath As String
    Private pRunner As SqlRunner
    Private pOut As MemoryStream
    Private pW As BinaryWriter
    Private Shared ReadOnly pCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly pBase As New Date(1900, 1, 1)

    Public Sub New(ByVal Client As TcpClient, ByVal DbPath As String)
        pClient = Client
        pDbPath = DbPath
    End Sub

    Public Sub Run()
        Try
            pStream = pClient.GetStream()
            pRunner = New SqlRunner(pDbPath)
            Do
                Dim tType As Byte, tStatus As Byte
                Dim tData As Byte() = ReadMessage(tType, tStatus)
                If tData Is Nothing Then Exit Do
                ' Status 0x08: a pooled connection is reused and must be reset.
                If (tStatus And &H8) <> 0 Then pRunner.ResetConnection()
                pOut = New MemoryStream
                pW = New BinaryWriter(pOut, Encoding.Unicode)
                Select Case tType
                    Case &H12 : WritePrelogin()
                    Case &H10 : WriteLogin(tData)
                    Case &H1 : RunBatch(tData)
                    Case &H3 : RunRpc(tData)
                    Case &H6 : WriteDone(&HFD, &H20, 0)
                    Case Else
                        ' SQL Server also serves other request types, such as the transaction
                        ' manager requests (0x0E) that SqlClient sends for BeginTransaction. Here
                        ' each of them gets an error and a DONE with the error flag.
                        WriteError("Request type " & tType & " is not supported by the stand-in.")
                        WriteDone(&HFD, &H2, 0)
                End Select
                SendMessage()
            Loop
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd("Connection ended", "TdsSession.Run", ex, TORTERIOMessaging.MsgTypes.Err)
        Finally
            If pRunner IsNot Nothing Then
                pRunner.ResetConnection()
                pRunner.Close()
            End If
            pClient.Close()
        End Try
    End Sub

#Region "Packets"

    ''' <summary>
    ''' Reads packets up to the one marked end of message; Nothing when the client has gone.
    ''' </summary>
    Private Function ReadMessage(ByRef MsgType As Byte, ByRef Status As Byte) As Byte()
        Dim RetVal As New MemoryStream
        Dim tHeader(7) As Byte
        Dim tFirst As Boolean = True
        Do
            If Not ReadExact(tHeader, 8) Then Return Nothing
            If tFirst Then
                MsgType = tHeader(0)
                Status = tHeader(1)
                tFirst = False
            End If
            Dim tLength As Integer = tHeader(2) * 256 + tHeader(3) - 8
            Dim tBody(tLength - 1) As Byte
            If Not ReadExact(tBody, tLength) Then Return Nothing
            RetVal.Write(tBody, 0, tLength)
        Loop While (tHeader(1) And &H1) = 0
        Return RetVal.ToArray()
    End Function

    Private Function ReadExact(ByVal Buffer As Byte(), ByVal Count As Integer) As Boolean
        Dim tDone As Integer = 0
        While tDone < Count
            Dim tRead As Integer = pStream.Read(Buffer, tDone, Count - tDone)
            If tRead <= 0 Then Return False
            tDone += tRead
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends the collected tokens as packets of type 0x04 of at most 4096 bytes.
    ''' </summary>
    Private Sub SendMessage()
        Dim tData As Byte() = pOut.ToArray()
        Dim tPos As Integer = 0
        Dim tID As Byte = 1
        Do
            ' Packets are always cut at 4096 bytes. SQL Server instead uses the packet size the
            ' client asked for in LOGIN7 and confirms it with an ENVCHANGE, which this stub never
            ' sends.
            Dim tLen As Integer = Math.Min(4088, tData.Length - tPos)
            Dim tLast As Boolean = tPos + tLen >= tData.Length
            Dim tPacket(tLen + 7) As Byte
            tPacket(0) = &H4
            tPacket(1) = If(tLast, CByte(1), CByte(0))
            tPacket(2) = CByte((tLen + 8) \ 256)
            tPacket(3) = CByte((tLen + 8) Mod 256)
            tPacket(6) = tID
            Array.Copy(tData, tPos, tPacket, 8, tLen)
            pStream.Write(tPacket, 0, tPacket.Length)
            tPos += tLen
            tID = CByte((tID + 1) Mod 256)
            If tLast Then Exit Do
        Loop
    End Sub

#End Region

#Region "Login"

    Private Sub WritePrelogin()
        ' Options VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS; 26 bytes of headers.
        Dim tOptions As Byte()() = {New Byte() {11, 0, &HC, &H38, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim tOffset As Integer = tOptions.Length * 5 + 1
        For i As Integer = 0 To tOptions.Length - 1
            pW.Write(CByte(i))
            pW.Write(CByte(tOffset \ 256)) : pW.Write(CByte(tOffset Mod 256))
            pW.Write(CByte(0)) : pW.Write(CByte(tOptions(i).Length))
            tOffset += tOptions(i).Length
        Next
        pW.Write(CByte(&HFF))
        For Each tOption As Byte() In tOptions
            pW.Write(tOption)
        Next
    End Sub

    ''' <summary>
    ''' Any user and password are accepted; the database named in the login is only echoed.
    ''' </summary>
    Private Sub WriteLogin(ByVal Data As Byte())
        Dim tDbOffset As Integer = BitConverter.ToUInt16(Data, 68)
        Dim tDbLength As Integer = BitConverter.ToUInt16(Data, 70)
        Dim tDatabase As String = If(tDbLength > 0, Encoding.Unicode.GetString(Data, tDbOffset, tDbLength * 2), "master")
        WriteEnvChange(1, BVarChar(tDatabase), BVarChar("master"))
        Dim tCollation As New List(Of Byte) From {5}
        tCollation.AddRange(pCollation)
        WriteEnvChange(7, tCollation.ToArray(), New Byte() {0})
        Dim tName As Byte() = BVarChar("Microsoft SQL Server")
        pW.Write(CByte(&HAD))
        pW.Write(CUShort(1 + 4 + tName.Length + 4))
        pW.Write(CByte(1))
        pW.Write(New Byte() {&H74, 0, 0, &H4})
        pW.Write(tName)
        ' The server version in LOGINACK is fixed, unlike SQL Server, which reports its own build.
        pW.Write(New Byte() {11, 0, &HC, &H38})
        WriteDone(&HFD, 0, 0)
    End Sub

    Private Sub WriteEnvChange(ByVal EnvType As Byte, ByVal NewValue As Byte(), ByVal OldValue As Byte())
        pW.Write(CByte(&HE3))
        pW.Write(CUShort(1 + NewValue.Length + OldValue.Length))
        pW.Write(EnvType)
        pW.Write(NewValue)
        pW.Write(OldValue)
    End Sub

    Private Shared Function BVarChar(ByVal Text As String) As Byte()
        Dim tBytes As Byte() = Encoding.Unicode.GetBytes(Text)
        Dim RetVal(tBytes.Length) As Byte
        RetVal(0) = CByte(Text.Length)
        Array.Copy(tBytes, 0, RetVal, 1, tBytes.Length)
        Return RetVal
    End Function

#End Region

#Region "Requests"

    ''' <summary>
    ''' A SQL batch: ALL_HEADERS, then the text in UTF-16.
    ''' </summary>
    Private Sub RunBatch(ByVal Data As Byte())
        Dim tSkip As Integer = BitConverter.ToInt32(Data, 0)
        Dim tSql As String = Encoding.Unicode.GetString(Data, tSkip, Data.Length - tSkip)
        Try
            Dim tResults As List(Of ResultSet) = pRunner.Execute(tSql, Nothing)
            For i As Integer = 0 To tResults.Count - 1
                WriteResult(tResults(i), &HFD, If(i < tResults.Count - 1, &H1, 0))
            Next
        Catch ex As Exception
            WriteError(ex.Message)
            WriteDone(&HFD, &H2, 0)
        End Try
    End Sub

    ''' <summary>
    ''' An RPC: sp_executesql (procedure id 10 or its name) with @stmt, @params and the values.
    ''' </summary>
    Private Sub RunRpc(ByVal Data As Byte())
        Dim tR As New BinaryReader(New MemoryStream(Data), Encoding.Unicode)
        tR.BaseStream.Position = BitConverter.ToInt32(Data, 0)
        Dim tNameLen As Integer = tR.ReadUInt16()
        Dim tProc As String
        If tNameLen = &HFFFF Then
            tProc = If(tR.ReadUInt16() = 10, "sp_executesql", "procid")
        Else
            tProc = Encoding.Unicode.GetString(tR.ReadBytes(tNameLen * 2))
        End If
        tR.ReadUInt16()
        Dim tValues As New List(Of Object)
        Dim tParams As New Dictionary(Of String, Object)
        Try
            While tR.BaseStream.Position < Data.Length
                Dim tName As String = Encoding.Unicode.GetString(tR.ReadBytes(tR.ReadByte() * 2))
                ' The parameter's status flags are read and dropped, so output parameters are
                ' never returned. SQL Server sends their values back in RETURNVALUE tokens.
                tR.ReadByte()
                Dim tValue As Object = ReadValue(tR)
                tValues.Add(tValue)
                If tValues.Count > 2 Then tParams(tName) = tValue
            End While
            ' Only sp_executesql runs. Any other procedure name, or a procedure id other than 10,
            ' gets this error, whereas SQL Server would run that procedure.
            If Not tProc.ToLower.EndsWith("sp_executesql") Then Throw New ApplicationException("Could not find stored procedure '" & tProc & "'.")
            Dim tResults As List(Of ResultSet) = pRunner.Execute(CStr(tValues(0)), tParams)
            For Each tResult As ResultSet In tResults
                WriteResult(tResult, &HFF, &H1)
            Next
            pW.Write(CByte(&H79)) : pW.Write(0)
            WriteDone(&HFE, 0, 0)
        Catch ex As Exception
            WriteError(ex.Message)
            WriteDone(&HFF, &H3, 0)
            pW.Write(CByte(&H79)) : pW.Write(1)
            WriteDone(&HFE, &H2, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Reads TYPE_INFO and the value of one RPC parameter.
    ''' </summary>
    Private Shared Function ReadValue(ByVal R As BinaryReader) As Object
        Dim RetVal As Object = DBNull.Value
        Dim tType As Byte = R.ReadByte()
        Select Case tType
            Case &H30 : RetVal = CInt(R.ReadByte())
            Case &H32 : RetVal = R.ReadByte() <> 0
            Case &H34 : RetVal = CInt(R.ReadInt16())
            Case &H38 : RetVal = R.ReadInt32()
            Case &H7F : RetVal = R.ReadInt64()
            Case &H3E : RetVal = R.ReadDouble()
            Case &H3B : RetVal = CDbl(R.ReadSingle())
            Case &H3D : RetVal = ToDate(R.ReadInt32(), R.ReadUInt32())
            Case &H1F
            Case &H26, &H68, &H6D, &H6F, &H24
                R.ReadByte()
                Dim tLen As Integer = R.ReadByte()
                If tLen > 0 Then
                    Dim tB As Byte() = R.ReadBytes(tLen)
                    Select Case tType
                        Case &H26 : RetVal = If(tLen = 8, BitConverter.ToInt64(tB, 0), If(tLen = 4, CLng(BitConverter.ToInt32(tB, 0)), If(tLen = 2, CLng(BitConverter.ToInt16(tB, 0)), CLng(tB(0)))))
                        Case &H68 : RetVal = tB(0) <> 0
                        Case &H6D : RetVal = If(tLen = 8, BitConverter.ToDouble(tB, 0), CDbl(BitConverter.ToSingle(tB, 0)))
                        Case &H6F : RetVal = If(tLen = 8, ToDate(BitConverter.ToInt32(tB, 0), BitConverter.ToUInt32(tB, 4)), pBase.AddDays(BitConverter.ToUInt16(tB, 0)).AddMinutes(BitConverter.ToUInt16(tB, 2)))
                        Case Else : RetVal = New Guid(tB).ToString
                    End Select
                End If
            Case &H6A, &H6C
                R.ReadByte() : R.ReadByte()
                Dim tScale As Byte = R.ReadByte()
                Dim tLen As Integer = R.ReadByte()
                If tLen > 0 Then
                    Dim tSign As Byte = R.ReadByte()
                    Dim tB(15) As Byte
                    R.ReadBytes(tLen - 1).CopyTo(tB, 0)
                    RetVal = New Decimal(BitConverter.ToInt32(tB, 0), BitConverter.ToInt32(tB, 4), BitConverter.ToInt32(tB, 8), tSign = 0, tScale)
                End If
            Case &H28, &H2A
                Dim tScale As Integer = If(tType = &H2A, R.ReadByte(), 0)
                Dim tLen As Integer = R.ReadByte()
                If tLen > 0 Then
                    Dim tB(7) As Byte
                    R.ReadBytes(tLen - 3).CopyTo(tB, 0)
                    Dim tD(3) As Byte
                    R.ReadBytes(3).CopyTo(tD, 0)
                    RetVal = New Date(1, 1, 1).AddDays(BitConverter.ToInt32(tD, 0)).AddTicks(BitConverter.ToInt64(tB, 0) * CLng(10 ^ (7 - tScale)))
                End If
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD
                Dim tMax As Integer = R.ReadUInt16()
                Dim tText As Boolean = tType <> &HA5 AndAlso tType <> &HAD
                If tText Then R.ReadBytes(5)
                Dim tB As Byte()
                If tMax = &HFFFF Then
                    tB = ReadPlp(R)
                Else
                    Dim tLen As Integer = R.ReadUInt16()
                    tB = If(tLen = &HFFFF, Nothing, R.ReadBytes(tLen))
                End If
                If tB IsNot Nothing Then RetVal = If(Not tText, CObj(tB), If(tType = &HE7 OrElse tType = &HEF, Encoding.Unicode.GetString(tB), Encoding.GetEncoding(28591).GetString(tB)))
            Case &H63, &H23
                R.ReadInt32() : R.ReadBytes(5)
                Dim tLen As Integer = R.ReadInt32()
                If tLen >= 0 Then
                    Dim tB As Byte() = R.ReadBytes(tLen)
                    RetVal = If(tType = &H63, Encoding.Unicode.GetString(tB), Encoding.GetEncoding(28591).GetString(tB))
                End If
            Case Else
                Throw New ApplicationException("Parameter type " & tType & " is not supported by the stand-in.")
        End Select
        Return RetVal
    End Function

    Private Shared Function ReadPlp(ByVal R As BinaryReader) As Byte()
        If R.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim RetVal As New MemoryStream
        Do
            Dim tChunk As Integer = R.ReadInt32()
            If tChunk = 0 Then Exit Do
            RetVal.Write(R.ReadBytes(tChunk), 0, tChunk)
        Loop
        Return RetVal.ToArray()
    End Function

    ''' <summary>
    ''' SQL Server datetime: days since 1900-01-01 and 1/300 seconds since midnight.
    ''' </summary>
    Private Shared Function ToDate(ByVal Days As Integer, ByVal Ticks As UInteger) As Date
        Return pBase.AddDays(Days).AddMilliseconds(Math.Round(Ticks * 10.0 / 3.0))
    End Function

#End Region

#Region "Responses"

    ''' <summary>
    ''' COLMETADATA and ROW tokens for a query, then DONE (0xFD) or DONEINPROC (0xFF) with the count.
    ''' </summary>
    Private Sub WriteResult(ByVal Result As ResultSet, ByVal DoneToken As Byte, ByVal Status As Integer)
        If Result.IsQuery Then
            pW.Write(CByte(&H81))
            pW.Write(CUShort(Result.Names.Count))
            For i As Integer = 0 To Result.Names.Count - 1
                pW.Write(0) : pW.Write(CUShort(1))
                Select Case Result.Types(i)
                    Case "I4" : pW.Write(New Byte() {&H26, 4})
                    Case "I8" : pW.Write(New Byte() {&H26, 8})
                    Case "BIT" : pW.Write(New Byte() {&H68, 1})
                    ' Decimal, numeric and money columns go out as float, so clients read Double
                    ' where SQL Server would send an exact decimal or money value.
                    Case "F8" : pW.Write(New Byte() {&H6D, 8})
                    ' Every date or time column goes out as datetime, including date and datetime2
                    ' columns that SQL Server sends in their own types with their own range and
                    ' precision.
                    Case "DT" : pW.Write(New Byte() {&H6F, 8})
                    Case Else
                        ' Every other column is sent as nvarchar(max) with one fixed collation,
                        ' whatever length, type or collation it was declared with.
                        pW.Write(CByte(&HE7)) : pW.Write(CUShort(&HFFFF)) : pW.Write(pCollation)
                End Select
                Dim tName As String = Result.Names(i)
                pW.Write(BVarChar(If(tName.Length > 128, tName.Substring(0, 128), tName)))
            Next
            For Each tRow As Object() In Result.Rows
                pW.Write(CByte(&HD1))
                For i As Integer = 0 To tRow.Length - 1
                    WriteValue(Result.Types(i), tRow(i))
                Next
            Next
        End If
        WriteDone(DoneToken, Status Or If(Result.Count >= 0, &H10, 0), Math.Max(Result.Count, 0), If(Result.IsQuery, &HC1, &HC3))
    End Sub

    Private Sub WriteValue(ByVal TypeCode As String, ByVal Value As Object)
        Dim tNull As Boolean = Value Is DBNull.Value
        Select Case TypeCode
            Case "I4" : If tNull Then pW.Write(CByte(0)) Else pW.Write(CByte(4)) : pW.Write(CInt(Value))
            Case "I8" : If tNull Then pW.Write(CByte(0)) Else pW.Write(CByte(8)) : pW.Write(CLng(Value))
            Case "BIT" : If tNull Then pW.Write(CByte(0)) Else pW.Write(CByte(1)) : pW.Write(CBool(Value))
            Case "F8" : If tNull Then pW.Write(CByte(0)) Else pW.Write(CByte(8)) : pW.Write(CDbl(Value))
            Case "DT"
                If tNull Then
                    pW.Write(CByte(0))
                Else
                    Dim tDate As Date = CDate(Value)
                    Dim tTicks As Long = CLng(Math.Round(tDate.TimeOfDay.TotalMilliseconds * 0.3))
                    Dim tDays As Integer = CInt((tDate.Date - pBase).TotalDays)
                    If tTicks >= 25920000 Then tTicks = 0 : tDays += 1
                    pW.Write(CByte(8)) : pW.Write(tDays) : pW.Write(CUInt(tTicks))
                End If
            Case Else
                If tNull Then
                    pW.Write(&HFFFFFFFFFFFFFFFFUL)
                Else
                    Dim tB As Byte() = Encoding.Unicode.GetBytes(CStr(Value))
                    pW.Write(CULng(tB.Length))
                    If tB.Length > 0 Then pW.Write(tB.Length) : pW.Write(tB)
                    pW.Write(0)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' CurCmd 0xC1 (SELECT) for queries, else 0xC3, since clients count rows only for the latter.
    ''' </summary>
    Private Sub WriteDone(ByVal Token As Byte, ByVal Status As Integer, ByVal Count As Long, Optional ByVal CurCmd As Integer = &HC3)
        pW.Write(Token)
        pW.Write(CUShort(Status))
        pW.Write(CUShort(CurCmd))
        pW.Write(Count)
    End Sub

    ''' <summary>
    ''' ERROR token of class 16, so the client raises a SqlException.
    ''' </summary>
    Private Sub WriteError(ByVal Message As String)
        Dim tMsg As Byte() = Encoding.Unicode.GetBytes(Message)
        Dim tServer As Byte() = BVarChar("SqlServerStandIn")
        pW.Write(CByte(&HAA))
        pW.Write(CUShort(4 + 1 + 1 + 2 + tMsg.Length + tServer.Length + 1 + 4))
        ' Each error carries number 50000, state 1 and class 16, where SQL Server gives the
        ' specific error number, such as the one for a key violation. Code that checks
        ' SqlException.Number therefore sees only 50000.
        pW.Write(50000) : pW.Write(CByte(1)) : pW.Write(CByte(16))
        pW.Write(CUShort(Message.Length)) : pW.Write(tMsg)
        pW.Write(tServer) : pW.Write(CByte(0)) : pW.Write(1)
    End Sub

#End Region

End Class
