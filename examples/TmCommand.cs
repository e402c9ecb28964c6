/*
 * Takes a server URL and credentials, builds a ProxyConfiguration, then drives one TMServerEnabler
 * through a fixed run of calls on a single proxy and prints each result. Later calls reuse ids
 * returned by earlier ones (translation, lemma and relation ids), so the order of the steps
 * matters. The run ends by starting an asynchronous scan and waiting for its Completed event. Exit
 * codes are 2 for usage, 1 for any exception, which stops the remaining calls, and 0 when every
 * step has run.
 */
using System;
using System.Linq;
using System.Threading;
using Dranoto.TMServer.Base;
using Dranoto.TMServer.Client;
using Dranoto.TMServer.Design;

namespace Examples {
    /// <summary>
    /// tm URL USER PASSWORD [TOKEN-ISSUER-URL]: does a COM caller's part with TMServerEnabler and runs
    /// its calls against a TM server. URL is the server's base (http://host:port/TEAMserver,
    /// soap.tcp://host:port/TEAMserver, whose token comes from TOKEN-ISSUER-URL) or tcp://host:port/TMServer.
    /// </summary>
    internal static class TmCommand {
        public static int Run(string[] args) {
            // Only args[3] is read after the first three, so any further arguments are ignored.
            if (args.Length < 3) {
                Console.Error.WriteLine("usage: Examples.exe tm URL USER PASSWORD [TOKEN-ISSUER-URL]");
                return 2;
            }
            string url = args[0].TrimEnd('/');
            ProxyConfiguration configuration = new ProxyConfiguration();
            if (url.StartsWith("tcp://", StringComparison.OrdinalIgnoreCase)) {
                configuration.DestinationUri = url;
            } else {
                configuration.DestinationUri = url + "/WebService/SoapService.ashx";
                // A fourth argument replaces the token issuer that would otherwise be built from
                // the same base URL.
                configuration.STRDestinationUri = args.Length > 3 ? args[3] : url + "/WebService/TokenIssuer.ashx";
                configuration.ReceiveEvents = true;
            }
            configuration.STRUsername = args[1];
            configuration.STRPassword = args[2];
            // Both flags are set because the calls below add, update and delete entries as well as
            // read them.
            configuration.AllowedOperations = ProxyOperations.Read | ProxyOperations.Write;

            TMServerEnabler tmse = new TMServerEnabler();
            // Subscribed before the first call, so progress from every call is printed.
            tmse.Progress += percent => Console.WriteLine("  event Progress: " + percent + "%");
            try {
                // Proxy management.
                string id = tmse.CreateProxy(configuration);
                // The returned id is the handle that every later per-proxy call passes.
                Console.WriteLine("CreateProxy: " + id + ", IsProxyAlive: " + tmse.IsProxyAlive(id) + ", IsAlive: " + tmse.IsAlive());

                // Translation memory.
                MemoryResult added = tmse.AddTranslationPair(id, new TranslationPair { SrcLangID = 1033, TgtLangID = 1031, SrcSentence = "The file is open.", TgtSentence = "Die Datei ist offen.", Client = "ACME", PrjTitle = "Manual" });
                // added.TranslationID is needed later by UpdateSentence (target side, 1031) and
                // DeleteSentence (source side, 1033).
                Console.WriteLine("AddTranslationPair: " + added.OperationResult + ", translation id " + added.TranslationID);
                ProjectTranslationPairs pairs = new ProjectTranslationPairs { PrjTitle = "Manual", Client = "ACME" };
                pairs.Pairs = new IBaseTranslationPair[] {
                    new BaseTranslationPair { SrcLangID = 1033, TgtLangID = 1031, SrcSentence = "The file is saved.", TgtSentence = "Die Datei ist gespeichert." },
                    new BaseTranslationPair { SrcLangID = 1033, TgtLangID = 1031, SrcSentence = "Open the file.", TgtSentence = "Öffnen Sie die Datei." } };
                // Only whether a result object came back is printed.
                Console.WriteLine("AddTranslationPairs: " + (tmse.AddTranslationPairs(id, pairs) != null ? "done" : "no result"));
                Console.WriteLine("UpdateSentence: " + tmse.UpdateSentence(id, new SentenceInfo { TranslationID = added.TranslationID, LangID = 1031, NewSentence = "Die Datei ist geöffnet." }).OperationResult);

                // Retrieval.
                ScanInfo scan = new ScanInfo { SrcLangID = 1033, TgtLangID = 1031, SrcSentence = "The file is closed.", MinScore = 50 };
                // A null result or a null Matches throws, which the catch below reports with exit
                // code 1.
                foreach (ScanMatch match in tmse.Scan(id, scan).Matches) {
                    Console.WriteLine("Scan: " + match.Score + " '" + match.SrcFound + "' -> '" + match.TgtProposed + "'");
                }
                LookupInfo lookup = new LookupInfo { SrcLangID = 1033, TgtLangID = 1031, Lemma = "file" };
                Console.WriteLine("Lookup 'file': " + tmse.Lookup(id, lookup).Count + " matches");
                // The batch holds the scan above plus a second one without MinScore, and its
                // results are printed in that order.
                BatchScanResult batchScan = tmse.BatchScan(id, new BatchScanInfo { ScanInfos = new IScanInfo[] { scan, new ScanInfo { SrcLangID = 1033, TgtLangID = 1031, SrcSentence = "Open the files." } } });
                // Each result shows its first match's score, or "-" when it has no matches.
                Console.WriteLine("BatchScan: best scores " + string.Join(", ", batchScan.ScanResults.Select(r => r.Count > 0 ? r.Matches[0].Score.ToString() : "-")));
                Console.WriteLine("BatchLookup: " + string.Join(", ", tmse.BatchLookup(id, new BatchLookupInfo { LookupInfos = new ILookupInfo[] { lookup } }).LookupResults.Select(r => r.Count + " matches")));
                Console.WriteLine("AutoSearch: " + (tmse.AutoSearch(id, new AutoSearchInfo()) != null ? "answered" : "no result"));

                // Terminology.
                TerminologyResult term = tmse.AddTerminology(id, new TerminologyPair {
                    SrcLemma = new Lemma { Lemma = "file", PrimaryLang = PrimaryLangID.English, SubLang = SubLangID.Default },
                    TgtLemma = new Lemma { Lemma = "Datei", PrimaryLang = PrimaryLangID.German, SubLang = SubLangID.Default } });
                // RelationID and the two lemma ids feed UpdateLemma and DeleteRelation just below.
                Console.WriteLine("AddTerminology: relation " + term.RelationID + ", lemmas " + term.SrcLemmaID + " and " + term.TgtLemmaID);
                Console.WriteLine("UpdateLemma: success " + tmse.UpdateLemma(id, new LemmaInfo { LemmaID = term.TgtLemmaID, NewLemma = "Akte" }).IsSuccess());
                Console.WriteLine("DeleteRelation: success " + tmse.DeleteRelation(id, new RelationInfo { Lemma1Id = term.SrcLemmaID, Lemma2Id = term.TgtLemmaID }).IsSuccess());
                Console.WriteLine("GetTerminologyAttributeTypes: " + tmse.GetTerminologyAttributeTypes(id, true).Count() + " types");
                // This removes the source side of the pair added above, whose target side
                // UpdateSentence changed earlier.
                Console.WriteLine("DeleteSentence: " + tmse.DeleteSentence(id, new SentenceInfo { TranslationID = added.TranslationID, LangID = 1033 }).OperationResult);

                // Server facts.
                Console.WriteLine("GetAvailableLanguages: " + string.Join(", ", tmse.GetAvailableLanguages(id, false).Select(l => l.LangID + " " + l.DisplayName)));
                Console.WriteLine("GetScoringValues: alternate lookup score " + tmse.GetScoringValues(id).AlternateLookupScore);

                // Projects.
                Console.WriteLine("UpdateProject: " + tmse.UpdateProject(id, new ProjectInfo { Project = new Project(0, "Manual"), ProjectAction = ProjectInfoActions.Add }).OperationResult);
                // PrjID is fixed at 1 rather than read from UpdateProject's result.
                Console.WriteLine("UpdateProjectPackage: " + tmse.UpdateProjectPackage(id, new ProjectPackageInfo { Package = new ProjectPackage { PrjID = 1, PackageTitle = "Package 1" }, PackageAction = ProjectInfoActions.Add }).OperationResult);

                // The floating licence, which the server refuses.
                Console.WriteLine("RequestFloatingLicense: granted " + tmse.RequestFloatingLicense(id, new FloatingLicenseInfo { MachineCode = Environment.MachineName }).CanRequestFloatingLicense);

                // A Begin call fans out to every proxy and raises its events.
                ManualResetEvent completed = new ManualResetEvent(false);
                // Both handlers are attached before BeginScan so that no event raised by it is
                // missed.
                tmse.ScanCompleted += results => Console.WriteLine("  event ScanCompleted: " + results.Count + " matches");
                tmse.Completed += () => { Console.WriteLine("  event Completed"); completed.Set(); };
                // BeginScan takes no proxy id; it prints the number of calls it started.
                Console.WriteLine("BeginScan: " + tmse.BeginScan(scan) + " call(s)");
                // Waits at most 10 seconds; the result is ignored, so a timeout just continues.
                completed.WaitOne(10000);
                // A 200 ms pause lets output from handlers that run after Completed appear before
                // the proxy goes.
                Thread.Sleep(200);

                // Reached only on success; after an exception only Dispose runs.
                tmse.RemoveProxy(id);
                Console.WriteLine("RemoveProxy: done");
                return 0;
            } catch (Exception ex) {
                // Only the message is printed, without the stack trace.
                Console.WriteLine("Error: " + ex.Message);
                return 1;
            } finally {
                // Runs on success and on failure, after the return value has already been chosen.
                tmse.Dispose();
            }
        }
    }
}
