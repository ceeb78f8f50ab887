/*
 * Looks up a localized string in the embedded Installer_Localize.xml resource under the node named
 * by Tasks.getAslLanguage(), returning "" on any failure.
 */
using System;
using System.Xml;
using System.IO;
using System.Reflection;

namespace UninstallHPSA
{
    class csSettings
    {
        private XmlDocument document;

        internal string getResourceTranslation(string strKey)
        {
            string strResult = "";
            try
            {
                document = new XmlDocument();

                // The document was just created empty, so this check is always true and the
                // resource is parsed again on every call.
                if (document.ChildNodes.Count < 1)
                {
                    using (Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("UninstallHPSA.Installer_Localize.xml"))
                    {

                        using (StreamReader sr = new StreamReader(stream))
                        {
                            document.LoadXml(sr.ReadToEnd());
                        }
                    }
                }
                // The path is "<language>/<key>" relative to the root element. A missing node
                // makes SelectSingleNode return null, and the resulting exception produces "".
                strResult = document.DocumentElement.SelectSingleNode(Tasks.getAslLanguage() + "/" + strKey).InnerText;
            }
            catch { strResult = ""; }
            return strResult;
        }


    }
}
