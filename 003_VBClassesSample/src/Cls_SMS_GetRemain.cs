/*
 * Asks the gateway for the account balance. It posts a getUserBalance request for the escaped
 * company name with Basic authentication, parses the XML reply and returns the text of the root
 * element's first child. Base64Encode and MyASC repeat the header encoding used by SMSSend.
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
        public class GetRemain
        {
            /// <summary>
            /// If the root has no child nodes, the loop never runs and the raw reply is returned
            /// unchanged. Any exception, whether from the request or from a reply that is not
            /// well-formed XML, becomes the fixed error message, which is returned as a string like
            /// a balance.
            /// </summary>
            public string GetRemainCredit(string userName, string password, string Company, string IP_Send)
            {
                string funcResult = null;
                try
                {

                    WebRequest req = WebRequest.Create(IP_Send);
                    req.Method = "POST";
                    req.ContentType = "text/xml";
                    req.Headers.Add("authorization", "Basic " + Base64Encode(userName + ":" + password));

                    StreamWriter req_writer = new StreamWriter(req.GetRequestStream());
                    req_writer.Write("<?xml version=\"1.0\"?> \r\n" + "<getUserBalance company=\"" + System.Security.SecurityElement.Escape(Company) + "\"/>");
                    req_writer.Flush();
                    req_writer.Close();

                    StreamReader tempStreamReader= new StreamReader(req.GetResponse().GetResponseStream());
                    string strBody = tempStreamReader.ReadToEnd();
                    tempStreamReader.Close();

                    XmlDocument doc = new XmlDocument();
                    doc.XmlResolver = null; // Prevent XXE Attack
                    // With XmlResolver null, nothing the reply refers to externally is fetched
                    // while it is parsed.
                    doc.InnerXml = strBody;

                    XmlElement root = doc.DocumentElement;
                    foreach (XmlNode node in root.ChildNodes)
                    {
                        // Only the first child counts; its InnerText joins all the text beneath
                        // it.
                        strBody = node.InnerText;
                        break;
                    }
                    funcResult = strBody;
                }
                catch (Exception Err)
                {
                    funcResult = "Error Happened,Pleas Try Again!";
                }
                return funcResult;
            }

            /// <summary>
            /// Same encoding as SMSSend.Base64Encode: three character codes are packed into 24 bits
            /// and split into four 6-bit octal pairs, with "=" padding when the length is not a
            /// multiple of three.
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
                // A 10-character input leaves one character over, so 10 % 3 - 1 is 0 and the last
                // two output characters become "==".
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
            /// Maps the empty string that Mid returns past the end of the input to 0.
            /// </summary>
            private int MyASC(string OneChar)
            {
                if (OneChar == "")
                    return 0;
                else
                    return Strings.Asc(OneChar);
            }
        }
    }
}
