/*
 * Loads and saves style objects from one XML file, or from an in-memory XML string once an
 * override is set. CreateStyle reads the document, moves to PTWorkspace/styles and then to the
 * style's element, and deserializes that subtree. Any load or parse failure is logged and answered
 * with a Reset default object instead of an exception. SaveStyle finds or appends the same
 * element, replaces it with the serialized style, and writes the file only when no override is
 * set.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.Services.Common;
using System.Xml.XPath;

namespace EvtaTro.Tools.Common.Services.Style
{
    public class StyleService : IStyleService
    {
        private readonly string m_Path;

        /// <summary>
        /// When this is null, the file at m_Path is read. Once it is set, loading and saving both
        /// parse this string instead, and SaveStyle writes nothing.
        /// </summary>
        private string m_XMLOverride;

        public StyleService(string path)
        {
            m_Path = path;
            m_XMLOverride = null;
        }

        public object CreateStyle(Type styleType)
        {
            // The instance is created before loading so it can supply XmlElement and serve as the
            // Reset fallback. Activator needs a public parameterless constructor here.
            var newStyle = (IStyle)Activator.CreateInstance(styleType);

            var xmlDocument = new XmlDocument();
            
            try
            {
                if (m_XMLOverride == null)
                {
                    xmlDocument.Load(m_Path);
                }
                else
                {
                    xmlDocument.LoadXml(m_XMLOverride);
                }
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
                
                newStyle.Reset();
                return newStyle;
            }

            var navigator = xmlDocument.CreateNavigator();

            // An empty XmlElement, as in CommonStyle, means the whole document is the style, so no
            // navigation happens.
            if (!string.IsNullOrEmpty(newStyle.XmlElement))
            {
                // The MoveToChild results are ignored, and a failed step leaves the navigator
                // where it was, so the LocalName check below decides what happens. For example, if
                // "chart" is requested and there is no chart element, LocalName is still "styles"
                // and the style is Reset.
                MoveToSectionParent(navigator);
                navigator.MoveToChild(newStyle.XmlElement, ""); 
            }

            try
            {
                if (newStyle.XmlElement == "" || navigator.LocalName.Equals(newStyle.XmlElement, StringComparison.InvariantCultureIgnoreCase))
                {
                    using (var reader = navigator.ReadSubtree())
                    {
                        var serializer = new XmlSerializer(styleType);
                        // The deserialized object is returned rather than newStyle. It is not
                        // initialized here; only the generic overload fills its null properties.
                        return serializer.Deserialize(reader);
                    }    
                }

                newStyle.Reset();
                return newStyle;
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
                
                newStyle.Reset();
                return newStyle;
            }
        }

        public T CreateStyle<T>() where T : IStyle, new()
        {
            // Initialize runs on every result, including ones loaded from XML. Callers of the
            // non-generic overload get no such pass.
            var newStyle = (T)CreateStyle(typeof(T));
            newStyle.Initialize();
            return newStyle;
        }

        public void SetXMLOverride(string xml)
        {
            m_XMLOverride = xml;
        }

        public void SaveStyle(IStyle style)
        {
            var xmlDocument = new XmlDocument();

            try
            {
                if (m_XMLOverride == null)
                {
                    xmlDocument.Load(m_Path);
                }
                else
                {
                    xmlDocument.LoadXml(m_XMLOverride);
                }
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
                return;
            }

            var navigator = xmlDocument.CreateNavigator();

            if (!string.IsNullOrEmpty(style.XmlElement))
            {
                MoveToSectionParent(navigator);

                if (!navigator.MoveToChild(style.XmlElement, ""))
                {
                    navigator = xmlDocument.CreateNavigator();
                    // CreateXmlSection navigates from the document root, so a fresh navigator is
                    // passed in.
                    if (!CreateXmlSection(navigator, style))
                    {
                        // Not able to create a new section. Cancel and bail out!
                        // An error should have been logged in the CreateXmlSection method.
                        LoggingService.Instance.Log("Could not save " + style.XmlElement + ".");
                        return;
                    }
                }
            }
            else
            {
                // With no element name, the document's root element is the style and is replaced
                // whole.
                navigator.MoveToChild(XPathNodeType.Element);
            }
     
            try
            {
                // In the new-section case, this replaces the just-appended element with another
                // serialization of the same style.
                navigator.ReplaceSelf(XmlHelper.GetXmlFor(style));

                if (m_XMLOverride == null)
                {
                    xmlDocument.Save(m_Path);    
                }
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e);
            }
        }

        private void MoveToSectionParent(XPathNavigator navigator)
        {
            navigator.MoveToChild("PTWorkspace", "");
            navigator.MoveToChild("styles", "");
        }

        /// <summary>
        /// If styles or PTWorkspace is missing, the style is appended wherever navigation stopped.
        /// Any exception is logged and reported as false.
        /// </summary>
        private bool CreateXmlSection(XPathNavigator navigator, IStyle style)
        {
            MoveToSectionParent(navigator);
    
            try
            {
                navigator.AppendChild(XmlHelper.GetXmlFor(style));
                navigator.MoveToChild(style.XmlElement, "");
                return true;
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log("Could not append " + style.XmlElement + " into " + m_Path + "  file." + e.ToString());
                return false;
            }
        }
    }
}
