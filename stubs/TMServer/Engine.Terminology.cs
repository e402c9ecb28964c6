// Stands in for the TM server (TEAMserver): the engine's terminology, lemmas related by tokens
// ("translation" unless the pair names another), and the attribute types from the settings.
using System;
using System.Collections.Generic;
using System.Linq;
using Dranoto.TMServer.Base;

namespace TMServer
{
    public partial class Engine
    {
        private readonly TerminologyAttributeTypeDictionary attributeTypes;
        private readonly Dictionary<int, StoredLemma> lemmas = new Dictionary<int, StoredLemma>();
        private readonly List<StoredRelation> relations = new List<StoredRelation>();
        private readonly Dictionary<string, int> relationTypes = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase) { { "translation", 1 } };
        private int lastLemmaId;
        private int lastRelationId;

        public TerminologyAttributeTypeDictionary GetTerminologyAttributeTypes(bool ForceUpdate)
        {
            return attributeTypes;
        }

        /// <summary>
        /// Stores the relation between the two lemmas, each found by language and text (or added), and
        /// answers their ids. Attribute tokens outside the settings' types are refused.
        /// </summary>
        public TerminologyResult AddTerminology(TerminologyPair Pair)
        {
            if (Pair == null || Pair.SrcLemma == null || Pair.TgtLemma == null
                || string.IsNullOrEmpty(Pair.SrcLemma.Lemma) || string.IsNullOrEmpty(Pair.TgtLemma.Lemma))
            {
                return TermFailed("A term pair needs a source and a target lemma with text.");
            }
            if (Pair.SrcLemma.LangID == Pair.TgtLemma.LangID && string.Equals(Pair.SrcLemma.Lemma, Pair.TgtLemma.Lemma, StringComparison.OrdinalIgnoreCase))
            {
                return TermFailed("A lemma cannot be related to itself.");
            }
            string unknown = UnknownToken(Pair.SrcLemma) ?? UnknownToken(Pair.TgtLemma);
            if (unknown != null)
            {
                return new TerminologyResult
                {
                    OperationResult = TerminologyOperationResults.InvalidAttributeToken,
                    ErrorDescription = "The attribute token '" + unknown + "' is not one of the server's terminology attribute types.",
                };
            }
            string token = string.IsNullOrEmpty(Pair.RelationToken) ? "translation" : Pair.RelationToken;
            lock (sync)
            {
                StoredLemma source = FindOrAddLemma(Pair.SrcLemma);
                StoredLemma target = FindOrAddLemma(Pair.TgtLemma);
                StoredRelation relation = relations.Find(r => string.Equals(r.Token, token, StringComparison.OrdinalIgnoreCase)
                    && ((r.SrcLemmaID == source.Id && r.TgtLemmaID == target.Id) || (r.SrcLemmaID == target.Id && r.TgtLemmaID == source.Id)));
                if (relation == null)
                {
                    int typeId;
                    if (!relationTypes.TryGetValue(token, out typeId))
                    {
                        typeId = relationTypes.Count + 1;
                        relationTypes.Add(token, typeId);
                    }
                    relation = new StoredRelation
                    {
                        Id = ++lastRelationId,
                        Token = token,
                        TypeId = typeId,
                        SrcLemmaID = source.Id,
                        TgtLemmaID = target.Id,
                        Date = DateOr(Pair.DateStamp),
                        UserNick = Pair.UserNick ?? "",
                    };
                    relations.Add(relation);
                }
                return new TerminologyResult { RelationID = relation.Id, SrcLemmaID = source.Id, TgtLemmaID = target.Id };
            }
        }

        /// <summary>Deletes the relations between the two lemmas (either way round), then the lemmas left without one.</summary>
        public TerminologyResult DeleteRelation(RelationInfo Relation)
        {
            if (Relation == null)
            {
                return TermFailed("No relation was sent.");
            }
            lock (sync)
            {
                int deleted = relations.RemoveAll(r => (r.SrcLemmaID == Relation.Lemma1Id && r.TgtLemmaID == Relation.Lemma2Id)
                    || (r.SrcLemmaID == Relation.Lemma2Id && r.TgtLemmaID == Relation.Lemma1Id));
                TerminologyResult result = deleted == 0
                    ? TermFailed("No relation joins the lemmas " + Relation.Lemma1Id + " and " + Relation.Lemma2Id + ".")
                    : new TerminologyResult();
                result.SrcLemmaID = Relation.Lemma1Id;
                result.TgtLemmaID = Relation.Lemma2Id;
                result.SetDeletedRelationsCount(deleted);
                foreach (int id in new[] { Relation.Lemma1Id, Relation.Lemma2Id })
                {
                    if (!relations.Exists(r => r.SrcLemmaID == id || r.TgtLemmaID == id))
                    {
                        lemmas.Remove(id);
                    }
                }
                return result;
            }
        }

        public TerminologyResult UpdateLemma(LemmaInfo Lemma)
        {
            if (Lemma == null || string.IsNullOrEmpty(Lemma.NewLemma))
            {
                return TermFailed("A lemma update needs the new text.");
            }
            lock (sync)
            {
                StoredLemma stored;
                if (!lemmas.TryGetValue(Lemma.LemmaID, out stored))
                {
                    return TermFailed("No lemma has the id " + Lemma.LemmaID + ".");
                }
                if (lemmas.Values.Any(l => l.Id != stored.Id && l.LangID == stored.LangID && string.Equals(l.Text, Lemma.NewLemma, StringComparison.OrdinalIgnoreCase)))
                {
                    return TermFailed("Another lemma of the language already reads '" + Lemma.NewLemma + "'.");
                }
                stored.Text = Lemma.NewLemma;
                return new TerminologyResult { SrcLemmaID = stored.Id };
            }
        }

        private static TerminologyResult TermFailed(string error)
        {
            return new TerminologyResult { OperationResult = TerminologyOperationResults.Failure, ErrorDescription = error };
        }

        private string UnknownToken(Lemma lemma)
        {
            if (lemma.Attributes == null)
            {
                return null;
            }
            foreach (LemmaAttribute attribute in lemma.Attributes.Values)
            {
                if (attribute.AttributeToken == null || !attributeTypes.Exists(attribute.AttributeToken))
                {
                    return attribute.AttributeToken ?? "";
                }
            }
            return null;
        }

        /// <summary>The stored lemma of the same language and text (case ignored), given new attributes; else a new one.</summary>
        private StoredLemma FindOrAddLemma(Lemma lemma)
        {
            StoredLemma stored = lemmas.Values.FirstOrDefault(l => l.LangID == lemma.LangID && string.Equals(l.Text, lemma.Lemma, StringComparison.OrdinalIgnoreCase));
            if (stored == null)
            {
                stored = new StoredLemma
                {
                    Id = ++lastLemmaId,
                    LangID = lemma.LangID,
                    Text = lemma.Lemma,
                    IsSource = lemma.IsSource,
                    IsChecked = lemma.IsChecked,
                    PrjID = lemma.PrjID,
                    FileID = lemma.FileID,
                    PrjTitle = lemma.PrjTitle ?? "",
                    PrjFilename = lemma.PrjFilename ?? "",
                };
                lemmas.Add(stored.Id, stored);
            }
            if (lemma.Attributes != null)
            {
                foreach (LemmaAttribute attribute in lemma.Attributes.Values)
                {
                    stored.Attributes[attribute.AttributeToken] = attribute;
                }
            }
            return stored;
        }

        private static TerminologyPair ToTerminologyPair(StoredRelation relation, StoredLemma source, StoredLemma target, bool names)
        {
            return new TerminologyPair
            {
                RelationID = relation.Id,
                RelationToken = relation.Token,
                RelationTypeID = relation.TypeId,
                DateStamp = relation.Date,
                UserNick = relation.UserNick,
                SrcLemma = source.ToLemma(names),
                TgtLemma = target.ToLemma(names),
            };
        }

        /// <summary>token:name:datatype[:category|category...] entries, separated by ';'.</summary>
        private static TerminologyAttributeTypeDictionary ReadAttributeTypes(Settings settings)
        {
            TerminologyAttributeTypeDictionary types = new TerminologyAttributeTypeDictionary();
            int id = 0;
            foreach (string entry in Settings.Split(settings.Get(Settings.TerminologyAttributeTypesKey), ';'))
            {
                string[] parts = entry.Split(':');
                TerminologyAttributeType type = new TerminologyAttributeType
                {
                    ID = ++id,
                    Token = parts[0].Trim(),
                    Name = parts.Length > 1 ? parts[1].Trim() : parts[0].Trim(),
                    DataType = parts.Length > 2 ? (AttributeDataType)Enum.Parse(typeof(AttributeDataType), parts[2].Trim(), true) : AttributeDataType.String,
                };
                int category = 0;
                type.CategoryValues = (parts.Length > 3 ? Settings.Split(parts[3], '|') : Enumerable.Empty<string>())
                    .Select(value => new Category { CategoryID = id * 100 + ++category, Name = value, Token = value, AttributeType = type })
                    .ToArray();
                types.Add(type);
            }
            return types;
        }

        private sealed class StoredLemma
        {
            public int Id, LangID, PrjID, FileID;
            public string Text, PrjTitle, PrjFilename;
            public bool IsSource, IsChecked;
            public readonly Dictionary<string, LemmaAttribute> Attributes = new Dictionary<string, LemmaAttribute>();

            public Lemma ToLemma(bool names)
            {
                Lemma lemma = new Lemma
                {
                    Id = Id,
                    Lemma = Text,
                    PrimaryLang = Language.GetPrimaryLangID(LangID),
                    SubLang = Language.GetSubLangID(LangID),
                    IsSource = IsSource,
                    IsChecked = IsChecked,
                    PrjID = PrjID,
                    FileID = FileID,
                    PrjTitle = names ? PrjTitle : "",
                    PrjFilename = names ? PrjFilename : "",
                };
                foreach (LemmaAttribute attribute in Attributes.Values)
                {
                    lemma.Attributes.Add(attribute);
                }
                return lemma;
            }
        }

        private sealed class StoredRelation
        {
            public int Id, TypeId, SrcLemmaID, TgtLemmaID;
            public string Token, UserNick;
            public DateTime Date;
        }
    }
}
