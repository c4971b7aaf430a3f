/*
 * Sends SMS messages by posting an XML smsBatch document over HTTP with Basic authentication, and
 * judges success by whether the reply contains CHECK_OK. SendSMS_Single and SendSMS_Batch take the
 * same path. Each chooses between plain and Unicode mode and, in Unicode mode, hex-encodes the
 * text with C2Unicode. Each then brings every phone number to +98 form with correctNumber, stamps
 * a batch ID from the clock and a random number, builds the XML as a string, posts it and scans
 * the reply. Base64Encode and MyASC build the authorization header. The two senders differ in how
 * they choose Unicode mode and in what they return on failure.
 */
#region "Imports namespaces"
using System;
using System.Net;
using System.IO;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
#endregion

namespace VBClassesSample
{
    public partial class Cls_SMS
    {
        public class SMSSend
        {
            /// <summary>
            /// Returns a two-element string array: slot 0 is "True" when the reply contains
            /// CHECK_OK and "False" otherwise, and slot 1 is the batch ID. Any exception is
            /// swallowed and the result stays null, whether it comes from an empty message, a phone
            /// number under four characters or a failed request.
            /// </summary>
            public Array SendSMS_Single(string Message, string DestinationAddress, string Number, string userName, string password, string IP_Send, string Company, bool IsFlash)
            {
                Array funcResult = null;
                try
                {
                    int maxChars = 0;

                    string batchID;
                    string[] _ArrResult = new string[2];
                    string Message1 = Message;
                    bool _IsUnicode = false;
                    // Language looks only at the first character: its hex code starts with "00"
                    // exactly when it is at most U+00FF, so "Hi" gives false.
                    _IsUnicode = Language(C2Unicode(Message1));
                    byte[] arr1 = System.Text.Encoding.Unicode.GetBytes(Message1);

                    // UTF-16 stores each character low byte first, so odd indexes hold the high
                    // bytes. A non-zero high byte anywhere means a character above U+00FF and sets
                    // the 70-character mark. "é" (U+00E9) gives the bytes E9 00 and stays at 160.
                    for (int i = 1; i <= arr1.GetLength(0) - 1; i += 2)
                    {
                        if (arr1[i] != 0)
                        {
                            maxChars = 70;
                            break;
                        }
                        else
                        {
                            maxChars = 160;
                        }
                    }
                    if (maxChars == 70)
                        _IsUnicode = true;
                    // Conversion.Val reads a leading number, so text such as "25 off" gives 25 and
                    // also switches to Unicode mode; text starting with a letter gives 0.
                    if (Conversion.Val(Message1) > 0)
                        _IsUnicode = true;
                    // Carriage returns are removed before encoding, so a CRLF break is sent as a
                    // single LF, "000A" in Unicode mode.
                    Message1 = Message1.Replace("\r", string.Empty);
                    // In Unicode mode each character becomes four hex digits, so "Hi" is sent as
                    // "00480069", matching binary="true" dcs="8" below; plain text is sent as is
                    // with dcs="0".
                    Message1 = Convert.ToString((Microsoft.VisualBasic.Interaction.IIf(_IsUnicode, C2Unicode(Message1), Message1)));
                    // The ID is a 14-digit local timestamp plus an unpadded random 0 to 999, so it
                    // is 15 to 17 characters long. Calls within the same second differ only in
                    // that random part.
                    batchID = Strings.Trim(Strings.Format(Microsoft.VisualBasic.DateAndTime.Now, "yyyyMMddHHmmss")) + Convert.ToString(Math.Round(Microsoft.VisualBasic.VBMath.Rnd() * 999));
                    // create POST data
                    string strBody = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + "\r\n";
                    strBody = strBody + "<!DOCTYPE smsBatch PUBLIC \"-//PERVASIVE//DTD CPAS 1.0//EN\" \"http://www.ubicomp.ir/dtd/Cpas.dtd\">" + "\r\n";
                    // Company goes into the attributes escaped, and the batchID attribute is written
                    // as Company + "+" + batchID. Only the bare batchID is returned to the caller.
                    strBody = strBody + "<smsBatch company=\"" + System.Security.SecurityElement.Escape(Company) + "\" batchID=\"" + System.Security.SecurityElement.Escape(Company) + "+" + batchID + "\">" + "\r\n";

                    strBody = strBody + "<sms" + Microsoft.VisualBasic.Interaction.IIf(IsFlash, " msgClass=\"0\"", " msgClass=\"1\"") + Microsoft.VisualBasic.Interaction.IIf(_IsUnicode, " binary=\"true\" dcs=\"8\"", " binary=\"false\" dcs=\"0\"") + ">" + "\r\n";
                    // correctNumber turns "09121234567" into "+989121234567".
                    strBody = strBody + "<destAddr><![CDATA[" + correctNumber(DestinationAddress) + "]]></destAddr>" + "\r\n";
                    strBody = strBody + "<origAddr><![CDATA[" + correctNumber(Number) + "]]></origAddr>" + "\r\n";
                    // The body sits in CDATA, so a "]]>" in plain text is split across two CDATA
                    // sections, where it can't end the first.
                    strBody = strBody + "<message><![CDATA[" + Message1.Replace("]]>", "]]]]><![CDATA[>") + "]]></message>" + "\r\n";
                    strBody = strBody + "</sms>" + "\r\n";
                    strBody = strBody + "</smsBatch>";
                    // create POST 
                    WebRequest req = WebRequest.Create(IP_Send);
                    req.Method = "POST";
                    req.ContentType = "text/xml";
                    req.Headers.Add("authorization", "Basic " + Base64Encode(userName + ":" + password));

                    // Send request
                    Stream requestStream = req.GetRequestStream();
                    // Closing the writer flushes and closes the request stream, which must be
                    // complete before GetResponse sends the request and waits for the reply.
                    var writer = new StreamWriter(requestStream);
                    writer.Write(strBody);
                    writer.Flush();
                    writer.Close();
                    requestStream.Close();

                    // Get response
                    WebResponse resp = req.GetResponse();
                    Stream stream = resp.GetResponseStream();
                    StreamReader reader = new StreamReader(stream);
                    strBody = reader.ReadToEnd();
                    reader.Close();
                    stream.Close();

                    resp.Close();

                    // The reply is not parsed: CHECK_OK anywhere in it, in any letter case, counts
                    // as success.
                    if (Strings.InStr(strBody, "CHECK_OK", CompareMethod.Text) > 0)
                        _ArrResult[0] = "True";
                    else
                        _ArrResult[0] = "False";
                    _ArrResult[1] = batchID;
                    funcResult = _ArrResult;
                }
                catch (Exception ex)
                {
                }
                finally
                {
                }
                return funcResult;
            }

            /// <summary>
            /// Writes four uppercase hex digits per character with the X4 format, e.g. "A" gives
            /// "0041", the same output as C2Unicode. A null input gives an empty string because
            /// Strings.Len(null) is 0, and an exception returns the input unchanged.
            /// </summary>
            private string EncodeUCS2(string Content)
            {
                string funcResult = null;
                try
                {
                    int P;
                    string result;
                    int max;

                    string Content1 = Content;
                    result = "";
                    for (P = 1, max = Strings.Len(Content1); P <= max; P += 1)
                    {
                        result = result + Strings.Format(Strings.AscW(Strings.Mid(Content1, P, 1)), "X4");
                    }
                    funcResult = result;
                }
                catch (Exception ex)
                {
                    funcResult = Content;
                }
                finally
                {
                }
                return funcResult;
            }

            /// <summary>
            /// Reads four hex digits at a time and parses them with Conversion.Val as "&amp;h"
            /// numbers, so "00410042" gives "AB". A last group shorter than four digits is parsed
            /// as it stands, and an exception returns the input unchanged.
            /// </summary>
            private string DecodeUCS2(string Content)
            {
                string funcResult = null;
                try
                {
                    string result;
                    long P;
                    long max;

                    string Content1 = Content;
                    result = "";
                    for (P = 1L, max = Strings.Len(Content1); P <= max; P += 4L)
                    {
                        result = result + Strings.ChrW((int)Math.Round(Conversion.Val("&h" + Strings.Mid(Content1, (int)P, 4))));
                    }
                    funcResult = result;
                }
                catch (Exception ex)
                {
                    funcResult = Content;
                }
                finally
                {
                }
                return funcResult;
            }

            /// <summary>
            /// Returns the text between the first &lt;field&gt; and the first &lt;/field&gt;,
            /// matched case-sensitively; xl is the opening tag's length. For field "id" and data
            /// "&lt;id&gt;42&lt;/id&gt;", st is 1, et is 7 and xl is 4, so Mid(data, 5, 2) gives
            /// "42". With neither tag present the length is -4, Mid throws and an empty string is
            /// returned.
            /// </summary>
            private string getValue(string field, string data)
            {
                string funcResult = null;
                try
                {
                    long st;
                    long et;
                    long xl;

                    st = Strings.InStr(1, data, "<" + field + ">", CompareMethod.Binary);
                    et = Strings.InStr(1, data, "</" + field + ">", CompareMethod.Binary);
                    xl = Strings.Len(field) + 2;
                    funcResult = Strings.Mid(data, (int)(st + xl), (int)(et - st - xl));
                }
                catch (Exception ex)
                {
                    funcResult = string.Empty;
                    return funcResult;
                }
                return funcResult;
            }

            /// <returns>True as Unicode;False as English</returns>
            private bool Language(string Datas)
            {
                bool funcResult = false;
                // An empty Datas makes Substring throw, which each sender's outer catch handles.
                if (Datas.Substring(0, 2) == "00")
                    funcResult = false;
                else
                    funcResult = true;
                return funcResult;
            }

            /// <summary>
            /// Puts every address in DestinationAddress into one sms element, one destAddr each,
            /// and returns [status, batchID]. Status is "OK" when the reply contains CHECK_OK;
            /// otherwise it is the text of the reply's first CDATA section, or the whole reply. Any
            /// exception, for instance from a null array or a failed request, returns [exception
            /// message, "0"].
            /// </summary>
            public string[] SendSMS_Batch(string Message, string[] DestinationAddress, string Number, string userName, string password, string IP_Send, string Company, bool IsFlash)
            {
                string[] funcResult = null;
                try
                {
                    string[] arrResult = new string[2];
                    arrResult[0] = "False";
                    arrResult[1] = "0";
                    string ServerResult = "";
                    string Message1 = Message;
                    bool _IsUnicode = false;
                    // As in SendSMS_Single, any character above U+00FF decides Unicode. Its numeric
                    // check is not applied.
                    _IsUnicode = Language(C2Unicode(Message1)) || Message1.Any(ch => ch > 255);
                    Message1 = Message1.Replace("\r", string.Empty);
                    Message1 = Convert.ToString((Microsoft.VisualBasic.Interaction.IIf(_IsUnicode, C2Unicode(Message1), Message1)));
                    string batchID = Strings.Trim(Strings.Format(Microsoft.VisualBasic.DateAndTime.Now, "yyyyMMddHHmmss")) + Convert.ToString(Math.Round(Microsoft.VisualBasic.VBMath.Rnd() * 999));

                    // create POST data
                    string strBody = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + "\r\n";
                    strBody = strBody + "<!DOCTYPE smsBatch PUBLIC \"-//PERVASIVE//DTD CPAS 1.0//EN\" \"http://www.ubicomp.ir/dtd/Cpas.dtd\">" + "\r\n";
                    strBody = strBody + "<smsBatch company=\"" + System.Security.SecurityElement.Escape(Company) + "\" batchID=\"" + System.Security.SecurityElement.Escape(Company) + "+" + batchID + "\">" + "\r\n";
                    strBody = strBody + "<sms" + Microsoft.VisualBasic.Interaction.IIf(IsFlash, " msgClass=\"0\"", " msgClass=\"1\"") + Microsoft.VisualBasic.Interaction.IIf(_IsUnicode, " binary=\"true\" dcs=\"8\"", " binary=\"false\" dcs=\"0\"") + ">" + "\r\n";
                    for (int iIndex = 0; iIndex <= DestinationAddress.GetLength(0) - 1; iIndex++)
                    {
                        strBody = strBody + "<destAddr><![CDATA[" + correctNumber(DestinationAddress[iIndex]) + "]]></destAddr>" + "\r\n";
                    }
                    strBody = strBody + "<origAddr><![CDATA[" + correctNumber(Number) + "]]></origAddr>" + "\r\n";
                    strBody = strBody + "<message><![CDATA[" + Message1.Replace("]]>", "]]]]><![CDATA[>") + "]]></message>" + "\r\n";
                    strBody = strBody + "</sms>" + "\r\n";
                    strBody = strBody + "</smsBatch>";
                    // create POST
                    WebRequest req = WebRequest.Create(IP_Send);
                    req.Method = "POST";
                    req.ContentType = "text/xml";
                    req.Headers.Add("authorization", "Basic " + Base64Encode(userName + ":" + password));


                    // Send request
                    Stream requestStream = req.GetRequestStream();
                    var writer = new StreamWriter(requestStream);
                    writer.Write(strBody);
                    writer.Flush();
                    writer.Close();

                    requestStream.Close();

                    // Get response
                    WebResponse resp = req.GetResponse();
                    Stream stream = resp.GetResponseStream();
                    StreamReader reader = new StreamReader(stream);
                    strBody = reader.ReadToEnd();
                    reader.Close();
                    stream.Close();

                    resp.Close();

                    if (Strings.InStr(strBody, "CHECK_OK", CompareMethod.Text) > 0)
                        arrResult[0] = "OK";
                    else
                    {
                        try
                        {
                            int cdataStart;
                            int cdataEnd;
                            // InStr is 1-based, so cdataStart + 6 - 1 is the 0-based index just
                            // after "CDATA[". The length cdataEnd - cdataStart - 6 reaches up to
                            // the first "]]". If either marker is missing, Substring throws and the
                            // whole reply is kept instead.
                            cdataStart = Strings.InStr(strBody, "CDATA[", CompareMethod.Text);
                            // The "]]" search also starts at the beginning, so a "]]" before
                            // "CDATA[" makes the length negative and lands in the same fallback.
                            cdataEnd = Strings.InStr(strBody, "]]", CompareMethod.Text);
                            // For "<r><![CDATA[ERR]]></r>", cdataStart is 7 and cdataEnd is 16, so
                            // Substring(12, 3) yields "ERR".
                            ServerResult = strBody.Substring(cdataStart + "CDATA[".Length - 1, cdataEnd - cdataStart - "CDATA[".Length);
                            arrResult[0] = ServerResult;
                        }
                        catch (Exception ex)
                        {
                            arrResult[0] = strBody;
                        }
                    }

                    arrResult[1] = batchID;
                    funcResult = arrResult;
                }
                catch (Exception ex)
                {
                    string[] arrResult = new string[2];
                    arrResult[0] = ex.Message;
                    arrResult[1] = "0";
                    funcResult = arrResult;
                }
                finally
                {
                }
                return funcResult;
            }

            /// <summary>
            /// Packs three character codes into a 24-bit number, writes it as eight octal digits
            /// and maps each octal pair, six bits, to the alphabet. "Man" is 0x4D616E, octal
            /// 23260556, giving the pairs 19, 22, 5 and 46 and the output "TWFu".
            /// </summary>
            private string Base64Encode(string inData)
            {
                int vb6index;
                string retValue = "";

                for (vb6index = 1; vb6index <= Strings.Len(inData); vb6index += 3)
                {
                    string tmpBits;
                    // Mid past the end returns an empty string, which MyASC turns into 0, so a
                    // short last group is zero-filled. The first character always exists because
                    // of the loop bound.
                    tmpBits = Convert.ToString(65536 * Strings.Asc(Strings.Mid(inData, vb6index, 1)) + 256 * MyASC(Strings.Mid(inData, vb6index + 1, 1)) + MyASC(Strings.Mid(inData, vb6index + 2, 1)));
                    tmpBits = Conversion.Oct(tmpBits);
                    // Padding to eight digits keeps each octal pair in its place; a zero value
                    // would otherwise be just "0".
                    tmpBits = Strings.StrDup(8 - Strings.Len(tmpBits), "0") + tmpBits;
                    retValue = retValue + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 1, 2)) + 1L), 1) + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 3, 2)) + 1L), 1) + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 5, 2)) + 1L), 1) + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 7, 2)) + 1L), 1);
                }
                // Len % 3 - 1 is 0 with one character left over and 1 with two, and the
                // zero-filled tail is replaced with "==" or "=". A multiple of three gives -1 and
                // no padding. "Ma" first encodes to "TWEA" and ends as "TWE=".
                switch (Strings.Len(inData) % 3 - 1)
                {
                    case 0:
                        retValue = retValue.Substring(0, Strings.Len(retValue) - 2) + "==";
                        break;
                    case 1:
                        retValue = retValue.Substring(0, Strings.Len(retValue) - 1) + "=";
                        break;
                }
                return retValue;
            }

            /// <summary>
            /// LenCh counts the leading zeros missing from the hex code, and "{0:D" + LenCh + "}"
            /// formats 0 as that many zeros: "A" has Hex "41" and LenCh 2, giving "0041". An empty
            /// string returns an empty result.
            /// </summary>
            public string C2Unicode(string uMessage)
            {
                int i;
                int LenCh;
                string CharVal;

                string result = "";

                for (i = 0; i <= Strings.Len(uMessage) - 1; i++)
                {
                    LenCh = 4 - Conversion.Hex(Strings.AscW(uMessage.Substring(i, 1))).Length;
                    CharVal = LenCh > 0 ? string.Format("{0:D" + LenCh.ToString() + "}", 0) : string.Empty;

                    result = result + CharVal + Conversion.Hex(Strings.AscW(uMessage.Substring(i, 1)));
                }
                return result;
            }

            /// <summary>
            /// Strings.Asc rejects an empty string, so this returns 0 for it and lets Base64Encode
            /// read past the end of its input.
            /// </summary>
            private int MyASC(string OneChar)
            {
                if (OneChar == "")
                    return 0;
                else
                    return Strings.Asc(OneChar);
            }

            /// <summary>
            /// Trims, strips in turn 0098, 098, +98, 98 and a leading 0, then prefixes "+98". The
            /// checks run in sequence, not as alternatives: "00989121234567" loses only "0098" and
            /// "09121234567" only its leading 0, and both end as "+989121234567". A number shorter
            /// than the prefix being tested, before or after stripping, throws
            /// ArgumentOutOfRangeException.
            /// </summary>
            public string correctNumber(string uNumber)
            {
                string tmpNumber = Strings.Trim(uNumber);
                if (tmpNumber.Substring(0, 4) == "0098")
                    tmpNumber = tmpNumber.Remove(0, 4);
                if (tmpNumber.Substring(0, 3) == "098")
                    tmpNumber = tmpNumber.Remove(0, 3);
                if (tmpNumber.Substring(0, 3) == "+98")
                    tmpNumber = tmpNumber.Remove(0, 3);
                if (tmpNumber.Substring(0, 2) == "98")
                    tmpNumber = tmpNumber.Remove(0, 2);
                if (tmpNumber.Substring(0, 1) == "0")
                    tmpNumber = tmpNumber.Remove(0, 1);
                return "+98" + tmpNumber;
            }
        }
    }
}
