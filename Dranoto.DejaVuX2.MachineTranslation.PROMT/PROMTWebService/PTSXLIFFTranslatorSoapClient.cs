namespace Dranoto.DejaVuX2.MachineTranslation.PROMTWebService
{
    using System.ServiceModel;
    using System.Xml;
    using System.Xml.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public partial class PTSXLIFFTranslatorSoapClient : System.ServiceModel.ClientBase<PTSXLIFFTranslatorSoap>, PTSXLIFFTranslatorSoap
    {
        
        private static XmlSerializer dictionaryEntrySerializer;
        
        public PTSXLIFFTranslatorSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress)
        {
        }
        
        public string TranslateFormattedText(int DirId, string TplId, string strText, string FileType)
        {
            return base.Channel.TranslateFormattedText(DirId, TplId, strText, FileType);
        }
        
        public string TranslateFormattedText2(out string strError, int iDirId, string strTplId, string strSourceText, string strFileType)
        {
            return base.Channel.TranslateFormattedText2(out strError, iDirId, strTplId, strSourceText, strFileType);
        }
        
        public void TranslateFormattedArray(int iDirId, string strTplId, string strFileType, string strTransMode, ref XLIFFTranslationSegment[] SourceArray, out string strError)
        {
            base.Channel.TranslateFormattedArray(iDirId, strTplId, strFileType, strTransMode, ref SourceArray, out strError);
        }
        
        public object[] Directions()
        {
            return ReadKnownTypes(base.Channel.Directions());
        }
        
        public object[] Templates(int iDirID)
        {
            return ReadKnownTypes(base.Channel.Templates(iDirID));
        }
        
        /// <summary>
        /// Mono's WCF client registers the ServiceKnownType types only for Begin/End operations, so
        /// an item sent as xsi:type="DictionaryEntry" comes back from a synchronous call as the
        /// XmlNode[] of its attributes and elements; such items are read here as DictionaryEntry.
        /// </summary>
        private static object[] ReadKnownTypes(object[] items)
        {
            if (items == null)
            {
                return null;
            }
            for (int i = 0; i < items.Length; i++)
            {
                XmlNode[] nodes = items[i] as XmlNode[];
                if (nodes != null && IsOfType(nodes, "DictionaryEntry"))
                {
                    items[i] = ReadDictionaryEntry(nodes);
                }
            }
            return items;
        }
        
        private static bool IsOfType(XmlNode[] nodes, string typeName)
        {
            foreach (XmlNode node in nodes)
            {
                XmlAttribute attribute = node as XmlAttribute;
                if (attribute != null && attribute.LocalName == "type" && attribute.NamespaceURI == "http://www.w3.org/2001/XMLSchema-instance")
                {
                    string value = attribute.Value;
                    return value.Substring(value.IndexOf(':') + 1) == typeName;
                }
            }
            return false;
        }
        
        private static DictionaryEntry ReadDictionaryEntry(XmlNode[] nodes)
        {
            XmlDocument document = new XmlDocument();
            XmlElement element = document.CreateElement("DictionaryEntry", "http://Promt.Pits.Translator/Services/");
            // The items have lost the envelope's namespace declarations that their xsi:type values refer to.
            element.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance");
            element.SetAttribute("xmlns:xsd", "http://www.w3.org/2001/XMLSchema");
            foreach (XmlNode node in nodes)
            {
                XmlAttribute attribute = node as XmlAttribute;
                if (attribute == null)
                {
                    element.AppendChild(document.ImportNode(node, true));
                }
                else if (attribute.NamespaceURI != "http://www.w3.org/2001/XMLSchema-instance")
                {
                    element.Attributes.Append((XmlAttribute)document.ImportNode(attribute, true));
                }
            }
            if (dictionaryEntrySerializer == null)
            {
                dictionaryEntrySerializer = new XmlSerializer(typeof(DictionaryEntry), new XmlRootAttribute("DictionaryEntry") { Namespace = "http://Promt.Pits.Translator/Services/" });
            }
            return (DictionaryEntry)dictionaryEntrySerializer.Deserialize(new XmlNodeReader(element));
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://Promt.Pits.Translator/Services/")]
    public partial class DictionaryEntry
    {
        
        private object keyField;
        
        private object valueField;
        
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public object Key
        {
            get
            {
                return this.keyField;
            }
            set
            {
                this.keyField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public object Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://Promt.Pits.Translator/Services/")]
    public partial class XLIFFTranslationSegment
    {
    }
}
