/*
 * Polls the gateway for the delivery state of a batch, and scans a given XML text for one
 * recipient's entry. StatusSMS posts a smsStatusPoll for a company and batch ID, cuts a fixed span
 * out of the reply, parses the rest and turns each grandchild of the root into a STC_SMSStatus
 * pair. ReadXML walks its input with a streaming reader and picks up the status, sender and time
 * for one number. Base64Encode and MyASC build the authorization header as in SMSSend, and
 * DecodeUCS2 turns hex-encoded text back into characters.
 */
#region "Imports namespaces"
using System;
using System.Net;
using System.IO;
using System.Xml;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
#endregion

namespace VBClassesSample
{
    public partial class Cls_SMS
    {
        public class SMSStatus
        {
            /// <summary>
            /// One recipient's entry: ReceiveNumber takes the text of a reply node's first child
            /// and DeliveryStatus the text of its second.
            /// </summary>
            public struct STC_SMSStatus
            {
                public string ReceiveNumber;
                public string DeliveryStatus;
            }

            /// <summary>
            /// Returns one entry per grandchild of the reply's root, in document order, or null
            /// when there are none. Every exception is rethrown to the caller, unlike in the
            /// senders of SMSSend.
            /// </summary>
            public STC_SMSStatus[] StatusSMS(string userName, string password, string IP_Send, string Company, string Batch)
            {
                STC_SMSStatus[] funcResult = default(STC_SMSStatus[]);
                try
                {
                    STC_SMSStatus[] StatusBuff = null;

                    string strBody, strBody1;

                    // create POST data
                    strBody = "<?xml version=\"1.0\"?>" + "\r\n";
                    strBody = strBody + "<!DOCTYPE smsStatusPoll PUBLIC \"-//PERVASIVE//DTD CPAS 1.0//EN\" \"http://www.pervasive.ir/dtd/Cpas.dtd\" []>" + "\r\n";
                    strBody = strBody + "<smsStatusPoll company=\"" + System.Security.SecurityElement.Escape(Company) + "\" >" + "\r\n";
                    strBody = strBody + "<batch batchID=\"" + System.Security.SecurityElement.Escape(Batch) + "\" />" + "\r\n";
                    strBody = strBody + "</smsStatusPoll>";

                    WebRequest req = WebRequest.Create(IP_Send);
                    req.Method = "POST";
                    req.ContentType = "text/xml";
                    req.Headers.Add("authorization", "Basic " + Base64Encode(userName + ":" + password));

                    // POST data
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

                    // Keeps the first 43 characters and everything from index 153 on, dropping the
                    // 110 characters between them before parsing. A reply shorter than 153
                    // characters makes Substring throw.
                    strBody1 = strBody.Substring(0, 43) + strBody.Substring(153);

                    XmlDocument doc = new XmlDocument();
                    doc.XmlResolver = null; // Prevent XXE Attack
                    doc.InnerXml = strBody1;

                    StatusBuff = null;

                    XmlElement root = doc.DocumentElement;
                    // Only the second level is read: each child of each child of the root becomes
                    // an entry, and each such node needs at least two child nodes.
                    foreach (XmlNode node in root.ChildNodes)
                    {
                        foreach (XmlNode curnode in node.ChildNodes)
                        {
                            if (StatusBuff == null)
                            {
                                StatusBuff = new STC_SMSStatus[1];
                            }
                            else
                            {
                                // The array grows by exactly one per entry, and the existing
                                // entries are copied each time.
                                Array.Resize(ref StatusBuff, StatusBuff.GetLength(0) + 1);
                            }
                            StatusBuff[StatusBuff.GetLength(0) - 1].ReceiveNumber = curnode.ChildNodes[0].InnerText;
                            StatusBuff[StatusBuff.GetLength(0) - 1].DeliveryStatus = curnode.ChildNodes[1].InnerText;
                        }
                    }
                    funcResult = StatusBuff;
                }

                catch (Exception ex)
                {
                    throw;
                }
                finally
                {
                }
                return funcResult;
            }

            /// <summary>
            /// Returns a three-slot string array. Slot 0 holds the last &lt;status&gt; text read,
            /// slot 1 the last origAddr CDATA and slot 2 the &lt;time&gt; text once a matching
            /// destAddr has been seen. It returns as soon as that time is read; without a match it
            /// returns at the end of the input with slot 2 null. Exceptions, such as from malformed
            /// XML, are rethrown.
            /// </summary>
            public Array ReadXML(string txt, string Number)
            {
                string[] _Status = null;
                try
                {
                    XmlReaderSettings _settings = new XmlReaderSettings();
                    // DTDs in txt are accepted, and with no resolver any external DTD they name is
                    // not loaded.
                    _settings.ProhibitDtd = false; // Default Value is True
                    _settings.XmlResolver = null; // Prevent XXE Attack
                    XmlReader _reader = XmlReader.Create(new StringReader(txt), _settings);

                    string _TagName = "";
                    string nbody = "";
                    bool _NumberFound = false;

                    _Status = new string[3];
                    while (_reader.Read())
                    {
                        switch (_reader.NodeType)
                        {
                            case XmlNodeType.Element:
                                {
                                    // _TagName keeps the name of the most recent start tag, and
                                    // end tags do not clear it, so text or CDATA counts under the
                                    // last element opened before it.
                                    _TagName = _reader.Name;
                                    if (_reader.HasAttributes)
                                    {
                                        while (_reader.MoveToNextAttribute())
                                        {
                                        }
                                    }

                                    break;
                                }

                            case XmlNodeType.Text:
                                {
                                    if (_TagName == "status")
                                    {
                                        _Status[0] = _reader.Value;
                                    }

                                    // After a match, the first time text writes slot 2 and
                                    // returns at once.
                                    if (_TagName == "time" & _NumberFound == true)
                                    {
                                        _Status[2] = _reader.Value;
                                        return _Status;
                                    }

                                    break;
                                }

                            case XmlNodeType.CDATA:
                                {
                                    if (_TagName == "destAddr")
                                    {
                                        // Number is compared in +98 form after dropping its first
                                        // character, so "09121234567" matches a destAddr of
                                        // "+989121234567". An empty Number makes Substring throw.
                                        // The break leaves only this switch case, and reading goes
                                        // on.
                                        if (_reader.Value != "+98" + Number.Substring(1))
                                        {
                                            break;
                                        }
                                        else
                                        {
                                            _NumberFound = true;
                                        }
                                    }

                                    if (_TagName == "origAddr")
                                    {
                                        _Status[1] = _reader.Value;
                                    }
                                    else if (_TagName == "message")
                                        nbody = _reader.Value;

                                    break;
                                }
                        }
                    }

                    return _Status;
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

            /// <summary>
            /// Same encoding as SMSSend.Base64Encode, used here to build the Basic authorization
            /// value from userName:password.
            /// </summary>
            private string Base64Encode(string inData)
            {
                int vb6index;
                string retValue = "";

                for (vb6index = 1; vb6index <= Strings.Len(inData); vb6index += 3)
                {
                    string tmpBits;
                    tmpBits = Convert.ToString(65536 * Strings.Asc(Strings.Mid(inData, vb6index, 1)) + 256 * MyASC(Strings.Mid(inData, vb6index + 1, 1)) + MyASC(Strings.Mid(inData, vb6index + 2, 1)));
                    tmpBits = Conversion.Oct(tmpBits);
                    tmpBits = Strings.StrDup(8 - Strings.Len(tmpBits), "0") + tmpBits;
                    retValue = retValue + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 1, 2)) + 1L), 1) + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 3, 2)) + 1L), 1) + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 5, 2)) + 1L), 1) + Strings.Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/", (int)(Conversions.ToLong("&o" + Strings.Mid(tmpBits, 7, 2)) + 1L), 1);
                }
                // One leftover character gives case 0 and "==", two give case 1 and "=", and a
                // multiple of three gives -1 and no padding.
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
            /// Maps the empty string that Mid returns past the end of the input to 0, since
            /// Strings.Asc rejects it.
            /// </summary>
            private int MyASC(string OneChar)
            {
                if (OneChar == "")
                    return 0;
                else
                    return Strings.Asc(OneChar);
            }


            /// <summary>
            /// Reads four hex digits per character, so "0048" gives "H". An exception returns the
            /// input unchanged, and a null input gives an empty string since Strings.Len(null) is
            /// 0.
            /// </summary>
            public string DecodeUCS2(string Content)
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

        }
    }
}
