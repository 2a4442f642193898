/*
 * Static helpers, used here by clsMSRequest: a blank-date constant, a byte-sum file checksum, two
 * case-normalizing string helpers, a local IPv4 lookup, and XML helpers that build elements and
 * read or set values by XPath. The read helpers catch their own exceptions. A missing node, an
 * invalid path or an unparsable value therefore yields an empty string, zero or the blank date.
 * IsNode is the way to tell a missing node from an empty one.
 */
using System.IO;
using System.Net;
using System.Windows.Forms;
using System.Xml;
using System;


namespace DaltaRex
{
    class clsCommon
    {
        /// <summary>
        /// Parsed on every access; "1/1/0001" is 1 January of year 1 whether the culture reads
        /// month or day first, the same date as DateTime.MinValue.
        /// </summary>
        public static DateTime dtmDefaultBlankDate
        { 
            get
            {
               return DateTime.Parse("1/1/0001");
            }
        }
        //--------------------------------------------------------------------
        public static int CalculateFileCRC(string strFileName)
        //--------------------------------------------------------------------
        {
            // Returns the plain sum of all bytes, not a polynomial CRC; for example, bytes 01, FF
            // and 10 (hex) give 1 + 255 + 16 = 272. Any failure, including the file being open
            // elsewhere under FileShare.None, returns -1.
            try
            {
                FileStream fsSourceFile;
                int intCRC = 0;
                fsSourceFile = new FileStream(strFileName, FileMode.Open,
                     FileAccess.Read, FileShare.None);


                int intLength = (int)fsSourceFile.Length;
                byte[] bytSourceFile = new byte[fsSourceFile.Length];
                // The file is read with a single Read call into a buffer of its full length.
                fsSourceFile.Read(bytSourceFile, 0, (int)fsSourceFile.Length);
                fsSourceFile.Close();

                for (int intCtr = 0; intCtr < intLength; intCtr++)
                {
                    // The sum uses default unchecked int arithmetic, so a large enough file wraps
                    // around and can give a negative value.
                    intCRC += bytSourceFile[intCtr];
                }

                return intCRC;
            }
            catch
            {
                return -1;
            }
        }
        //--------------------------------------------------------------------
        public static string StringV(string str)
        //--------------------------------------------------------------------
        {
            // Null and empty both become "", otherwise the text is lower-cased with the current
            // culture.
            if (str == null || str == "")
                return "";
            return str.ToLower();
        }
        //--------------------------------------------------------------------
        public static string StringC(string str)
        //--------------------------------------------------------------------
        {
            // Capitalizes the first character and lower-cases the rest, so "hELLO" becomes "Hello"
            // and "x" becomes "X"; null or empty gives "".
            if (str == null || str == "")
                return "";
            else if (str.Length == 1)
                return str.ToUpper();
            else
                return str.ToUpper().Substring(0, 1) + str.Substring(1, str.Length - 1).ToLower();
        }
        //--------------------------------------------------------------------
        public static string GetIPAddress()
        //--------------------------------------------------------------------
        {
            // Takes the first IPv4 address of the local host; if there is none, Array.Find returns
            // null and the ToString call throws.
            IPHostEntry IPHost = Dns.GetHostEntry(Dns.GetHostName());
            IPAddress IP = Array.Find(IPHost.AddressList, a => a.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork);
            return IP.ToString();
        }
        //--------------------------------------------------------------------
        public static void AddAttribute(XmlDocument doc, XmlNode node, string name, string val)
        //--------------------------------------------------------------------
        {
            XmlAttribute a = doc.CreateAttribute(name);
            a.InnerText = val;
            // The attribute is created by the same document that owns the node, as Append
            // requires.
            node.Attributes.Append(a);
        }
        //--------------------------------------------------------------------
        public static XmlNode AddNode(XmlDocument doc, XmlNode root, string name)
        //--------------------------------------------------------------------
        {
            // Creates the element with no namespace and appends it last under root; it is returned
            // so callers can add children to it.
            XmlNode element = doc.CreateNode(XmlNodeType.Element, name, null);
            root.AppendChild(element);
            return element;
        }
        //--------------------------------------------------------------------
        public static XmlText AddTextElement(XmlDocument doc, XmlNode root, string textValue)
        //--------------------------------------------------------------------
        {
            // Appends the value as a text child, so it is escaped when the document is written.
            XmlText text = doc.CreateTextNode(textValue);
            root.AppendChild(text);
            return text;
        }
        //--------------------------------------------------------------------
        public static XmlNode AddNodeAndText(XmlDocument doc, XmlNode root, string name, string value)
        //--------------------------------------------------------------------
        {
            // clsMSRequest.Package builds each header field with this, producing elements such as
            // <UserID>value</UserID>.
            XmlNode element = AddNode(doc, root, name);
            AddTextElement(doc, element, value);
            return element;
        }
        //--------------------------------------------------------------------
        public static string GetNodeValue(XmlDocument doc, string node)
        //--------------------------------------------------------------------
        {
            // Searches the whole document with an XPath expression. A missing node, an invalid
            // expression or an empty node all return "".
            string strRetVal = "";
            try
            {
                XmlNode nodFound = doc.SelectSingleNode(node);
                if (nodFound == null) { return ""; }
                strRetVal = nodFound.InnerText;
            }
            catch (Exception) { }
            return strRetVal;
        }
        //--------------------------------------------------------------------
        public static string GetNodeValue(XmlNode node, string nodename)
        //--------------------------------------------------------------------
        {
            // Searches relative to node, but an expression starting with "//" still searches from
            // the document root.
            string strRetVal = "";
            try
            {
                XmlNode nodFound = node.SelectSingleNode(nodename);
                if (nodFound == null) { return ""; }
                strRetVal = nodFound.InnerText;
            }
            catch (Exception) { }
            return strRetVal;
        }
        //--------------------------------------------------------------------
        public static int GetNodeValueAsInt32(XmlNode node, string nodename)
        //--------------------------------------------------------------------
        {
            // Returns 0 when the node is missing or its text does not parse; for example, "12a"
            // gives 0. Parsing uses the current culture.
            string strRetVal = "";
            int intRetVal = 0;
            try
            {
                XmlNode nodFound = node.SelectSingleNode(nodename);
                if (nodFound == null) { return 0; }
                strRetVal = nodFound.InnerText;
                intRetVal = Int32.Parse(strRetVal);
            }
            catch (Exception) { }
            return intRetVal;
        }
        //--------------------------------------------------------------------
        public static float GetNodeValueAsFloat(XmlNode node, string nodename)
        //--------------------------------------------------------------------
        {
            string strRetVal = "";
            float fltRetVal = 0;
            try
            {
                XmlNode nodFound = node.SelectSingleNode(nodename);
                if (nodFound == null) { return 0; }
                strRetVal = nodFound.InnerText;
                // The invariant culture reads "1.5" as 1.5 on any machine, and because thousands
                // separators are allowed, "1,5" reads as 15.
                fltRetVal = float.Parse(strRetVal, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception) { }
            return fltRetVal;
        }
        //--------------------------------------------------------------------
        public static decimal GetNodeValueAsDecimal(XmlNode node, string nodename)
        //--------------------------------------------------------------------
        {
            string strRetVal = "";
            decimal decRetVal = 0;
            try
            {
                XmlNode nodFound = node.SelectSingleNode(nodename);
                if (nodFound == null) { return 0; }
                strRetVal = nodFound.InnerText;
                // The same invariant rules apply as for floats: "2.50" gives 2.50 and "1,5" gives
                // 15.
                decRetVal = decimal.Parse(strRetVal, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception) { }
            return decRetVal;
        }
        //--------------------------------------------------------------------
        public static DateTime GetNodeValueAsDateTime(XmlNode node, string nodename)
        //--------------------------------------------------------------------
        {
            string strRetVal = "";
            // Falls back to the blank date for a missing node or unparsable text; parsing uses the
            // current culture.
            DateTime dtmRetVal = dtmDefaultBlankDate;
            try
            {
                XmlNode nodFound = node.SelectSingleNode(nodename);
                if (nodFound == null) { return dtmDefaultBlankDate; }            
                strRetVal = nodFound.InnerText;
                dtmRetVal = DateTime.Parse(strRetVal);
            }
            catch (Exception) { }
            return dtmRetVal;
        }
        //--------------------------------------------------------------------
        public static bool SetNodeValue(XmlDocument doc, string nodename, string nodeValue)
        //--------------------------------------------------------------------
        {
            // Changes only an existing node, replacing its children with the text. It returns
            // false for a missing node or an invalid path.
            try
            {
                XmlNode nodFound = doc.SelectSingleNode(nodename);
                if (nodFound == null) { return false; }
                nodFound.InnerText = nodeValue;
                return true;
            }
            catch (Exception) { }
            return false;
        }
        //--------------------------------------------------------------------
        public static bool IsNode(XmlDocument doc, string node)
        //--------------------------------------------------------------------
        {
            // Unlike the GetNodeValue helpers, this separates a missing node (false) from an
            // existing empty one (true).
            try
            {
                XmlNode nodFound = doc.SelectSingleNode(node);
                if (nodFound == null) { return false; }
                return true;
            }
            catch (Exception) { }
            return false;
        }
    }
}
