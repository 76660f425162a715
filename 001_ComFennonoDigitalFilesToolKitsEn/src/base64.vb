' Converts text to and from Base64 through UTF-8, and converts whole files to and from Base64.
' Each shared method works alone and keeps no state. A failure inside a Try comes back as a plain
' Exception, with a short prefix joined directly to the inner message. Base64ToFile decodes before
' its Try, so malformed Base64 there raises the decoding exception unwrapped.
Imports System.IO
Public Class base64


    ''' <summary>
    ''' base64解碼
    ''' </summary>
    ''' <param name="base64">待解碼的字串</param>
    ''' <returns>解碼後的字串</returns>
    ''' <remarks>解碼後的字串</remarks>
    Public Shared Function Base64ToString(ByVal base64 As String) As String
        Try

            Dim utf8 As New System.Text.UTF8Encoding()
            Dim decodedStringFromByte As System.Text.Decoder = utf8.GetDecoder()
            Dim codedBytes As Byte() = System.Convert.FromBase64String(base64)
            ' The decoder counts the characters first so the array gets exactly that size. For
            ' empty input the count is 0, chars(-1) makes an empty array, and the result is an
            ' empty string.
            Dim charCount As Integer = decodedStringFromByte.GetCharCount(codedBytes, 0, codedBytes.Length)

            Dim chars(charCount - 1) As [Char]
            decodedStringFromByte.GetChars(codedBytes, 0, codedBytes.Length, chars, 0)
            Dim result As String = New [String](chars)

            Return result
        Catch ex As Exception
            Throw New Exception("Error in base64Decode" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' base64編碼
    ''' </summary>
    ''' <param name="str">待編碼的字串</param>
    ''' <returns>base64編碼後的字串</returns>
    ''' <remarks>base64編碼後的字串</remarks>
    Public Shared Function StringToBase64(ByVal str As String) As String
        Try
            Dim encbuf As Byte() = New Byte(str.Length - 1) {}
            ' Each non-ASCII character takes two to four bytes, so "é" becomes the two bytes C3 A9
            ' and encodes as "w6k=".
            encbuf = System.Text.Encoding.UTF8.GetBytes(str)
            Dim result As String = System.Convert.ToBase64String(encbuf)
            Return result
        Catch ex As Exception
            Throw New Exception("Error in base64Encode" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 由Base64字串轉檔
    ''' </summary>
    ''' <param name="base64">base64字串</param>
    ''' <param name="fileName">轉存到檔案的路徑及檔案名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Base64ToFile(ByVal base64 As String, ByVal fileName As String) As Boolean
        Dim bits As [Byte]() = System.Convert.FromBase64String(base64)
        Try
            ' FileMode.Create replaces any existing file of that name rather than appending to it.
            Using ofile As New System.IO.FileStream(fileName, System.IO.FileMode.Create)
                Dim oWriter As New System.IO.BinaryWriter(ofile)
                oWriter.Write(bits)
                oWriter.Close()
                ofile.Close()
            End Using
            Return True
        Catch ex As Exception
            Throw New Exception("Error in base64Decode" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 檔案轉Base64字串
    ''' </summary>
    ''' <param name="fileName">檔案路徑及名稱</param>
    ''' <returns>Base64字串</returns>
    ''' <remarks></remarks>
    Public Shared Function FileToBase64(ByVal fileName As String) As String
        Try
            Using ifile As New FileStream(fileName, FileMode.Open, FileAccess.Read) ''取得檔案的路徑
                Dim iReader As New BinaryReader(ifile)
                ' The whole file is read into memory at once. CInt throws an overflow for files
                ' longer than Int32.MaxValue bytes, and the Catch below wraps that error.
                Dim bits() As [Byte] = iReader.ReadBytes(CInt(ifile.Length))
                ifile.Close()
                iReader.Close()
                ' This sizes the buffer for the Base64 text, which needs 4 characters per started
                ' group of 3 bytes. For 10 bytes, 4/3*10 = 13.33 rounds to 13, and 13 Mod 4 = 1
                ' pads it to 16 = 4*ceil(10/3). For 5 bytes, 6.67 rounds to 7 and pads to 8. A
                ' buffer shorter than the output would make ToBase64CharArray throw.
                Dim encodeLen As Long = CLng(4 / 3 * bits.Length)
                ''要用到字元的數量
                If encodeLen Mod 4 <> 0 Then
                    encodeLen += 4 - encodeLen Mod 4
                End If
                ' The upper bound encodeLen - 1 gives exactly encodeLen elements, and an empty
                ' file gives an empty array and an empty result.
                Dim charsCode As Char() = New [Char](CInt(encodeLen - 1)) {}
                '    'UTF8到BASE64
                System.Convert.ToBase64CharArray(bits, 0, bits.Length, charsCode, 0)
                Dim result As String = New [String](charsCode)
                Return result
            End Using
        Catch ex As Exception
            Throw New Exception("Error in base64Encode" & ex.Message)
        End Try
    End Function


End Class
