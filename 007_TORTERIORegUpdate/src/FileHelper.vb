Imports System.IO
Imports System.Text

''' <summary>
''' Detects a text file's encoding. GetEncoding first checks the leading bytes for a byte order
''' mark. If none matches, it reads the whole file with strict decoders for UTF-8, then ISO-8859-1,
''' then UTF-7, and takes the first one that decodes without an exception.
''' </summary>
Public Class FileHelper

    ''' <summary>
    ''' Determines a text file's encoding by analyzing its byte order mark (BOM) or by parsing it.
    ''' Returns Nothing when detection of the text file's encoding fails.
    ''' </summary>
    ''' <param name="filename">The text file to analyze.</param>
    ''' <returns>The detected encoding.</returns>
    Public Shared Function GetEncoding(ByVal filename As String) As Encoding
        Dim enc As Encoding
        'ByOM
        enc = GetEncodingByBOM(filename)
        If enc IsNot Nothing Then
            Return enc
        End If

        'EncodingByParsing
        enc = GetEncodingByParsing(filename, Encoding.UTF8)
        If enc IsNot Nothing Then
            Return enc
        End If

        ' Latin-1 assigns a character to every byte value, so its strict decoder accepts any byte
        ' content.
        enc = GetEncodingByParsing(filename, Encoding.GetEncoding("iso-8859-1"))
        If enc IsNot Nothing Then
            Return enc
        End If

        enc = GetEncodingByParsing(filename, Encoding.UTF7)
        If enc IsNot Nothing Then
            Return enc
        End If

        Return Nothing
    End Function

    Private Shared Function GetEncodingByBOM(ByVal filename As String) As Encoding
        ' Read the BOM
        Dim bom As Byte() = New Byte(3) {}
        Using file = New FileStream(filename, FileMode.Open, FileAccess.Read)
            file.Read(bom, 0, 4)
        End Using

        ' Analyze the BOM
        If bom(0) = &H2B AndAlso bom(1) = &H2F AndAlso bom(2) = &H76 Then Return Encoding.UTF7
        If bom(0) = &HEF AndAlso bom(1) = &HBB AndAlso bom(2) = &HBF Then Return Encoding.UTF8
        ' This UTF-32 check must come before the UTF-16 check, because FF FE is a prefix of it.
        If bom(0) = &HFF AndAlso bom(1) = &HFE AndAlso bom(2) = &H0 AndAlso bom(3) = &H0 Then Return Encoding.UTF32
        If bom(0) = &HFF AndAlso bom(1) = &HFE Then Return Encoding.Unicode
        If bom(0) = &HFE AndAlso bom(1) = &HFF Then Return Encoding.BigEndianUnicode
        If bom(0) = &H0 AndAlso bom(1) = &H0 AndAlso bom(2) = &HFE AndAlso bom(3) = &HFF Then Return New UTF32Encoding(True, True)
        Return Nothing
    End Function

    Private Shared Function GetEncodingByParsing(ByVal enc As Encoding) As Encoding
        Return Nothing
    End Function

    Private Shared Function GetEncodingByParsing(ByVal filename As String, ByVal testEncoding As Encoding) As Encoding
        ' The exception fallbacks make invalid bytes throw instead of being replaced. The catch
        ' then returns Nothing, and callers receive an encoding that throws on bad bytes.
        Dim enc2 As Encoding = System.Text.Encoding.GetEncoding(testEncoding.BodyName, New EncoderExceptionFallback(), New DecoderExceptionFallback())
        Try

            Using textReader = New StreamReader(filename, enc2, True)
                While Not textReader.EndOfStream
                    textReader.ReadLine()
                End While
                Return textReader.CurrentEncoding
            End Using
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
End Class
