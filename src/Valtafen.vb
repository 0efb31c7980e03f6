Option Explicit On

Imports System.Net
Imports System.Xml
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports System.Security
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Office.Core
Imports Microsoft.VisualBasic

Module Valtafen
    ' The key used here.
    Public Const Key As String = "ENCRYPTION_KEY_PLACEHOLDER"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Encryting algorithm.
    ' This algorithm makes encrypting based in last char crypted.
    ' By example, when we are encryting the second char, the first
    ' char crypted is involved in it encryption.
    ' This algorithm also handles the size variants. If the key
    ' text and the crypted text have diferents size, increases it
    ' to the biggest size.
    Public Function Encrypt(ByVal Text As String, ByVal Key As String) As String
        Dim Crypted As String, SizeText As Integer, SizeKey As Integer
        Dim SizeMax As Integer, Char1 As Integer, Char2 As Integer
        Dim Counter As Integer, LastChar As Integer
        ' Returns an empty string when either Text or Key is empty; otherwise the result is two
        ' hex digits per position plus a two-digit length trailer.
        Crypted = ""
        LastChar = 0
        If Text <> "" And Key <> "" Then
            SizeText = Len(Text)
            SizeKey = Len(Key)
            ' The shorter of Text and Key is repeated up to the longer length, but SizeKey keeps
            ' the original key length, which feeds the per-character offset below.
            If SizeText <> SizeKey Then
                If SizeText > SizeKey Then
                    SizeMax = SizeText
                    Key = ValidateText(Key, SizeMax)
                Else
                    SizeMax = SizeKey
                    Text = ValidateText(Text, SizeMax)
                End If
            Else
                SizeMax = SizeText
            End If
            ' Example with Text "AB" and Key "K": the key becomes "KK" and the offset is 2; the
            ' first char gives 65+75+2=142, so "8E"; the second gives 66+75+2=143, plus LastChar
            ' 142 is 285, minus 255 is 30, so "1E"; the trailer 2*2=4 adds "04", giving "8E1E04".
            For Counter = 1 To SizeMax
                Char1 = Asc(Mid(Text, Counter, 1))
                Char2 = Asc(Mid(Key, Counter, 1))
                Char1 = Char1 + Char2 + (SizeKey * 2)
                If Char1 > 255 Then
                    Char1 = Char1 - 255
                End If
                ' Adding the previous output byte chains the positions, so one changed character
                ' alters every later pair; Decrypt undoes this step first.
                Char1 = Char1 + LastChar
                If Char1 > 255 Then
                    Char1 = Char1 - 255
                End If
                LastChar = Char1
                ' Padding to two digits keeps each position a fixed-width pair, which Decrypt
                ' relies on when stepping through the string by two.
                If Len(Hex(Char1)) < 2 Then
                    Crypted = Crypted & "0" & Hex(Char1)
                Else
                    Crypted = Crypted & Hex(Char1)
                End If
            Next
            ' The trailer stores twice the original text length, so Decrypt can cut the padding
            ' repetitions back off.
            If Len(Hex(SizeText * 2)) < 2 Then
                Crypted = Crypted & "0" & Hex(SizeText * 2)
            Else
                Crypted = Crypted & Hex(SizeText * 2)
            End If
        End If
        Return Crypted
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Decrypting function.
    ' This function handles the incorrect key testing, verifying
    ' the size, the text repetition and the correct chars.
    Public Function Decrypt(ByVal Text As String, ByVal Key As String) As String
        Dim Crypted As String, SizeText As Integer, SizeKey As Integer
        Dim SizeMax As Integer, SizeRight As Integer, Char1 As Integer
        Dim Char2 As Integer, Counter As Integer, Counter2 As Integer
        Dim LastChar As Integer, Repeat As String, Repeated As String
        Dim Different As Boolean
        ' Every failure, whether an explicit Err.Number assignment below or a runtime error caught
        ' by On Error, ends at the Hell label and yields eight random characters instead of an
        ' error.
        Crypted = ""
        On Error GoTo Hell
        If Text <> "" And Key <> "" Then
            SizeText = Len(Text)
            SizeKey = Len(Key)
            If SizeText <> SizeKey Then
                If SizeText > SizeKey Then
                    SizeMax = SizeText
                    Key = ValidateText(Key, SizeMax)
                Else
                    SizeMax = SizeKey
                    Text = ValidateText(Text, SizeMax)
                End If
            Else
                SizeMax = SizeText
            End If
            ' The last two hex digits are the length trailer; halving them gives the plaintext
            ' length, e.g. "04" gives 2.
            SizeRight = CInt(HexDec(Mid(Text, SizeText - 1, SizeText)) / 2)
            If SizeRight - Int(SizeRight) > 0 Then
                Err.Number = 1
            Else
                ' The loop stops before the trailer and reverses Encrypt pair by pair: subtract
                ' the previous cipher byte, then the key character and the 2*SizeKey offset,
                ' wrapping negatives by 255. For "8E1E04" with key "K": 142-0-75-2=65 ("A"), then
                ' 30-142+255=143 and 143-75-2=66 ("B").
                For Counter = 1 To SizeText - 3 Step 2
                    Char1 = HexDec(Mid(Text, Counter, 2))
                    Char2 = Char1
                    Char1 = Char1 - LastChar
                    If Char1 < 0 Then Char1 = Char1 + 255
                    ' LastChar keeps the raw cipher byte, not the decoded one, matching how
                    ' Encrypt chained its output.
                    LastChar = Char2
                    Counter2 = Counter2 + 1
                    Char1 = Char1 - Asc(Mid(Key, Counter2, 1)) - (SizeKey * 2)
                    If Char1 < 0 Then Char1 = Char1 + 255
                    Crypted = Crypted & Chr(Char1)
                Next
                ' A decoded string shorter than the recorded length marks the input as invalid.
                If Len(Mid(Crypted, 1, SizeRight)) <> SizeRight Then
                    Err.Number = 1
                Else
                    ' Counter2 becomes the number of SizeRight-sized blocks, counting a final
                    ' partial block.
                    If Len(Crypted) Mod SizeRight <> 0 Then
                        Counter2 = (Len(Crypted) \ SizeRight) + 1
                    Else
                        Counter2 = Len(Crypted) \ SizeRight
                    End If
                    Repeat = Mid(Crypted, 1, SizeRight)
                    Char2 = 1
                    ' When the plaintext was shorter than the key, Encrypt repeated it; here each
                    ' full block must equal the first block and the last block must occur inside
                    ' it, compared case-insensitively, or the key is treated as wrong.
                    For Counter = 1 To Counter2
                        If Counter < Counter2 Then
                            Repeated = Mid(Crypted, Char2, SizeRight)
                            If StrComp(Repeat, Repeated, CompareMethod.Text) <> 0 Then
                                Different = True
                            End If
                        Else
                            Repeated = Mid(Crypted, Char2, Len(Crypted))
                            If InStr(1, Repeat, Repeated, CompareMethod.Text) = 0 Then
                                Different = True
                            End If
                        End If
                        Char2 = Char2 + SizeRight
                    Next
                    ' A mismatch gives eight random characters in the 33 to 158 range, commas
                    ' skipped, instead of an empty or error result.
                    If Different Then
                        Crypted = ""
                        Counter = 1
                        Do
                            Repeated = Chr(CInt(Int(126 * Rnd()) + 33))
                            If Repeated <> "," Then
                                Crypted = Crypted & Repeated
                                Counter = Counter + 1
                                If Counter > 8 Then
                                    Exit Do
                                End If
                            End If
                        Loop
                    Else
                        ' Only the first SizeRight characters are the plaintext; the rest are
                        ' repetition.
                        Crypted = Mid(Crypted, 1, SizeRight)
                    End If
                End If
            End If
        Else
            Crypted = ""
        End If
Hell:
        ' Reached after normal completion too, so this only acts when an error number is set.
        If Err.Number <> 0 Then
            Crypted = ""
            Counter = 1
            Do
                Repeated = Chr(CInt(Int(126 * Rnd()) + 33))
                If Repeated <> "," Then
                    Crypted = Crypted & Repeated
                    Counter = Counter + 1
                    If Counter > 8 Then
                        Exit Do
                    End If
                End If
            Loop
        End If
        Return Crypted
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Convert Hex to Decimal
    ' This a personal function that converts a Hexadecimal
    ' string to a Decimal number.
    Private Function HexDec(ByVal NumHex As String) As Integer
        Dim Bajo As String
        Dim Alto As String
        Dim Total As Integer
        ' Reads only the first two characters; letters are recognized only in uppercase, matching
        ' what Hex produces, and other characters go through Val. Example: "1E" gives 1*16+14=30.
        Alto = Mid(NumHex, 1, 1)
        Select Case Alto
            Case "A" : Total = 160
            Case "B" : Total = 176
            Case "C" : Total = 192
            Case "D" : Total = 208
            Case "E" : Total = 224
            Case "F" : Total = 240
            Case Else : Total = Val(Mid(NumHex, 1, 1)) * 16
        End Select
        Bajo = Mid(NumHex, 2, 1)
        Select Case Bajo
            Case "A" : Total = Total + 10
            Case "B" : Total = Total + 11
            Case "C" : Total = Total + 12
            Case "D" : Total = Total + 13
            Case "E" : Total = Total + 14
            Case "F" : Total = Total + 15
            Case Else : Total = Total + Val(Mid(NumHex, 2, 1))
        End Select
        Return Total
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Text Validation
    ' This function validates the text, so if it requires,
    ' increases the text until a specific length.
    Private Function ValidateText(ByVal Text As String, ByVal Size As Integer) As String
        Dim Final As String
        Final = ""
        ' Appends Text until the length reaches Size, then truncates, e.g. ("abc", 5) gives
        ' "abcab"; Text must be non-empty, which both callers check before calling.
        While Len(Final) < Size
            Final = Final & Text
        End While
        Final = Mid(Final, 1, Size)
        Return Final
    End Function
    ' This function authenticate a user against an URL and return an user_uid if it is correct.
    Public Function Authenticate(ByVal URL As String, ByVal Username As String, ByVal Password As String) As String
        Dim myWebClient As New WebClient
        Dim response As XmlDocument
        Dim nodes As XmlNodeList
        Dim Result As String = ""

        ' Send a User-Agent header so the server can identify the client.
        myWebClient.Headers.Add("User-Agent", "PMInOutlook")

        response = New XmlDocument
        Try
            ' Set SSL version to accept all these: TLS, TLSv1.1 and TLSv1.2.
            ServicePointManager.Expect100Continue = True
            ' These ServicePointManager settings are process-wide, so they apply to every later
            ' request made in this process, not just this one.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or
                                                   SecurityProtocolType.Tls11 Or
                                                   SecurityProtocolType.Tls12
            ' Validate the server certificate before sending the credentials.
            ServicePointManager.ServerCertificateValidationCallback = AddressOf Valtafen.ValidateServerCertificate
            ' URL must already hold a query string since parameters are appended with "&"; the
            ' encrypted values are hex digits, so they need no escaping.
            response.LoadXml(myWebClient.DownloadString(URL & "&username=" & Encrypt(Username, Key) & "&password=" & Encrypt(Password, Key)))
            ' The response is expected to be XML with a status element; on OK the first USR_UID is
            ' decrypted with the same Key and returned.
            nodes = response.SelectNodes("//status")
            If (nodes.Count > 0) Then
                If (nodes(0).InnerText = "OK") Then
                    nodes = response.SelectNodes("//USR_UID")
                    If (nodes.Count > 0) Then
                        Result = Decrypt(nodes(0).InnerText, Key)
                    End If
                Else
                    ' Any non-OK status shows the server description, or a generic message, and
                    ' leaves the result empty.
                    nodes = response.SelectNodes("//description")
                    If (nodes.Count > 0) Then
                        MsgBox(nodes(0).InnerText, MsgBoxStyle.Exclamation, "An error ocurred")
                    Else
                        MsgBox("Unknow error.", MsgBoxStyle.Exclamation, "An error ocurred")
                    End If
                End If
            Else
                MsgBox("Node ""status"" not exists in the response.", MsgBoxStyle.Exclamation, "An error ocurred")
            End If
        Catch ex As Exception
            ' Network, TLS or XML failures are shown to the user rather than rethrown, so callers
            ' only see an empty result.
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "An error ocurred")
        End Try
        myWebClient.Dispose()

        ' An empty string means authentication did not succeed, while a mismatched key may instead
        ' yield random characters from Decrypt.
        Return Result
    End Function

    ' Certificate validation callback: the server certificate is accepted only when no SSL policy errors were found.
    Public Function ValidateServerCertificate(ByVal sender As Object, ByVal certification As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

End Module
