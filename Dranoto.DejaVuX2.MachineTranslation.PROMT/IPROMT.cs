using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace Dranoto.DejaVuX2.MachineTranslation
{
    /// <summary>
    /// Interface for PROMT Machine Translation Engine Integration
    /// </summary>
    [Guid("6AE4ECFF-4E9B-41F0-AD69-445F31509F9C")]
    [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IPROMT
    {
        /// <summary>
        /// Web service URL for the PROMT service
        /// </summary>
        [DispId(1)]
        string Url { get; set; }

        /// <summary>
        /// Checks if the service is up and available
        /// </summary>
        /// <returns>True, if the service is available. False, if not</returns>
        [DispId(2)]
        bool IsServiceAvailable();

        /// <summary>
        /// Get language directions supported by the Machine Translation Engine
        /// </summary>
        /// <returns>List of language directions supported by the Machine Translation Engine</returns>
        [DispId(3)]
        Direction[] GetLanguageDirections();

        /// <summary>
        /// Get templates supported by the Machine Translation Engine
        /// </summary>
        /// <param name="dirId">Direction ID of the language direction</param>
        /// <returns>List of templates supported by the Machine Translation Engine</returns>
        [DispId(4)]
        string[] GetTemplates(int dirId);

        /// <summary>
        /// Translate using the MT Service
        /// </summary>
        /// <param name="dirId">Language Direction ID</param>
        /// <param name="tplId">Template ID</param>
        /// <param name="text">Text in XLIFF format to be translated</param>
        /// <returns>Translated text in XLIFF</returns>
        [DispId(5)]
        string Translate(int dirId, string tplId, string text);
    }
}
