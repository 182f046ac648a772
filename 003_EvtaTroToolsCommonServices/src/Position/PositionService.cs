/*
 * Reads and writes a saved size for each control, kept in an XML settings file whose path is fixed
 * at construction. Each call loads the whole file again. It then walks a navigator from the root
 * down through PTConfiguration, accountWorkspaces and Accounts to an element named after the
 * control key, and reads or replaces that element's Size child. When that element is missing,
 * saving first creates it with an empty Size child and then writes the whole file back. Load,
 * parse and save exceptions are logged and end the call; in that case reads return Size.Empty.
 */
namespace EvtaTro.Tools.Common.Services.Position
{
    using System;
    using System.Xml;
    using System.Drawing;
    using System.Text;
    using System.Xml.Serialization;
    using System.Xml.XPath;

    using EvtaTro.Tools.Common.Services.Logging;
    using EvtaTro.Tools.Common.Services.Common;

    public class PositionService : IPositionService
    {
        private const string SizeElementName = "Size";
        private const string ConfigNamespaceUri = "http://www.settings-ns.example";

        /// <summary>
        /// Path of the settings file. Every call loads from it, and SaveControlSize writes back to
        /// it.
        /// </summary>
        private readonly string m_Path;

        public PositionService(string path)
        {
            m_Path = path;
        }

        public Size GetControlSize(string controlKey)
        {
            XmlDocument xmlDocument = new XmlDocument();

            try
            {
                xmlDocument.Load(m_Path);
            }
            catch (Exception exception)
            {
                LoggingService.Instance.Log(exception);
                return Size.Empty;
            }

            XPathNavigator xpath = xmlDocument.CreateNavigator();
            MoveToControlSection(xpath, controlKey);
            xpath.MoveToChild(SizeElementName, ConfigNamespaceUri);

            try
            {
                // ReadSubtree exposes only the current node and its descendants, so the serializer
                // sees just the Size element. Any exception here is logged and gives Size.Empty.
                using (XmlReader reader = xpath.ReadSubtree())
                {
                    // The serializer is built with ConfigNamespaceUri as its default namespace, so
                    // Size's elements are matched in the settings namespace.
                    XmlSerializer serializer = new XmlSerializer(typeof(Size), ConfigNamespaceUri);
                    return (Size)serializer.Deserialize(reader);
                }
            }
            catch (Exception exception)
            {
                LoggingService.Instance.Log(exception);
                return Size.Empty;
            }
        }

        public void SaveControlSize(string controlKey, Size size)
        {
            XmlDocument xmlDocument = new XmlDocument();

            try
            {
                xmlDocument.Load(m_Path);
            }
            catch (Exception exception)
            {
                LoggingService.Instance.Log(exception);
                return;
            }

            XPathNavigator xpath = xmlDocument.CreateNavigator();
            bool success = MoveToControlSection(xpath, controlKey);

            if (success == false)
            {
                // A fresh navigator starts again at the document root, because the failed walk may
                // have left the old one partway down the tree, and CreateControlSection walks from
                // wherever the navigator stands.
                xpath = xmlDocument.CreateNavigator();
                if (CreateControlSection(xpath, controlKey) == false)
                {
                    LoggingService.Instance.Log("Could not save " + controlKey + " size.");
                    return;
                }
            }

            xpath.MoveToChild(SizeElementName, ConfigNamespaceUri);
            try
            {
                // ReplaceSelf swaps the node under the navigator for the XML text produced for the
                // size. Save then overwrites the file at m_Path, and an exception from either step
                // is logged.
                xpath.ReplaceSelf(XmlHelper.GetXmlFor(size));
                xmlDocument.Save(m_Path);
            }
            catch (Exception exception)
            {
                LoggingService.Instance.Log(exception);
            }
        }
        
        /// <summary>
        /// Appends a new element for the section under the Accounts parent and moves onto it. If
        /// appending throws, it logs the error with the file path and returns false.
        /// </summary>
        private bool CreateControlSection(XPathNavigator navigator, string xmlSection)
        {
            MoveToControlSectionParent(navigator);

            try
            {
                navigator.AppendChild(BuildXmlSection(xmlSection));
                navigator.MoveToChild(xmlSection, ConfigNamespaceUri);
                return true;
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log("Could not append " + xmlSection + " into " + m_Path + "  file." + e.ToString());
                return false;
            }
        }

        /// <summary>
        /// Returns true only when the final step into the named section, in the settings namespace,
        /// succeeds.
        /// </summary>
        private bool MoveToControlSection(XPathNavigator navigator, string xmlSection)
        {
            MoveToControlSectionParent(navigator);

            return navigator.MoveToChild(xmlSection, ConfigNamespaceUri);
        }
        
        /// <summary>
        /// PTConfiguration and accountWorkspaces are matched with an empty namespace URI, while
        /// Accounts is matched in ConfigNamespaceUri, so the file must use these exact names and
        /// namespaces.
        /// </summary>
        private void MoveToControlSectionParent(XPathNavigator navigator)
        {
            navigator.MoveToChild("PTConfiguration", "");
            navigator.MoveToChild("accountWorkspaces", "");     // Do not change!
            navigator.MoveToChild("Accounts", ConfigNamespaceUri);
        }
        
        /// <summary>
        /// Produces the text of a new section element without an XML declaration, so it can be
        /// appended as a fragment. Its only child is the XML for Size.Empty, written raw so it is
        /// not escaped. Flush pushes the writer's buffered output into the StringBuilder before it
        /// is read.
        /// </summary>
        private string BuildXmlSection(string xmlSection)
        {
            StringBuilder sb = new StringBuilder();
            
            XmlWriterSettings xmlWriterSettings = new XmlWriterSettings();
            xmlWriterSettings.OmitXmlDeclaration = true;

            XmlWriter xmlWriter = XmlWriter.Create(sb, xmlWriterSettings);
            xmlWriter.WriteStartElement(xmlSection);
            xmlWriter.WriteRaw(XmlHelper.GetXmlFor(Size.Empty));
            xmlWriter.WriteEndElement();
            xmlWriter.Flush();

            return sb.ToString();
        }
    }
}
