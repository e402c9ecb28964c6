/*
 * Declares the dual COM interface that COM callers use to set the endpoint and login, check that
 * the service answers, list language pairs and profiles, and translate text. Error and ErrNo are
 * read-only and report the last failure the service returned.
 */
using System;
using System.Runtime.InteropServices;

namespace Dranoto.DejaVuX2.MachineTranslation
{
    [Guid("76972821-8829-428A-973E-8365D48D92BB")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface ISystran
    {
        [DispId(1)]
        string Url { get; set; }
        [DispId(2)]
        string Username { get; set; }
        [DispId(3)]
        string Password { get; set; }
        [DispId(4)]
        string Error { get; }
        [DispId(5)]
        int ErrNo { get; }
        [DispId(6)]
        bool IsServiceAvailable();
        [DispId(7)]
        string[] GetLanguagePairs();
        [DispId(8)]
        Profile[] GetProfiles();
        [DispId(9)]
        string Translate(string lp, string text, string profile);
    }
}
