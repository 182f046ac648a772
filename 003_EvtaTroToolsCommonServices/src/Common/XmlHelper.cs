using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Common
{
    public static class XmlHelper
    {
        /// <summary>
        /// The object serialised as an XML fragment: no declaration and no xsi/xsd namespaces, so it
        /// can replace or join a node of the workspace or configuration file.
        /// </summary>
        public static string GetXmlFor(object value)
        {
            var namespaces = new XmlSerializerNamespaces();
            namespaces.Add("", "");
            var settings = new XmlWriterSettings { OmitXmlDeclaration = true };

            using (var text = new StringWriter())
            {
                using (var writer = XmlWriter.Create(text, settings))
                {
                    new XmlSerializer(value.GetType()).Serialize(writer, value, namespaces);
                }
                return text.ToString();
            }
        }
    }
}
