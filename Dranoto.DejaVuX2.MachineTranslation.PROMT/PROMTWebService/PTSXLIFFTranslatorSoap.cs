namespace Dranoto.DejaVuX2.MachineTranslation.PROMTWebService
{
    using System.ServiceModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://Promt.Pits.Translator/Services/", ConfigurationName="PROMTWebService.PTSXLIFFTranslatorSoap")]
    public interface PTSXLIFFTranslatorSoap
    {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://Promt.Pits.Translator/Services/TranslateFormattedText", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string TranslateFormattedText(int DirId, string TplId, string strText, string FileType);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://Promt.Pits.Translator/Services/TranslateFormattedText2", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        string TranslateFormattedText2(out string strError, int iDirId, string strTplId, string strSourceText, string strFileType);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://Promt.Pits.Translator/Services/TranslateFormattedArray", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(object[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(DictionaryEntry))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        void TranslateFormattedArray(int iDirId, string strTplId, string strFileType, string strTransMode, ref XLIFFTranslationSegment[] SourceArray, out string strError);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://Promt.Pits.Translator/Services/Directions", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(object[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(DictionaryEntry))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        object[] Directions();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://Promt.Pits.Translator/Services/Templates", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(object[]))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(DictionaryEntry))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        object[] Templates(int iDirID);
    }
}
