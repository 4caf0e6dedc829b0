Imports System.Buffer
Imports System.BitConverter
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography


''' <summary>
''' Groups the license-key file routines. EncryptFile writes one plain text line, two 4-byte
''' BitConverter lengths, the IV, the key and then the Rijndael ciphertext. DecryptFile_Vsn2_LK
''' reads text lines up to a marker line, then that same binary layout, and hands the ciphertext to
''' DecryptString.
''' </summary>
Module mdlEncryptDecrypt


    ''' <summary>
    ''' Decrypts the whole byte array as text and returns its non-empty lines. On any failure it
    ''' shows a message box and returns an empty array instead of throwing, so callers detect
    ''' failure by the array length.
    ''' </summary>
    Public Function DecryptString(ByRef byteEncrypt As Byte(), ByVal KEY As Byte(), ByVal IV As Byte(), ByVal transform As ICryptoTransform) As String()
        ' decrypts string to produce an array of strings- One for each record
        Dim strLocalErr As String = ""
        Dim errex As Exception
        Dim arrayStringLines() As String = {}


        ' The decryptor is built from KEY and IV with a 256-bit key and block size in CBC mode,
        ' the same settings EncryptFile uses.
        Dim Decryptor As ICryptoTransform = (New RijndaelManaged() With {.KeySize = 256, .BlockSize = 256, .Mode = CipherMode.CBC}).CreateDecryptor(KEY, IV)
        Try
            Dim myRijndael = New RijndaelManaged()

            Dim ms As MemoryStream = New MemoryStream(byteEncrypt)
            Dim cs As CryptoStream = New CryptoStream(ms, Decryptor, CryptoStreamMode.Read)
            Dim sr As StreamReader = New StreamReader(cs)
            ' Splitting on both LF and CR with RemoveEmptyEntries turns each CRLF pair into one
            ' break instead of leaving an empty entry between them; blank plaintext lines are
            ' dropped too. The reader decodes with its default encoding, UTF-8.
            arrayStringLines = sr.ReadToEnd().Split(New Char() {vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)

            sr.Close()
            ms.Close()
            cs.Close()
            DecryptString = arrayStringLines

        Catch errex
            GoTo ErrorHandler

        End Try

        Exit Function

' Reached only from the Catch. strLocalErr is never set in this function, so the message normally
' comes from Err.Description, which the Catch fills with the exception's message.
ErrorHandler:
        If strLocalErr <> "" Then
            MsgBox("Error in procedure : DecryptString" & vbCrLf & strLocalErr, MsgBoxStyle.Exclamation, "DecryptString")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : DecryptString" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "DecryptString")
        ElseIf errex.Message() <> "" Then
            MsgBox("Error in procedure : DecryptString" & vbCrLf & "This routine got an error. The message returned is:" & vbCrLf & errex.Message, MsgBoxStyle.Exclamation, "DecryptString")
        Else
            MsgBox("Error in procedure : DecryptString" & vbCrLf, MsgBoxStyle.Exclamation, "DecryptString")
        End If
        DecryptString = arrayStringLines

    End Function

    Public Function DecryptFile_Vsn2_LK(ByVal inFile As String, ByVal strDecrFolder As String, ByRef strObfuscatedLKrecs() As String) As String()
        ' Decrypts a "Version 2" License Key file
        ' Decrypted records space separated on multiple lines of string array are returned also
        ' The array of strXML_Obfuscated records in the License Key file to which this file decrypts
        ' are returned in the calll
        Dim strLocalErr As String = ""
        Dim errex As Exception
        Dim arrayStringLines() As String = {}
        ' Lines are compared to this marker exactly, including the four leading spaces; the first
        ' matching line ends the text section.
        Dim strEndMarker As String = "    ================= END OF LK RECORDS ================="


        Try
            ' The StreamReader reads the text lines from this stream; afterwards the code seeks
            ' the same stream directly to the binary header.
            Using strmLK_File = New System.IO.FileStream(inFile, System.IO.FileMode.Open)
                Dim strmRd As StreamReader
                strmRd = New StreamReader(strmLK_File)

                Dim strBuffer As String
                Dim intSkip As Integer = 0
                Dim ndxlines As Integer = 0
                Dim maxlines As Integer = strObfuscatedLKrecs.Length()
                While strmRd.Peek() > -1 ' Loop to get the lines of encrypted data (obfuscated XML records'
                    strBuffer = strmRd.ReadLine()
                    If strBuffer = strEndMarker Then   ' if this line is the record separator then write out buffer
                        ' The marker line and its line ending are counted too, so intSkip points
                        ' just past the marker.
                        intSkip += strBuffer.Length() + 2 ' Add back the characters discarded by "readline" function
                        Exit While
                    End If
                    ' When the array is full it grows by 11 slots, since ReDim sets the new upper
                    ' bound to the old length plus 10.
                    If ndxlines >= maxlines Then
                        ReDim Preserve strObfuscatedLKrecs(strObfuscatedLKrecs.Length + 10)
                        maxlines = strObfuscatedLKrecs.Length()
                    End If
                    ' Add back the characters for <CR><LF>
                    strObfuscatedLKrecs(ndxlines) = strBuffer & vbCrLf
                    ndxlines += 1
                    ' intSkip tracks the byte offset of the binary part. ReadLine drops the line
                    ' ending, so 2 bytes are added back per line, assuming CRLF endings and one
                    ' byte per character; a 40-character line adds 42. The reader's own position
                    ' cannot be used because StreamReader reads ahead in blocks.
                    intSkip += strBuffer.Length() + 2
                End While
                ' Sets the upper bound to the record count: with 3 records the array has length 4
                ' and index 3 is Nothing.
                ReDim Preserve strObfuscatedLKrecs(ndxlines)

                ' Peek is -1 both when no marker was found and when nothing follows the marker,
                ' and either case is rejected.
                If strmRd.Peek() <= -1 Then ' insure that we found a record / lines separator
                    Throw New ApplicationException("License Key file did not contain a ""separator"" record." & vbCrLf _
                    & "You must use a Version 2 License Key file")
                End If


                Dim myRijndael = New RijndaelManaged()
                Dim Lencty2 As Long ' (ulong) length of encrypted part of file
                ' fix settings for variables

                myRijndael.KeySize = 256
                myRijndael.BlockSize = 256
                myRijndael.Mode = CipherMode.CBC

                ' After the text section come the IV length in bytes 0–3 and the key length in
                ' bytes 4–7, then the IV, then the key, all offset by intSkip.
                Dim byteKEYlength As Byte() = New Byte(3) {} ' 4 bytes for Length of KEY
                Dim byteIVlength As Byte() = New Byte(3) {} '4 bytes for Length of IV array

                ' get the size of IV and Decryption Key at beginning of file
                strmLK_File.Seek(0 + intSkip, SeekOrigin.Begin)
                strmLK_File.Read(byteIVlength, 0, 3)
                ' Lencty0 is the IV length and Lencty1 the key length; ToInt32 uses the platform
                ' byte order, as GetBytes does when writing.
                Dim Lencty0 As Integer = BitConverter.ToInt32(byteIVlength, 0)

                strmLK_File.Seek(4 + intSkip, SeekOrigin.Begin)
                strmLK_File.Read(byteKEYlength, 0, 3)
                Dim Lencty1 As Integer = BitConverter.ToInt32(byteKEYlength, 0)

                ' Length of unencrypted part of file
                Dim lenUnEncPart As Integer = Lencty1 + Lencty0 + 8 + intSkip
                ' With 256-bit settings both lengths are 32, so the encrypted part starts 8 + 32 +
                ' 32 = 72 bytes after intSkip and runs to the end of the file.
                Lencty2 = CInt(strmLK_File.Length) - lenUnEncPart

                Dim byteEncrypt0 As Byte() = New Byte(Lencty1 - 1) {}
                Dim byteEncrypt2 As Byte() = New Byte(Lencty0 - 1) {}

                ' get the IV
                strmLK_File.Seek(8 + intSkip, SeekOrigin.Begin)
                ' byteEncrypt2 receives the IV, stored just after the two lengths.
                strmLK_File.Read(byteEncrypt2, 0, Lencty0)

                ' get the Key from front of file
                strmLK_File.Seek(8 + Lencty0 + intSkip, SeekOrigin.Begin)
                ' byteEncrypt1 receives the key, stored right after the IV.
                Dim byteEncrypt1 As Byte() = New Byte(Lencty1 - 1) {}
                strmLK_File.Read(byteEncrypt1, 0, Lencty1)
                Dim Decryptor0 As ICryptoTransform
                ' The key and IV read from the file build this decryptor, and the same two arrays
                ' are passed on to DecryptString.
                Decryptor0 = myRijndael.CreateDecryptor(byteEncrypt1, byteEncrypt2)
                Dim lenDecrFile As Integer = strmLK_File.Length - lenUnEncPart
                Dim byteEncrypt5 As Byte() = New Byte(strmLK_File.Length - lenUnEncPart - 1) {}
                strmLK_File.Seek(lenUnEncPart, SeekOrigin.Begin)
                ' Reads everything from lenUnEncPart to the end of the file as one ciphertext
                ' buffer.
                strmLK_File.Read(byteEncrypt5, 0, (strmLK_File.Length - lenUnEncPart))
                ' DecryptString reports its own failures and returns an empty array. The check
                ' below then throws, so a bad file shows two message boxes.
                arrayStringLines = DecryptString(byteEncrypt5, byteEncrypt1, byteEncrypt2, Decryptor0)
                If arrayStringLines.Length() < 1 Then
                    Throw New ApplicationException("""DecryptFile_Vsn2_LK"" error. Decrypted string is NULL ")
                End If

                strmLK_File.Close()
            End Using
        Catch errex
            GoTo ErrorHandler
        End Try

        ' After an error the handler also returns arrayStringLines, which is empty unless
        ' DecryptString had already returned lines.
        DecryptFile_Vsn2_LK = arrayStringLines
        Exit Function

' Each message names inFile. strLocalErr is never set here, so the Err.Description branch, filled
' by the Catch, normally supplies the text.
ErrorHandler:
        If strLocalErr <> "" Then
            MsgBox("Error in procedure : DecryptFile_Vsn2_LK" & vbCrLf & strLocalErr & vbCrLf & vbCrLf & "File Used:" & inFile, MsgBoxStyle.Exclamation, "DecryptFile_Vsn2_LK")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : DecryptFile_Vsn2_LK" & vbCrLf & Err.Description & vbCrLf & vbCrLf & "File Used:" & inFile, MsgBoxStyle.Exclamation, "DecryptFile_Vsn2_LK")
        ElseIf errex.Message() <> "" Then
            MsgBox("Error in procedure : DecryptFile_Vsn2_LK" & vbCrLf & "This routine got an error. The message returned is:" & vbCrLf & errex.Message & vbCrLf & vbCrLf & "File Used:" & inFile, MsgBoxStyle.Exclamation, "DecryptFile_Vsn2_LK")
        Else
            MsgBox("Error in procedure : DecryptFile_Vsn2_LK" & vbCrLf, MsgBoxStyle.Exclamation, "DecryptFile_Vsn2_LK")
        End If
        DecryptFile_Vsn2_LK = arrayStringLines

        Exit Function

    End Function

    ''' <summary>
    ''' Encrypts inFile with the random key and IV RijndaelManaged generates, writing to
    ''' strEncrptPath. The key and IV are stored in the output header. Errors are shown in a message
    ''' box, not thrown.
    ''' </summary>
    Public Sub EncryptFile(ByVal inFile As String, ByVal strEncrptPath As String)
        Dim strLocalErr As String = ""
        Try

            Dim strCustomerName As String = ""
            Dim strExpireDate As String = ""
            ' VerifyLicenseKeyFile returns True only from its error handler, so True means it
            ' failed, for example because the customer name or expire-date tag is missing.
            ' strExpireDate comes back holding that whole first line, not just the date.
            If VerifyLicenseKeyFile(inFile, strCustomerName, strExpireDate) Then
                Throw New ApplicationException(" ""VerifyLicenseKeyFile"" returned an error.")
            End If

            Dim myRijndael = New RijndaelManaged()
            myRijndael.KeySize = 256
            myRijndael.BlockSize = 256
            myRijndael.Mode = CipherMode.CBC


            ' With KeySize and BlockSize both 256, Key and IV are each 32 bytes, so each length is
            ' written as a 4-byte integer holding 32.
            Dim keyLen As Integer = myRijndael.Key.Length
            Dim KeyLenByte As Byte() = New Byte(3) {}
            KeyLenByte = BitConverter.GetBytes(keyLen)

            Dim ivLen As Integer = myRijndael.IV.Length
            Dim ivLenByte As Byte() = New Byte(3) {}
            ivLenByte = BitConverter.GetBytes(ivLen)

            Dim strFileP As String = IO.Path.GetFullPath(inFile)

            Dim strEncrFile As String = IO.Path.GetFileNameWithoutExtension(inFile) & "_" & strCustomerName & ".enc"

            ' The name joins the input name without extension, an underscore and the customer
            ' name: "keys.txt" with customer "CustomerA" gives "keys_CustomerA.enc". strEncrptPath
            ' is concatenated directly, so it needs a trailing separator.
            Using strmEncryptFile = New System.IO.FileStream((CStr(strEncrptPath) & strEncrFile), System.IO.FileMode.Create)
                Dim strmWr2 As StreamWriter
                strmWr2 = New StreamWriter(strmEncryptFile)
                ' The input's first line is written back as plain text plus a line break. Flush
                ' pushes it to the file before the raw header bytes, keeping them in order.
                strmWr2.WriteLine(strExpireDate)
                strmWr2.Flush()
                strmEncryptFile.Write(ivLenByte, 0, 4)
                strmEncryptFile.Write(KeyLenByte, 0, 4)
                strmEncryptFile.Write(myRijndael.IV, 0, ivLen)
                strmEncryptFile.Write(myRijndael.Key, 0, keyLen)

                Dim transform As ICryptoTransform = myRijndael.CreateEncryptor

                Using encryptStream = New CryptoStream(strmEncryptFile, transform, CryptoStreamMode.Write)

                    Dim intRetByte As Integer = 0
                    Dim totalBytes As Integer = 0
                    ' j is the block size in bytes, 256 / 8 = 32, used as the read chunk size.
                    Dim j As Integer = myRijndael.BlockSize / 8
                    Dim RijndaelByte As Byte() = New Byte(j - 1) {}
                    Dim totalPass As Integer = 0

                    Using strmReRadEntered = New System.IO.FileStream(inFile, System.IO.FileMode.Open)
                        Do
                            ' The final Read returns 0, which writes nothing and ends the loop, so
                            ' every byte of inFile passes through the encryptor.
                            intRetByte = strmReRadEntered.Read(RijndaelByte, 0, j)
                            totalBytes += intRetByte
                            encryptStream.Write(RijndaelByte, 0, intRetByte)
                            totalPass += j
                        Loop While intRetByte <> 0
                        ' FlushFinalBlock pads and writes the last CBC block; without it the tail
                        ' of the plaintext would be missing from the file.
                        encryptStream.FlushFinalBlock()

                        strmReRadEntered.Close()

                    End Using ' using instream 

                    encryptStream.Close()

                End Using  ' Using encryptStream 
                strmEncryptFile.Close()
            End Using ' Using strmEncryptFile
        Catch ex As Exception
            strLocalErr = ex.Message
            GoTo ErrorHandler
        End Try

        Exit Sub

ErrorHandler:
        If strLocalErr <> "" Then
            MsgBox("Error in procedure : EncryptFile" & vbCrLf & strLocalErr, MsgBoxStyle.Exclamation, "EncryptFile")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : EncryptFile" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "EncryptFile")
        Else
            MsgBox("Error in procedure : EncryptFile" & vbCrLf, MsgBoxStyle.Exclamation, "EncryptFile")
        End If

    End Sub

    ''' <summary>
    ''' Reads the first line of InFileTitle and returns it in strInbuff; the text before its first
    ''' colon, trimmed, goes to CustomerName. Returns False on success and True from the error
    ''' handler after a message box. A missing colon, empty name or missing "ExpireDate:" tag counts
    ''' as an error.
    ''' </summary>
    Public Function VerifyLicenseKeyFile(ByVal InFileTitle As String, ByRef CustomerName As String, ByRef strInbuff As String) As Boolean
        Dim strLocalErr As String = ""
        Dim strCustomerInfo As String = ""
        Dim strOutFileName As String = ""
        Dim strProductFileName As String = ""
        Dim strExpireDate As String
        Dim errex As Exception
        Dim i As Short
        Try

            'Open the User Name and Expire Date file
            Dim localFileStrm As FileStream = New FileStream(InFileTitle, FileMode.Open, FileAccess.Read)

            ' Open a stream read from the file
            Dim localStrmRd As StreamReader = New StreamReader(localFileStrm)

            ' Read the first line of data; Get CustomerName
            strInbuff = localStrmRd.ReadLine() ' get first line of text 

            ' get customer name from file
            i = InStr(strInbuff, ":")
            ' An empty file makes ReadLine return Nothing, for which InStr gives 0, so it fails
            ' here.
            If i < 1 Then
                Throw New ApplicationException("missing "":"" in first record")
            End If
            CustomerName = Trim(Left(strInbuff, i - 1))
            If Len(CustomerName) = 0 Then
                Throw New ApplicationException("missing Customer Name before "":"" in first record")
            End If

            ' Remove ".txt" from InFileTitle
            If InStr(strProductFileName, ".txt") >= 1 Then
                strProductFileName = Left(strProductFileName, InStr(strProductFileName, ".txt") - 1)
            End If

            strOutFileName = strProductFileName & "_" & CustomerName
            ' get Expire Date from "License Key Description" file
            i = InStr(strInbuff.ToUpper, "ExpireDate:".ToUpper)
            If i < 1 Then
                Throw New ApplicationException("missing :""ExpireDate:"" in first record")
            End If

            ' j is the 1-based position of the tag's last character. For "CustomerA: ExpireDate:
            ' X", i = 12 and j = 12 + 11 - 1 = 22. The line has 24 characters, so Right keeps the
            ' last 2, " X", trimmed to "X".
            Dim j As Integer = i + Len("ExpireDate:") - 1

            strExpireDate = Trim(Right(strInbuff, Len(strInbuff) - j))
            If IsDate(strExpireDate) Then
                Dim TSH As Date = CDate(strExpireDate & " 23:59:59 PM")
                Dim i4 As Integer = CInt(TSH.ToOADate() - CDbl(Now.ToOADate()) + 1)


                If TSH > #1/1/2001# Then
                    strCustomerInfo = CustomerName & "   " & TSH.ToString("D") & ""
                Else
                    strCustomerInfo = CustomerName
                End If

                ' Get rid of slashes in Expire Date
                i = InStr(strExpireDate, "/")
                ' Replaces one slash per pass with an underscore until InStr finds none.
                Do While i > 0
                    strExpireDate = Left(strExpireDate, i - 1) & "_" & Right(strExpireDate, (Len(strExpireDate) - i))
                    i = InStr(strExpireDate, "/")
                Loop

                strOutFileName = strOutFileName & "_" & strExpireDate & ".txt"
            Else
                strCustomerInfo = CustomerName
                strOutFileName = strOutFileName & ".txt"
            End If

            ' The tag "Vsn16CallList" is matched case-insensitively anywhere in the first line.
            If InStr(strInbuff.ToUpper, "Vsn16CallList".ToUpper) > 0 Then
                strCustomerInfo &= " , Vsn16CallList"
            End If

            localStrmRd.Close()
            localFileStrm.Close()

        Catch errex
            GoTo ErrorHandler
        End Try

Exit1:
        Exit Function

ErrorHandler:
        If strLocalErr <> "" Then
            MsgBox("Error in procedure : VerifyLicenseKeyFile" & vbCrLf & strLocalErr, MsgBoxStyle.Exclamation, "VerifyLicenseKeyFile")
        ElseIf Err.Description <> "" Then
            MsgBox("Error in procedure : VerifyLicenseKeyFile" & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "VerifyLicenseKeyFile")
        ElseIf errex.Message <> "" Then
            MsgBox("Error in procedure : VerifyLicenseKeyFile" & vbCrLf & "This routine got an error. The message returned is:" & vbCrLf & errex.Message, MsgBoxStyle.Exclamation, "VerifyLicenseKeyFile")
        Else
            MsgBox("Error in procedure : VerifyLicenseKeyFile" & vbCrLf, MsgBoxStyle.Exclamation, "VerifyLicenseKeyFile")
        End If
        ' True signals failure to the caller; GoTo Exit1 then leaves with that value instead of
        ' the default False.
        VerifyLicenseKeyFile = True
        GoTo Exit1

    End Function
End Module
