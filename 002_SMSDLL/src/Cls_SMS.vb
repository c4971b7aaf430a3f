' Sends SMS messages, polls their delivery status and reads the account balance by POSTing
' hand-built XML documents to a URL the caller passes in, with an HTTP Basic authorization header.
' SMSSend builds an smsBatch document for one or many recipients and hex-encodes the text when it
' holds characters above U+00FF. SMSStatus sends an smsStatusPoll for a batch ID and turns the
' reply into an array of number/status pairs, and ReadXML scans a delivery report for one number.
' GetRemain sends getUserBalance. The three nested classes share no state, and each keeps its own
' private Base64Encode and MyASC for the header.
Imports System.IO
Imports System.Net
Imports System.Xml

Public Class Cls_SMS

    Public Class SMSSend

        ''' <summary>
        ''' Builds a one-recipient smsBatch document, POSTs it to IP_Send and returns a two-element
        ''' String array. Element 0 is "True" when the reply contains CHECK_OK in any letter case,
        ''' otherwise "False", and element 1 is the generated batch ID. Any exception, including one
        ''' from Language or correctNumber on short input, is swallowed and the method returns
        ''' Nothing.
        ''' </summary>
        Public Function SendSMS_Single(ByVal Message As String, ByVal DestinationAddress As String, ByVal Number As String, _
                                       ByVal userName As String, ByVal password As String, ByVal IP_Send As String, ByVal Company As String, ByVal IsFlash As Boolean) As System.Array
            Try
                Dim i As Integer
                Dim MaxChars As Integer
                Dim BatchID As String
                Dim Msg_Final_Arr() As String
                Dim Msg_Final As String
                Dim Msg As String
                Dim MsgIsUnicode As Boolean = False
                ' Language looks only at the first character and is True when its code is U+0100
                ' or above. An empty Message makes it throw, and the method then returns Nothing.
                MsgIsUnicode = Language(C2Unicode(Message))
                Msg = Message
                ' Encoding.Unicode is little-endian UTF-16, so the odd-indexed bytes are the high
                ' bytes, and a nonzero one means a character above U+00FF. For "a€" the bytes are
                ' 61 00 AC 20, and arr(3) = &H20 sets MaxChars to 70.
                Dim arr() As Byte = System.Text.Encoding.Unicode.GetBytes(Msg)
                For i = 1 To arr.GetLength(0) - 1 Step 2
                    If arr(i) <> 0 Then
                        MaxChars = 70
                        Exit For
                    Else
                        MaxChars = 160
                    End If
                Next
                ' MaxChars only feeds this flag.
                If MaxChars = 70 Then MsgIsUnicode = True
                ' Val reads a leading number, so "12 apples" is also sent hex-encoded, while
                ' "apples 12" is not because Val returns 0 for it.
                If Val(Msg) > 0 Then MsgIsUnicode = True

                ' Carriage returns are dropped before encoding, so CRLF line breaks reach the
                ' handset as LF alone.
                Msg = Msg.Replace(vbCr, String.Empty)

                ' When the flag is set, the text becomes four hex digits per UTF-16 unit, which
                ' matches binary="true" dcs="8" below. Otherwise it goes as plain text with
                ' dcs="0".
                Msg = IIf(MsgIsUnicode = True, C2Unicode(Msg), Msg)

                ' Fourteen timestamp digits are followed by CInt(Rnd() * 999), a number from 0 to
                ' 999 with no padding, so the ID is 15 to 17 characters long. The batchID
                ' attribute puts Company and "+" in front, but only the bare ID is returned.
                BatchID = Trim(Format(Now, "yyyyMMddHHmmss")) & CInt(Rnd() * (999))
                Msg_Final = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf
                Msg_Final = Msg_Final & "<!DOCTYPE smsBatch PUBLIC ""-//PERVASIVE//DTD CPAS 1.0//EN"" ""http://www.ubicomp.ir/dtd/Cpas.dtd"">" & vbCrLf
                Msg_Final = Msg_Final & "<smsBatch company=""" & Company & """ batchID=""" & Company & "+" & BatchID & """>" & vbCrLf
                ' IsFlash selects msgClass 0; otherwise the class is 1.
                Msg_Final = Msg_Final & "<sms" & IIf(IsFlash = True, " msgClass=""0""", " msgClass=""1""") & IIf(MsgIsUnicode = True, " binary=""true"" dcs=""8""", " binary=""false"" dcs=""0""") & ">" & vbCrLf
                ' Both addresses are normalised to "+98" followed by the national number; see
                ' correctNumber.
                Msg_Final = Msg_Final & "<destAddr><![CDATA[" & correctNumber(DestinationAddress) & "]]></destAddr>" & vbCrLf
                Msg_Final = Msg_Final & "<origAddr><![CDATA[" & correctNumber(Number) & "]]></origAddr>" & vbCrLf
                ' A "]]>" in plain text is split across two CDATA sections, so it can't end the first.
                Msg_Final = Msg_Final & "<message><![CDATA[" & Msg.Replace("]]>", "]]]]><![CDATA[>") & "]]></message>" & vbCrLf
                Msg_Final = Msg_Final & "</sms>" & vbCrLf
                Msg_Final = Msg_Final & "</smsBatch>"
                Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(IP_Send)
                req.Method = "POST"
                req.ContentType = "text/xml"
                ' The Basic credentials go out on this first request as a header, with no wait for
                ' a challenge.
                req.Headers.Add("authorization", "Basic " & Base64Encode(userName & ":" & password))
                Dim reqst As Stream = req.GetRequestStream
                ' A StreamWriter built over a stream writes UTF-8 without a byte-order mark, which
                ' agrees with the declared encoding. Closing it before GetResponse ends the
                ' request body.
                Dim tw As New StreamWriter(reqst)
                tw.Write(Msg_Final)
                tw.Flush()
                tw.Close()
                reqst.Close()
                Dim resp As System.Net.WebResponse = req.GetResponse
                Dim rest As Stream = resp.GetResponseStream
                Dim sw As New StreamReader(rest)
                Dim Result As String = sw.ReadToEnd
                sw.Close()
                rest.Close()
                resp.Close()

                ' New String(1) gives two slots, indices 0 and 1.
                Msg_Final_Arr = New String(1) {}
                If InStr(Result, "CHECK_OK", CompareMethod.Text) > 0 Then
                    Msg_Final_Arr(0) = "True"
                Else
                    Msg_Final_Arr(0) = "False"
                End If

                Msg_Final_Arr(1) = BatchID

                Return (Msg_Final_Arr)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function


        ''' <summary>
        ''' Gives the same output as C2Unicode: "X4" turns each UTF-16 unit into four uppercase hex
        ''' digits, so "A" becomes "0041". Any runtime error returns Content unchanged.
        ''' </summary>
        Private Function EncodeUCS2(Content As String) As String
            On Error GoTo ErrorHandler

            Dim i As Integer
            Dim Temp As String
            Dim Result As String

            Temp = Content
            Result = ""
            For i = 1 To Len(Temp)
                Result = Result & Format(AscW(Mid(Temp, i, 1)), "X4")
            Next i

            EncodeUCS2 = Result
            Exit Function
ErrorHandler:
            EncodeUCS2 = Content
            Exit Function
        End Function

        ''' <summary>
        ''' Reverses the hex form by reading four hex digits at a time from position 1, so
        ''' "00410042" becomes "AB". A last group shorter than four digits is read as it stands, and
        ''' on error the input comes back unchanged.
        ''' </summary>
        Private Function DecodeUCS2(Content As String) As String
            On Error GoTo ErrorHandler

            Dim Temp As String = Content
            Dim i As Long
            Dim Result As String = ""
            For i = 1 To Len(Temp) Step 4
                Result = Result & ChrW(CInt(Val("&h" & Mid(Temp, CInt(i), 4))))
            Next i

            DecodeUCS2 = Result
            Exit Function
ErrorHandler:
            DecodeUCS2 = Content
            Exit Function
        End Function


        ''' <summary>
        ''' Returns the text between the first "&lt;field&gt;" and the first "&lt;/field&gt;". len1
        ''' counts the "&lt;" and "&gt;" around the name. For field "a" and data
        ''' "x&lt;a&gt;hi&lt;/a&gt;", idxP1 = 2, idxP2 = 7 and len1 = 3, so Mid(data, 5, 2) gives
        ''' "hi". When neither tag is present, the length is negative, Mid raises, and the handler
        ''' returns String.Empty.
        ''' </summary>
        Private Function getValue(field As String, data As String) As String
            On Error GoTo ErrorHandler

            Dim idxP1 As Long
            Dim idxP2 As Long
            Dim len1 As Long
            idxP1 = InStr(1, data, "<" & field & ">", CompareMethod.Binary)
            idxP2 = InStr(1, data, "</" & field & ">", CompareMethod.Binary)
            len1 = Len(field) + 2
            getValue = Mid(data, CInt(idxP1 + len1), CInt(idxP2 - idxP1 - len1))
            Exit Function
ErrorHandler:
            getValue = String.Empty
            Exit Function
        End Function

        Private Function Language(Datas As String) As Boolean
            Language = False
            ' Datas must be at least two characters long. With C2Unicode output, "00" means the
            ' first character is below U+0100.
            If Datas.Substring(0, 2) = "00" Then
                Language = False
            Else
                Language = True
            End If
        End Function

        ''' <summary>
        ''' Sends one message to every address in DestinationAddress inside a single sms element.
        ''' Element 0 of the result is "OK", the server's error text or the raw reply, and element 1
        ''' is the batch ID. On an exception, element 0 holds the exception message and element 1
        ''' holds "0".
        ''' </summary>
        Public Function SendSMS_Batch(ByVal Message As String, ByVal DestinationAddress() As String, ByVal Number As String, _
                                      ByVal userName As String, ByVal password As String, ByVal IP_Send As String, ByVal Company As String, ByVal IsFlash As Boolean) As String()
            Try
                ' The Integer 0 is converted to the string "0" when the array is built.
                Dim RetArr() As String = New String(1) {"False", 0}
                Dim BatchID As String
                Dim MsgIsUnicode As Boolean
                Dim Msg As String = Message
                ' As in the single send, any character above U+00FF makes the message hex-encoded.
                ' Unlike it, there is no numeric check.
                MsgIsUnicode = Language(C2Unicode(Msg)) Or Msg.Any(Function(ch) AscW(ch) > 255)
                Msg = Msg.Replace(vbCr, String.Empty)
                ' This is the same hex conversion as in SendSMS_Single.
                Msg = IIf(MsgIsUnicode = True, C2Unicode(Msg), Msg)
                Dim i As Integer
                BatchID = Trim(Format(Now, "yyyyMMddHHmmss")) & CInt(Rnd() * (999))
                Dim Msg_Final As String = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbCrLf

                Msg_Final = Msg_Final & "<!DOCTYPE smsBatch PUBLIC ""-//PERVASIVE//DTD CPAS 1.0//EN"" ""http://www.ubicomp.ir/dtd/Cpas.dtd"">" & vbCrLf
                Msg_Final = Msg_Final & "<smsBatch company=""" & Company & """ batchID=""" & Company & "+" & BatchID & """>" & vbCrLf
                Msg_Final = Msg_Final & "<sms" & IIf(IsFlash = True, " msgClass=""0""", " msgClass=""1""") & IIf(MsgIsUnicode = True, " binary=""true"" dcs=""8""", " binary=""false"" dcs=""0""") & ">" & vbCrLf
                ' There is one destAddr element per entry, so an empty array sends none. A Nothing
                ' array throws and lands in the outer Catch.
                For i = 0 To DestinationAddress.GetLength(0) - 1
                    Msg_Final = Msg_Final & "<destAddr><![CDATA[" & correctNumber(DestinationAddress(i)) & "]]></destAddr>" & vbCrLf
                Next
                Msg_Final = Msg_Final & "<origAddr><![CDATA[" & correctNumber(Number) & "]]></origAddr>" & vbCrLf
                Msg_Final = Msg_Final & "<message><![CDATA[" & Msg.Replace("]]>", "]]]]><![CDATA[>") & "]]></message>" & vbCrLf
                Msg_Final = Msg_Final & "</sms>" & vbCrLf
                Msg_Final = Msg_Final & "</smsBatch>"
                Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(IP_Send)
                req.Method = "POST"
                req.ContentType = "text/xml"
                req.Headers.Add("authorization", "Basic " & Base64Encode(userName & ":" & password))
                Dim reqst As Stream = req.GetRequestStream
                Dim tw As New StreamWriter(reqst)
                tw.Write(Msg_Final)
                tw.Flush()
                tw.Close()
                reqst.Close()
                Dim resp As System.Net.WebResponse = req.GetResponse
                Dim rest As Stream = resp.GetResponseStream
                Dim sw As New StreamReader(rest)
                Dim Result As String = sw.ReadToEnd
                sw.Close()
                rest.Close()
                resp.Close()

                If InStr(Result, "CHECK_OK", CompareMethod.Text) > 0 Then
                    RetArr(0) = "OK"
                Else
                    Try
                        Dim CdataStart As Integer
                        Dim CdataEnd As Integer
                        Dim ValueString As String

                        ' The error text is taken between the first "CDATA[" and the first "]]".
                        ' InStr is 1-based and Substring is 0-based, so start = CdataStart + 6 -
                        ' 1. For "x<![CDATA[ERR]]>": CdataStart = 5, CdataEnd = 14, start = 10,
                        ' length = 14 - 5 - 6 = 3, which gives "ERR".
                        CdataStart = InStr(Result, "CDATA[", CompareMethod.Text)
                        CdataEnd = InStr(Result, "]]", CompareMethod.Text)
                        ValueString = Result.Substring(CdataStart + "CDATA[".Length - 1, CdataEnd - CdataStart - "CDATA[".Length)
                        RetArr(0) = ValueString
                    Catch ex As Exception
                        ' When the reply has no "CDATA[", or "]]" comes before it, the start or
                        ' the length goes out of range, and the whole reply is returned instead.
                        RetArr(0) = Result
                    End Try
                End If

                RetArr(1) = BatchID

                Return RetArr

            Catch ex As Exception
                ' The returned array keeps the same two-slot shape as a success, so callers index
                ' it the same way.
                Dim err(1) As String
                err(0) = ex.Message
                err(1) = 0
                Return err
            End Try

        End Function


        ''' <summary>
        ''' Encodes the string as standard Base64 three characters at a time. The three character
        ''' codes are packed into one 24-bit number, which is written as eight octal digits, and
        ''' each pair of octal digits is one 6-bit index into the alphabet.
        ''' </summary>
        Private Function Base64Encode(ByVal inData As String) As String
            Dim Result As String = ""
            For i = 1 To Len(inData) Step 3
                ' Asc is used for the first character and MyASC for the next two, so positions
                ' past the end count as 0.
                Dim Tmp As String = 65536 * Asc(Mid(inData, i, 1)) + 256 * MyASC(Mid(inData, i + 1, 1)) + MyASC(Mid(inData, i + 2, 1))
                Tmp = Oct(Tmp)
                ' The number is zero-filled to eight digits. For "Man" it is 5071214, octal
                ' 23260556, whose pairs 23, 26, 05 and 56 are indices 19, 22, 5 and 46, giving
                ' "TWFu".
                Tmp = StrDup(8 - Len(Tmp), "0") & Tmp
                Dim TmpResult As String = Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 1, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 3, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 5, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 7, 2)) + 1, 1)

                Result = Result & TmpResult
            Next i
            ' The zero-filled tail characters are replaced with padding. "M" first encodes as
            ' "TQAA" and becomes "TQ==".
            Select Case Len(inData) Mod 3
                Case 1 : Result = Result.Substring(0, Len(Result) - 2) & "=="
                Case 2 : Result = Result.Substring(0, Len(Result) - 1) & "="
            End Select
            Return Result
        End Function


        ''' <summary>
        ''' Returns four uppercase hex digits for each UTF-16 unit. Plus is the number of leading
        ''' zeros needed, and "{0:D&lt;Plus&gt;}" formats 0 as that many zeros. For "A", Hex(65) is
        ''' "41", Plus is 2, and the result is "0041"; "€" gives "20AC" with no padding.
        ''' </summary>
        Public Function C2Unicode(ByVal uMessage As String) As String
            Dim i As Integer
            Dim Plus As Integer
            Dim c As String
            Dim ReturnMessage As String = ""
            For i = 0 To Len(uMessage) - 1
                Plus = 4 - Hex(AscW(uMessage.Substring(i, 1))).Length
                c = IIf(Plus > 0, String.Format("{0:D" & Plus.ToString & "}", 0), "")
                ReturnMessage = ReturnMessage & c & Hex(AscW(uMessage.Substring(i, 1)))
            Next
            C2Unicode = ReturnMessage
        End Function

        ''' <summary>
        ''' Returns 0 for the empty string that Mid yields past the end of the input, so the missing
        ''' bytes add zero bits.
        ''' </summary>
        Private Function MyASC(OneChar As String) As Integer
            If OneChar = "" Then MyASC = 0 Else MyASC = Asc(OneChar)
        End Function

        ''' <summary>
        ''' Strips a country prefix or a leading 0 and returns "+98" followed by the rest. The
        ''' checks run in order on the shrinking string. "09121234567" loses only its "0", and
        ''' "+989121234567" loses "+98"; both give "+989121234567".
        ''' </summary>
        Public Function correctNumber(ByVal uNumber As String) As String
            Dim Number As String = Trim(uNumber)
            ' Each Substring call needs the current string to be at least as long as its prefix,
            ' otherwise it throws; that applies to input shorter than four characters and to what
            ' is left after a strip.
            If Number.Substring(0, 4) = "0098" Then Number = Number.Remove(0, 4)
            If Number.Substring(0, 3) = "098" Then Number = Number.Remove(0, 3)
            If Number.Substring(0, 3) = "+98" Then Number = Number.Remove(0, 3)
            If Number.Substring(0, 2) = "98" Then Number = Number.Remove(0, 2)
            If Number.Substring(0, 1) = "0" Then Number = Number.Remove(0, 1)
            Return "+98" & Number
        End Function

    End Class
    Public Class SMSStatus
        ''' <summary>
        ''' POSTs an smsStatusPoll for one batch ID and returns one STC_SMSStatus for each
        ''' grandchild of the reply's root. Exceptions are rethrown to the caller.
        ''' </summary>
        Public Function StatusSMS(ByVal userName As String, ByVal password As String, ByVal IP_Send As String, ByVal Company As String, ByVal Batch As String) As STC_SMSStatus()
            Try
                Dim PostData As String
                PostData = "<?xml version=""1.0""?>" & vbCrLf
                PostData = PostData & "<!DOCTYPE smsStatusPoll PUBLIC ""-//PERVASIVE//DTD CPAS 1.0//EN"" ""http://www.pervasive.ir/dtd/Cpas.dtd"" []>" & vbCrLf
                PostData = PostData & "<smsStatusPoll company=""" & Company & """ >" & vbCrLf
                PostData = PostData & "<batch batchID=""" & Batch & """ />" & vbCrLf
                PostData = PostData & "</smsStatusPoll>"

                Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(IP_Send)
                req.Method = "POST"
                req.ContentType = "text/xml"
                req.Headers.Add("authorization", "Basic " & Base64Encode(userName & ":" & password))
                Dim reqst As Stream = req.GetRequestStream
                Dim tw As New StreamWriter(reqst)
                tw.Write(PostData)
                tw.Flush()
                tw.Close()
                reqst.Close()
                Dim resp As System.Net.WebResponse = req.GetResponse
                Dim rest As Stream = resp.GetResponseStream
                Dim sw As New StreamReader(rest)
                Dim Result As String = sw.ReadToEnd
                sw.Close()
                rest.Close()
                resp.Close()
                ' Drops the characters at 0-based positions 43 through 152 before parsing. The
                ' reply must keep that exact layout, and a reply shorter than 153 characters
                ' throws.
                Dim Result_Final As String = Result.Substring(0, 43) & Result.Substring(153)
                Dim xmlDoc As New XmlDocument
                ' With no resolver, any external DTD or entity reference in the reply is not
                ' fetched.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.InnerXml = Result_Final
                Dim StatusArray() As STC_SMSStatus = Nothing
                Dim root As XmlElement = xmlDoc.DocumentElement
                Dim curnode As XmlNode
                Dim node As XmlNode
                ' Each child of the root is a group, and each child of a group is one recipient
                ' entry.
                For Each node In root.ChildNodes
                    For Each curnode In node.ChildNodes
                        If StatusArray Is Nothing Then
                            ' The array grows by one for each entry. With no entries the method
                            ' returns Nothing, not an empty array.
                            ReDim Preserve StatusArray(0)
                        Else
                            ReDim Preserve StatusArray(StatusArray.GetLength(0))
                        End If
                        ' Each entry needs at least two child nodes. ChildNodes(1) is Nothing
                        ' otherwise, and reading its InnerText throws, which is rethrown.
                        StatusArray(StatusArray.GetLength(0) - 1).ReceiveNumber = curnode.ChildNodes(0).InnerText
                        StatusArray(StatusArray.GetLength(0) - 1).DeliveryStatus = curnode.ChildNodes(1).InnerText
                    Next
                Next
                Return StatusArray
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Holds one delivery record for each recipient entry in a poll reply, filled from that
        ''' entry's first and second child nodes.
        ''' </summary>
        Structure STC_SMSStatus
            Dim ReceiveNumber As String
            Dim DeliveryStatus As String
        End Structure

        ''' <summary>
        ''' arr(0) receives the status text, arr(1) the origAddr and arr(2) the time.
        ''' </summary>
        Public Function ReadXML(ByVal txt As String, Number As String) As Array
            Try
                Dim arr(2) As String
                Dim settings As New System.Xml.XmlReaderSettings()
                ' This setting lets a reply that carries a DOCTYPE be read, and the Nothing
                ' resolver keeps its external DTD from being loaded.
                settings.ProhibitDtd = False
                settings.XmlResolver = Nothing
                Dim reader As System.Xml.XmlReader
                reader = XmlReader.Create(New StringReader(txt), settings)
                Dim CurrentElement As String = ""
                Dim RMText As String = ""
                Dim NumberFound As Boolean = False
                Do While reader.Read
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            CurrentElement = reader.Name
                            If reader.HasAttributes Then
                                ' Steps over the attributes without using them; the next Read goes
                                ' on from the element's following node.
                                Do While reader.MoveToNextAttribute ' Read attributes.
                                Loop
                            End If
                        Case XmlNodeType.Text
                            If CurrentElement = "status" Then
                                ' Every status text overwrites arr(0), so it ends up holding the
                                ' last status seen before the scan stops.
                                arr(0) = reader.Value
                            End If
                            ' Only a time seen after the matching destAddr is kept, and it ends
                            ' the scan. If no destAddr matches, arr(2) stays Nothing.
                            If CurrentElement = "time" And NumberFound = True Then
                                arr(2) = reader.Value
                                Exit Do
                            End If
                        Case XmlNodeType.CDATA
                            If CurrentElement = "destAddr" Then
                                ' Number must be in local form with one leading character.
                                ' "09121234567" becomes "+989121234567", the form correctNumber
                                ' produces.
                                If reader.Value = "+98" & Number.Substring(1) Then
                                    NumberFound = True
                                Else
                                    ' Continue Do only skips the origAddr and message checks for
                                    ' this node. NumberFound stays set from any earlier match.
                                    Continue Do
                                End If
                            End If
                            ' origAddr is taken from every record, so arr(1) is the last one read
                            ' before the scan stops.
                            If CurrentElement = "origAddr" Then
                                arr(1) = reader.Value
                            ElseIf CurrentElement = "message" Then
                                RMText = reader.Value
                            End If
                    End Select
                Loop
                Return arr
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' This is the same encoder as in SMSSend; each nested class keeps a private copy.
        ''' </summary>
        Private Function Base64Encode(ByVal inData As String) As String
            Dim Result As String = ""
            For i = 1 To Len(inData) Step 3
                Dim Tmp As String = 65536 * Asc(Mid(inData, i, 1)) + 256 * MyASC(Mid(inData, i + 1, 1)) + MyASC(Mid(inData, i + 2, 1))
                Tmp = Oct(Tmp)
                Tmp = StrDup(8 - Len(Tmp), "0") & Tmp
                Dim TmpResult As String = Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 1, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 3, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 5, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 7, 2)) + 1, 1)

                Result = Result & TmpResult
            Next i
            Select Case Len(inData) Mod 3
                Case 1 : Result = Result.Substring(0, Len(Result) - 2) & "=="
                Case 2 : Result = Result.Substring(0, Len(Result) - 1) & "="
            End Select
            Return Result
        End Function

        ''' <summary>
        ''' Returns 0 for the empty string past the end of the input, as in SMSSend.
        ''' </summary>
        Private Function MyASC(OneChar As String) As Integer
            If OneChar = "" Then MyASC = 0 Else MyASC = Asc(OneChar)
        End Function

        ''' <summary>
        ''' This is a public copy of the hex decoder: four hex digits become one character, and on
        ''' error the input is returned unchanged.
        ''' </summary>
        Public Function DecodeUCS2(Content As String) As String
            On Error GoTo ErrorHandler

            Dim Temp As String = Content
            Dim i As Long
            Dim Result As String = ""
            For i = 1 To Len(Temp) Step 4
                Result = Result & ChrW(CInt(Val("&h" & Mid(Temp, CInt(i), 4))))
            Next i

            DecodeUCS2 = Result
            Exit Function
ErrorHandler:
            DecodeUCS2 = Content
            Exit Function
        End Function

    End Class

    Public Class GetRemain

        ''' <summary>
        ''' POSTs a getUserBalance request and returns the text of the first child of the reply's
        ''' root.
        ''' </summary>
        Public Function GetRemainCredit(ByVal userName As String, ByVal password As String, ByVal Company As String, ByVal IP_Send As String) As String
            Try
                ' vbCr & vbLf puts a CRLF between the declaration and the element.
                Dim PostData As String = "<?xml version=""1.0""?> " & vbCr & vbLf & "<getUserBalance company=""" & Company & """/>"
                Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(IP_Send)
                req.Method = "POST"
                req.ContentType = "text/xml"
                req.Headers.Add("authorization", "Basic " & Base64Encode(userName & ":" & password))
                Dim tw As New System.IO.StreamWriter(req.GetRequestStream)
                tw.Write(PostData)
                tw.Flush()
                tw.Close()
                Dim sw As New System.IO.StreamReader(req.GetResponse.GetResponseStream)
                Dim Result As String = sw.ReadToEnd
                sw.Close()
                Dim xmlDoc As New System.Xml.XmlDocument
                xmlDoc.XmlResolver = Nothing
                xmlDoc.InnerXml = Result
                Dim root As System.Xml.XmlElement = xmlDoc.DocumentElement
                Dim node As System.Xml.XmlNode
                ' Only the first child is read. If the root has no children, the raw reply is
                ' returned as it is.
                For Each node In root.ChildNodes
                    Result = node.InnerText
                    Exit For
                Next
                Return Result
            Catch ex As Exception
                ' Any failure, whether network or XML, gives this fixed text instead of an
                ' exception, so callers tell success from failure by comparing the string.
                Return "Error Happened,Pleas Try Again!"
            End Try
        End Function

        Private Function Base64Encode(ByVal inData As String) As String
            Dim Result As String = ""
            For i = 1 To Len(inData) Step 3
                Dim Tmp As String = 65536 * Asc(Mid(inData, i, 1)) + 256 * MyASC(Mid(inData, i + 1, 1)) + MyASC(Mid(inData, i + 2, 1))
                Tmp = Oct(Tmp)
                Tmp = StrDup(8 - Len(Tmp), "0") & Tmp
                Dim TmpResult As String = Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 1, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 3, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 5, 2)) + 1, 1) _
                & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", CLng("&o" & Mid(Tmp, 7, 2)) + 1, 1)

                Result = Result & TmpResult
            Next i
            Select Case Len(inData) Mod 3
                Case 1 : Result = Result.Substring(0, Len(Result) - 2) & "=="
                Case 2 : Result = Result.Substring(0, Len(Result) - 1) & "="
            End Select
            Return Result
        End Function

        Private Function MyASC(OneChar As String) As Integer
            If OneChar = "" Then MyASC = 0 Else MyASC = Asc(OneChar)
        End Function

    End Class
End Class
