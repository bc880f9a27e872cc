using System.Collections.Generic;
using System.Net;
using System.Security;
using System.Text;
using System.Threading.Tasks;
using System.Xml;

namespace GarroVik.Tools2.Utilities
{
    /// <summary>
    /// Posts SOAP requests for the licence part (008).
    /// </summary>
    public static class SOAPRequestHelper
    {
        /// <summary>
        /// Posts a SOAP request to strURL and returns the text of each of lstResultNodes found in the
        /// reply. The envelope is strSoapMessage, or, when that is empty, one that calls the method
        /// named by the last part of strAction with dictParameters as its elements. bSoap12 selects
        /// SOAP 1.2 instead of 1.1.
        /// </summary>
        public static async Task<Dictionary<string, string>> SendSOAPRequest(string strURL, string strAction, Dictionary<string, string> dictParameters,
                                                                             List<string> lstResultNodes, string strSoapMessage, bool bSoap12)
        {
            string strEnvelopeNS = bSoap12 ? "http://www.w3.org/2003/05/soap-envelope" : "http://schemas.xmlsoap.org/soap/envelope/";
            if (string.IsNullOrEmpty(strSoapMessage))
            {
                string strTrimmed = strAction.TrimEnd('/');
                int iSplit = strTrimmed.LastIndexOf('/');
                string strMethod = strTrimmed.Substring(iSplit + 1);
                string strMethodNS = iSplit > 0 ? strAction.Substring(0, iSplit + 1) : "";
                StringBuilder sbBody = new StringBuilder();
                foreach (KeyValuePair<string, string> kvp in dictParameters)
                    sbBody.Append("<" + kvp.Key + ">" + SecurityElement.Escape(kvp.Value) + "</" + kvp.Key + ">");
                strSoapMessage = "<?xml version=\"1.0\" encoding=\"utf-8\"?><soap:Envelope xmlns:soap=\"" + strEnvelopeNS + "\"><soap:Body>" +
                                 "<" + strMethod + " xmlns=\"" + strMethodNS + "\">" + sbBody + "</" + strMethod + "></soap:Body></soap:Envelope>";
            }

            string strReply;
            using (WebClient oClient = new WebClient())
            {
                oClient.Encoding = Encoding.UTF8;
                if (bSoap12)
                {
                    oClient.Headers[HttpRequestHeader.ContentType] = "application/soap+xml; charset=utf-8; action=\"" + strAction + "\"";
                }
                else
                {
                    oClient.Headers[HttpRequestHeader.ContentType] = "text/xml; charset=utf-8";
                    oClient.Headers.Add("SOAPAction", "\"" + strAction + "\"");
                }
                strReply = await oClient.UploadStringTaskAsync(strURL, strSoapMessage);
            }

            XmlDocument oReply = new XmlDocument();
            oReply.LoadXml(strReply);
            Dictionary<string, string> dictResult = new Dictionary<string, string>();
            foreach (string strNode in lstResultNodes)
            {
                XmlNode oNode = oReply.SelectSingleNode("//*[local-name()='" + strNode + "']");
                if (oNode != null) dictResult[strNode] = oNode.InnerText;
            }
            return dictResult;
        }
    }
}
