// Stands in for the TM server (TEAMserver): its engine, small and in memory. It stores the
// translation pairs, terms and projects it is sent and answers scans and lookups from them. Every
// listener (remoting, HTTP, soap.tcp) calls this one instance; each call takes the lock.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Dranoto.TMServer.Base;
using Dranoto.TMServer.Design;

namespace TMServer
{
    public partial class Engine : MarshalByRefObject, IService
    {
        /// <summary>
        /// Set per request, on the thread that calls the engine, by a host that sends progress events:
        /// the batch calls and AddTranslationPairs call it with a percentage as they work through their
        /// items, ending with 100. Null (the default on every thread) sends nothing.
        /// </summary>
        [ThreadStatic]
        public static Action<short> ProgressSink;

        private readonly object sync = new object();
        private readonly Settings settings;
        private readonly ScoringValues scoring = new ScoringValues();
        private readonly List<StoredPair> pairs = new List<StoredPair>();
        private int lastTranslationId;

        public Engine(Settings settings)
        {
            if (settings == null) throw new ArgumentNullException("settings");
            this.settings = settings;
            attributeTypes = ReadAttributeTypes(settings);
        }

        /// <summary>Lives as long as the server: no lease.</summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public bool IsAlive()
        {
            return true;
        }

        public ScoringValues GetScoringValues()
        {
            return scoring;
        }

        /// <summary>The languages of the settings and of every stored sentence and term, by id.</summary>
        public Language[] GetAvailableLanguages(bool ForceUpdate)
        {
            SortedSet<int> ids = new SortedSet<int>(settings.Languages);
            lock (sync)
            {
                foreach (StoredPair pair in pairs)
                {
                    ids.Add(pair.SrcLangID);
                    ids.Add(pair.TgtLangID);
                }
                foreach (StoredLemma lemma in lemmas.Values)
                {
                    ids.Add(lemma.LangID);
                }
            }
            List<Language> languages = new List<Language>();
            foreach (int id in ids)
            {
                string displayName = "", nativeName = "";
                try
                {
                    CultureInfo culture = CultureInfo.GetCultureInfo(id);
                    displayName = culture.EnglishName;
                    nativeName = culture.NativeName;
                }
                catch (ArgumentException)
                {
                    // An id without a culture on this machine keeps empty names.
                }
                languages.Add(new Language(id, displayName, nativeName));
            }
            return languages.ToArray();
        }

        /// <summary>Always refuses: the stand-in has no licence service behind it.</summary>
        public FloatingLicenseResult RequestFloatingLicense(FloatingLicenseInfo FloatingLicenseInfo)
        {
            return new FloatingLicenseResult { CanRequestFloatingLicense = false, LicenseCode = "", LicenseServiceURL = "" };
        }

        #region Translation memory

        public MemoryResult AddTranslationPair(TranslationPair TranslationPair)
        {
            if (TranslationPair == null)
            {
                return Failed("No translation pair was sent.");
            }
            if (string.IsNullOrEmpty(TranslationPair.SrcSentence) || string.IsNullOrEmpty(TranslationPair.TgtSentence))
            {
                return Failed("The source and the target sentence must not be empty.");
            }
            lock (sync)
            {
                return AddPair(TranslationPair);
            }
        }

        /// <summary>
        /// Adds each pair as AddTranslationPair does, with the project's settings (client, subject,
        /// project, duplicates), reporting progress per pair. AddPairsResult carries no per-pair data.
        /// </summary>
        public AddPairsResult AddTranslationPairs(ProjectTranslationPairs Pairs)
        {
            int count = Pairs == null ? 0 : Pairs.Count();
            for (int i = 0; i < count; i++)
            {
                if (Pairs.Pairs[i] != null)
                {
                    AddTranslationPair(Pairs.GetTranslationPair(i));
                }
                Report(i + 1, count);
            }
            if (count == 0) Report(0, 0);
            return new AddPairsResult();
        }

        /// <summary>AutoSearchInfo carries no criteria, so there is nothing to search by: an empty AutoSearchResult.</summary>
        public AutoSearchResult AutoSearch(AutoSearchInfo AutoSearchInfo)
        {
            return new AutoSearchResult();
        }

        public MemoryResult UpdateSentence(SentenceInfo Sentence)
        {
            if (Sentence == null)
            {
                return Failed("No sentence was sent.");
            }
            if (string.IsNullOrEmpty(Sentence.NewSentence))
            {
                return Failed("The new sentence must not be empty.");
            }
            lock (sync)
            {
                string error;
                StoredPair pair;
                bool source;
                if (!FindSentence(Sentence, out pair, out source, out error))
                {
                    return Failed(error);
                }
                MemoryResult result = new MemoryResult(MemoryOperationResults.NoChanges) { TranslationID = pair.Id };
                if ((source ? pair.Src : pair.Tgt) != Sentence.NewSentence)
                {
                    if (source)
                    {
                        pair.Src = Sentence.NewSentence;
                        pair.SrcDate = DateTime.Now;
                    }
                    else
                    {
                        pair.Tgt = Sentence.NewSentence;
                        pair.TgtDate = DateTime.Now;
                    }
                    result.OperationResult = MemoryOperationResults.Updated |
                        (source ? MemoryOperationResults.SrcUpdated : MemoryOperationResults.TgtUpdated);
                }
                return result;
            }
        }

        /// <summary>Deletes the translation that holds the sentence: a pair without one of its sentences is no pair.</summary>
        public MemoryResult DeleteSentence(SentenceInfo Sentence)
        {
            if (Sentence == null)
            {
                return Failed("No sentence was sent.");
            }
            lock (sync)
            {
                string error;
                StoredPair pair;
                bool source;
                if (!FindSentence(Sentence, out pair, out source, out error))
                {
                    return Failed(error);
                }
                pairs.Remove(pair);
                return new MemoryResult(MemoryOperationResults.Deleted) { TranslationID = pair.Id };
            }
        }

        private MemoryResult AddPair(TranslationPair pair)
        {
            List<StoredPair> sameSource = pairs.FindAll(p => p.SrcLangID == pair.SrcLangID && p.TgtLangID == pair.TgtLangID && p.Src == pair.SrcSentence);
            StoredPair same = sameSource.Find(p => p.Tgt == pair.TgtSentence);
            if (!pair.AllowDuplicates && same != null)
            {
                return new MemoryResult(MemoryOperationResults.NoChanges) { TranslationID = same.Id };
            }
            if (!pair.AllowDuplicates && sameSource.Count > 0)
            {
                // Without duplicates a source keeps one translation: the new target replaces the old.
                StoredPair existing = sameSource[0];
                existing.Tgt = pair.TgtSentence;
                existing.TgtDate = DateOr(pair.TgtDateStamp);
                existing.TgtUser = pair.TgtUserNick ?? "";
                return new MemoryResult(MemoryOperationResults.TgtUpdated | MemoryOperationResults.TranslationUpdated) { TranslationID = existing.Id };
            }
            MemoryOperationResults flags = MemoryOperationResults.TranslationAdded;
            if (!IsStored(pair.SrcLangID, pair.SrcSentence)) flags |= MemoryOperationResults.SrcAdded;
            if (!IsStored(pair.TgtLangID, pair.TgtSentence)) flags |= MemoryOperationResults.TgtAdded;
            if (same != null) flags |= MemoryOperationResults.DuplicatePairAdded;
            StoredPair stored = new StoredPair
            {
                Id = ++lastTranslationId,
                SrcLangID = pair.SrcLangID,
                TgtLangID = pair.TgtLangID,
                Src = pair.SrcSentence,
                Tgt = pair.TgtSentence,
                SrcDate = DateOr(pair.SrcDateStamp),
                TgtDate = DateOr(pair.TgtDateStamp),
                SrcUser = pair.SrcUserNick ?? "",
                TgtUser = pair.TgtUserNick ?? "",
                Client = pair.Client ?? "",
                Subject = pair.Subject ?? "",
                IsSrcSrc = pair.IsSrcSrc,
                IsTgtSrc = pair.IsTgtSrc,
                PrjID = pair.PrjID,
                PrjTitle = pair.PrjTitle ?? "",
                FileID = pair.FileID,
                Filename = pair.Filename ?? "",
                RowID = pair.RowID ?? "",
            };
            pairs.Add(stored);
            return new MemoryResult(flags) { TranslationID = stored.Id };
        }

        private bool IsStored(int langId, string sentence)
        {
            return pairs.Exists(p => (p.SrcLangID == langId && p.Src == sentence) || (p.TgtLangID == langId && p.Tgt == sentence));
        }

        /// <summary>The sentence of a translation in a language: the exact language id first, then the primary language.</summary>
        private bool FindSentence(SentenceInfo sentence, out StoredPair pair, out bool source, out string error)
        {
            pair = pairs.Find(p => p.Id == sentence.TranslationID);
            source = false;
            error = null;
            if (pair == null)
            {
                error = "No translation has the id " + sentence.TranslationID + ".";
                return false;
            }
            if (pair.SrcLangID == sentence.LangID || pair.TgtLangID == sentence.LangID)
            {
                source = pair.SrcLangID == sentence.LangID;
                return true;
            }
            if (SameLanguage(pair.SrcLangID, sentence.LangID) || SameLanguage(pair.TgtLangID, sentence.LangID))
            {
                source = SameLanguage(pair.SrcLangID, sentence.LangID);
                return true;
            }
            error = "Translation " + sentence.TranslationID + " has no sentence in language " + sentence.LangID + ".";
            return false;
        }

        private static MemoryResult Failed(string error)
        {
            return new MemoryResult(MemoryOperationResults.Failure) { ErrorDescription = error };
        }

        private static DateTime DateOr(DateTime date)
        {
            return date == default(DateTime) ? DateTime.Now : date;
        }

        #endregion

        #region Scan and lookup

        /// <summary>
        /// Scores the sentence against the stored pairs of its language pair: 100 when equal, 100 less
        /// the capitalization penalty when equal but for case, else by the edit distance (at most 99).
        /// </summary>
        public ScanResult Scan(ScanInfo ScanInfo)
        {
            ScanResult result = new ScanResult();
            if (ScanInfo == null || string.IsNullOrEmpty(ScanInfo.SrcSentence))
            {
                return result;
            }
            List<KeyValuePair<double, StoredPair>> found = new List<KeyValuePair<double, StoredPair>>();
            lock (sync)
            {
                foreach (StoredPair pair in pairs)
                {
                    if (!SameLanguage(pair.SrcLangID, ScanInfo.SrcLangID) || !SameLanguage(pair.TgtLangID, ScanInfo.TgtLangID))
                    {
                        continue;
                    }
                    double score = SentenceScore(ScanInfo.SrcSentence, pair.Src);
                    if ((ScanInfo.FindExactOnly && score < 100) || score < ScanInfo.MinScore)
                    {
                        continue;
                    }
                    found.Add(new KeyValuePair<double, StoredPair>(score, pair.Copy()));
                }
            }
            result.Matches = Order(found, ScanInfo.MatchSortOption, p => p.TgtDate, p => p.Id)
                .Select(f => ToScanMatch(f.Value, f.Key, ScanInfo))
                .ToArray();
            return result;
        }

        /// <summary>
        /// Looks a word or phrase up in the stored terms (100 when equal but for case; fuzzy terms by
        /// the edit distance when AllowFuzzyTerms is set and ExactOnly is not) and in the stored
        /// sentences that contain it as whole words (the alternate lookup scores).
        /// </summary>
        public LookupResult Lookup(LookupInfo LookupInfo)
        {
            LookupResult result = new LookupResult();
            if (LookupInfo == null || string.IsNullOrEmpty(LookupInfo.Lemma) || LookupInfo.Lemma.Trim().Length == 0)
            {
                return result;
            }
            string term = LookupInfo.Lemma.Trim();
            List<KeyValuePair<double, TerminologyPair>> found = new List<KeyValuePair<double, TerminologyPair>>();
            lock (sync)
            {
                foreach (StoredRelation relation in relations)
                {
                    StoredLemma first = lemmas[relation.SrcLemmaID], second = lemmas[relation.TgtLemmaID];
                    if (!SameLanguage(first.LangID, LookupInfo.SrcLangID) || !SameLanguage(second.LangID, LookupInfo.TgtLangID))
                    {
                        // A term relation holds both ways.
                        StoredLemma swap = first;
                        first = second;
                        second = swap;
                        if (!SameLanguage(first.LangID, LookupInfo.SrcLangID) || !SameLanguage(second.LangID, LookupInfo.TgtLangID))
                        {
                            continue;
                        }
                    }
                    double score = string.Equals(first.Text, term, StringComparison.OrdinalIgnoreCase) ? 100 : FuzzyScore(first.Text, term);
                    if ((score < 100 && (LookupInfo.ExactOnly || !LookupInfo.AllowFuzzyTerms)) || score < LookupInfo.MinScore)
                    {
                        continue;
                    }
                    found.Add(new KeyValuePair<double, TerminologyPair>(score, ToTerminologyPair(relation, first, second, LookupInfo.IncludeFileAndProjectNames)));
                }
                foreach (StoredPair pair in pairs)
                {
                    if (!SameLanguage(pair.SrcLangID, LookupInfo.SrcLangID) || !SameLanguage(pair.TgtLangID, LookupInfo.TgtLangID) || !ContainsWords(pair.Src, term))
                    {
                        continue;
                    }
                    double score = string.Equals(pair.Src.Trim(), term, StringComparison.OrdinalIgnoreCase)
                        ? scoring.AlternateLookupExactScore : scoring.AlternateLookupScore;
                    if ((LookupInfo.ExactOnly && score < 100) || score < LookupInfo.MinScore)
                    {
                        continue;
                    }
                    found.Add(new KeyValuePair<double, TerminologyPair>(score, ToTerminologyPair(pair, LookupInfo.IncludeFileAndProjectNames)));
                }
            }
            result.Matches = Order(found, LookupInfo.MatchSortOption, p => p.DateStamp, p => p.RelationID)
                .Select(f => new LookupMatch { Score = f.Key, Pair = f.Value })
                .ToArray();
            return result;
        }

        public BatchScanResult BatchScan(BatchScanInfo BatchScanInfo)
        {
            int count = BatchScanInfo == null ? 0 : BatchScanInfo.Count();
            ScanResult[] results = new ScanResult[count];
            for (int i = 0; i < count; i++)
            {
                results[i] = Scan(BatchScanInfo.ScanInfos[i] == null ? null : BatchScanInfo.GetScanInfo(i));
                Report(i + 1, count);
            }
            if (count == 0) Report(0, 0);
            return new BatchScanResult { ScanResults = results };
        }

        public BatchLookupResult BatchLookup(BatchLookupInfo BatchLookupInfo)
        {
            int count = BatchLookupInfo == null ? 0 : BatchLookupInfo.Count();
            LookupResult[] results = new LookupResult[count];
            for (int i = 0; i < count; i++)
            {
                results[i] = Lookup(BatchLookupInfo.LookupInfos[i] == null ? null : BatchLookupInfo.GetLookupInfo(i));
                Report(i + 1, count);
            }
            if (count == 0) Report(0, 0);
            return new BatchLookupResult { LookupResults = results };
        }

        /// <summary>Highest score first; equal scores by the sort option: newer or older first, or in the order stored.</summary>
        private static IEnumerable<KeyValuePair<double, T>> Order<T>(List<KeyValuePair<double, T>> found, MatchSortOption option, Func<T, DateTime> date, Func<T, int> id)
        {
            IOrderedEnumerable<KeyValuePair<double, T>> ordered = found.OrderByDescending(f => f.Key);
            switch (option)
            {
                case MatchSortOption.PreferOlder:
                    return ordered.ThenBy(f => date(f.Value)).ThenBy(f => id(f.Value));
                case MatchSortOption.PrjDBOrder:
                    return ordered.ThenBy(f => id(f.Value));
                default:
                    return ordered.ThenByDescending(f => date(f.Value)).ThenByDescending(f => id(f.Value));
            }
        }

        private double SentenceScore(string sought, string stored)
        {
            if (sought == stored)
            {
                return 100;
            }
            if (string.Equals(sought, stored, StringComparison.OrdinalIgnoreCase))
            {
                return Math.Round(100 - 100 * scoring.CapitalizationMismatchPenalty, 2);
            }
            return FuzzyScore(sought, stored);
        }

        /// <summary>100 times the share of characters an edit does not touch (case ignored), at most 99.</summary>
        internal static double FuzzyScore(string a, string b)
        {
            a = a.ToLowerInvariant();
            b = b.ToLowerInvariant();
            int longer = Math.Max(a.Length, b.Length);
            if (longer == 0)
            {
                return 100;
            }
            double score = Math.Floor(100.0 * (longer - EditDistance(a, b)) / longer);
            return Math.Max(0, Math.Min(99, score));
        }

        internal static int EditDistance(string a, string b)
        {
            int[] previous = new int[b.Length + 1], current = new int[b.Length + 1];
            for (int j = 0; j <= b.Length; j++) previous[j] = j;
            for (int i = 1; i <= a.Length; i++)
            {
                current[0] = i;
                for (int j = 1; j <= b.Length; j++)
                {
                    int change = a[i - 1] == b[j - 1] ? 0 : 1;
                    current[j] = Math.Min(Math.Min(current[j - 1] + 1, previous[j] + 1), previous[j - 1] + change);
                }
                int[] swap = previous;
                previous = current;
                current = swap;
            }
            return previous[b.Length];
        }

        private static bool ContainsWords(string sentence, string phrase)
        {
            int at = 0;
            while ((at = sentence.IndexOf(phrase, at, StringComparison.OrdinalIgnoreCase)) >= 0)
            {
                int end = at + phrase.Length;
                if ((at == 0 || !char.IsLetterOrDigit(sentence[at - 1])) && (end == sentence.Length || !char.IsLetterOrDigit(sentence[end])))
                {
                    return true;
                }
                at++;
            }
            return false;
        }

        private static bool SameLanguage(int a, int b)
        {
            return a == b || Language.GetPrimaryLangID(a) == Language.GetPrimaryLangID(b);
        }

        private ScanMatch ToScanMatch(StoredPair pair, double score, ScanInfo info)
        {
            return new ScanMatch
            {
                Score = score,
                SrcTranslationID = pair.Id,
                TgtTranslationID = pair.Id,
                SrcSentence = pair.Src,
                SrcFound = pair.Src,
                SrcSought = info.SrcSentence,
                TgtSentence = pair.Tgt,
                TgtFound = pair.Tgt,
                TgtProposed = pair.Tgt,
                SrcPrimaryLangID = (short)Language.GetPrimaryLangID(pair.SrcLangID),
                SrcSubLangID = (short)Language.GetSubLangID(pair.SrcLangID),
                TgtPrimaryLangID = (short)Language.GetPrimaryLangID(pair.TgtLangID),
                TgtSubLangID = (short)Language.GetSubLangID(pair.TgtLangID),
                SrcDateStamp = pair.SrcDate,
                TgtDateStamp = pair.TgtDate,
                SrcUserNick = pair.SrcUser,
                TgtUserNick = pair.TgtUser,
                Client = pair.Client,
                Subject = pair.Subject,
                IsSrcSrc = pair.IsSrcSrc,
                IsTgtSrc = pair.IsTgtSrc,
                IsFoundAsWholeMdbSentence = true,
                PrjID = pair.PrjID,
                PrjFileID = pair.FileID,
                PrjRowID = pair.RowID,
                PrjTitle = info.IncludeFileAndProjectNames ? pair.PrjTitle : "",
                PrjFileName = info.IncludeFileAndProjectNames ? pair.Filename : "",
            };
        }

        /// <summary>A sentence found by a lookup, as the pair of its source and target sentence.</summary>
        private static TerminologyPair ToTerminologyPair(StoredPair pair, bool names)
        {
            return new TerminologyPair
            {
                RelationToken = "translation",
                DateStamp = pair.TgtDate,
                UserNick = pair.TgtUser,
                SrcLemma = SentenceLemma(pair, pair.SrcLangID, pair.Src, true, names),
                TgtLemma = SentenceLemma(pair, pair.TgtLangID, pair.Tgt, false, names),
            };
        }

        private static Lemma SentenceLemma(StoredPair pair, int langId, string text, bool source, bool names)
        {
            return new Lemma
            {
                Lemma = text,
                PrimaryLang = Language.GetPrimaryLangID(langId),
                SubLang = Language.GetSubLangID(langId),
                IsSource = source,
                PrjID = pair.PrjID,
                FileID = pair.FileID,
                PrjTitle = names ? pair.PrjTitle : "",
                PrjFilename = names ? pair.Filename : "",
            };
        }

        #endregion

        private static void Report(int done, int total)
        {
            Action<short> sink = ProgressSink;
            if (sink == null)
            {
                return;
            }
            try
            {
                sink((short)(total == 0 ? 100 : done * 100 / total));
            }
            catch (Exception)
            {
                // Progress is a notice to the caller; a failed notice does not stop the work.
            }
        }

        private sealed class StoredPair
        {
            public int Id, SrcLangID, TgtLangID, PrjID, FileID;
            public string Src, Tgt, SrcUser, TgtUser, Client, Subject, PrjTitle, Filename, RowID;
            public DateTime SrcDate, TgtDate;
            public bool IsSrcSrc, IsTgtSrc;

            public StoredPair Copy()
            {
                return (StoredPair)MemberwiseClone();
            }
        }
    }
}
