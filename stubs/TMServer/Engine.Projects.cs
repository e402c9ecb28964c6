// Stands in for the TM server (TEAMserver): the engine's projects and project packages. It stores
// what UpdateProject and UpdateProjectPackage are sent, by the actions they name, and answers with
// the flags of what changed (Failure, with the reasons, for what it could not apply).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Dranoto.TMServer.Base;
using Dranoto.TMServer.Design;

namespace TMServer
{
    public partial class Engine
    {
        private readonly Dictionary<int, StoredProject> projects = new Dictionary<int, StoredProject>();
        private readonly Dictionary<int, StoredPackage> packages = new Dictionary<int, StoredPackage>();
        private int lastProjectId;
        private int lastPackageId;

        /// <summary>
        /// Adds, updates or deletes the project (a PrjID of 0 or less gets the next free id on Add),
        /// then applies the actions on its languages, files, sentences and translations.
        /// </summary>
        public ProjectResult UpdateProject(ProjectInfo ProjectInfo)
        {
            if (ProjectInfo == null || ProjectInfo.Project == null)
            {
                return ProjectFailed("No project was sent.");
            }
            Project sent = ProjectInfo.Project;
            lock (sync)
            {
                StoredProject project;
                projects.TryGetValue(sent.PrjID, out project);
                ProjectOperationResults flags = ProjectOperationResults.NoChanges;
                switch (ProjectInfo.ProjectAction)
                {
                    case ProjectInfoActions.Add:
                        if (project != null)
                        {
                            return ProjectFailed("A project with the id " + sent.PrjID + " exists already.");
                        }
                        sent.PrjID = sent.PrjID > 0 ? sent.PrjID : lastProjectId + 1;
                        lastProjectId = Math.Max(lastProjectId, sent.PrjID);
                        project = new StoredProject { Project = sent };
                        projects.Add(sent.PrjID, project);
                        flags |= ProjectOperationResults.ProjectAdded;
                        break;
                    case ProjectInfoActions.Delete:
                        if (project == null || !projects.Remove(sent.PrjID))
                        {
                            return ProjectFailed(NoProject(sent.PrjID));
                        }
                        foreach (int id in packages.Where(p => p.Value.Package.PrjID == sent.PrjID).Select(p => p.Key).ToList())
                        {
                            packages.Remove(id);
                        }
                        return new ProjectResult { OperationResult = ProjectOperationResults.ProjectDeleted };
                    case ProjectInfoActions.Update:
                        if (project == null)
                        {
                            return ProjectFailed(NoProject(sent.PrjID));
                        }
                        project.Project = sent;
                        flags |= ProjectOperationResults.ProjectUpdated;
                        break;
                    default:
                        if (project == null)
                        {
                            return ProjectFailed(NoProject(sent.PrjID));
                        }
                        break;
                }
                List<string> errors = new List<string>();
                flags |= Flag(Apply(project.Languages, ProjectInfo.Languages, l => Key(l.LangID), ProjectInfo.LanguagesAction, "Language", errors),
                    ProjectOperationResults.LanguagesAdded, ProjectOperationResults.LanguagesDeleted, ProjectOperationResults.LanguagesUpdated);
                flags |= Flag(Apply(project.Files, ProjectInfo.Files, f => Key(f.FileID), ProjectInfo.FilesAction, "File", errors),
                    ProjectOperationResults.FilesAdded, ProjectOperationResults.FilesDeleted, ProjectOperationResults.FilesUpdated);
                flags |= Flag(Apply(project.Sentences, ProjectInfo.Sentences, s => Key(s.FileID) + "/" + s.RowID, ProjectInfo.SentencesAction, "Sentence", errors),
                    ProjectOperationResults.SentencesAdded, ProjectOperationResults.SentencesDeleted, ProjectOperationResults.SentencesUpdated);
                flags |= Flag(Apply(project.Translations, ProjectInfo.Translations, t => Key(t.FileID) + "/" + t.RowID + "/" + Key(t.LangID), ProjectInfo.TranslationsAction, "Translation", errors),
                    ProjectOperationResults.TranslationsAdded, ProjectOperationResults.TranslationsDeleted, ProjectOperationResults.TranslationsUpdated);
                if (errors.Count > 0)
                {
                    flags |= ProjectOperationResults.Failure;
                }
                return new ProjectResult { OperationResult = flags, ErrorDescription = string.Join(" ", errors) };
            }
        }

        /// <summary>
        /// Adds, updates or deletes the package (of a stored project; a PackageID of 0 or less gets the
        /// next free id on Add), then applies the actions on its task file and reference files.
        /// </summary>
        public ProjectPackageResult UpdateProjectPackage(ProjectPackageInfo ProjectPackageInfo)
        {
            if (ProjectPackageInfo == null)
            {
                return PackageFailed("No project package was sent.");
            }
            ProjectPackage sent = ProjectPackageInfo.Package;
            IProjectPackageReferenceFile[] referenceFiles = ProjectPackageInfo.ReferenceFiles;
            int packageId = sent != null ? sent.PackageID
                : referenceFiles != null && referenceFiles.Length > 0 && referenceFiles[0] != null ? referenceFiles[0].PackageID : 0;
            lock (sync)
            {
                StoredPackage package;
                packages.TryGetValue(packageId, out package);
                ProjectPackageOperationResults flags = ProjectPackageOperationResults.NoChanges;
                if (sent != null)
                {
                    switch (ProjectPackageInfo.PackageAction)
                    {
                        case ProjectInfoActions.Add:
                            if (!projects.ContainsKey(sent.PrjID))
                            {
                                return PackageFailed(NoProject(sent.PrjID));
                            }
                            if (package != null)
                            {
                                return PackageFailed("A project package with the id " + packageId + " exists already.");
                            }
                            sent.PackageID = sent.PackageID > 0 ? sent.PackageID : lastPackageId + 1;
                            lastPackageId = Math.Max(lastPackageId, sent.PackageID);
                            package = new StoredPackage { Package = sent };
                            packages.Add(sent.PackageID, package);
                            flags |= ProjectPackageOperationResults.PackageAdded;
                            break;
                        case ProjectInfoActions.Delete:
                            if (package == null || !packages.Remove(packageId))
                            {
                                return PackageFailed(NoPackage(packageId));
                            }
                            return new ProjectPackageResult { OperationResult = ProjectPackageOperationResults.PackageDeleted };
                        case ProjectInfoActions.Update:
                            if (package == null)
                            {
                                return PackageFailed(NoPackage(packageId));
                            }
                            package.Package = sent;
                            flags |= ProjectPackageOperationResults.PackageUpdated;
                            break;
                    }
                }
                bool filesToDo = ProjectPackageInfo.TaskFileAction != ProjectInfoActions.NoChanges || ProjectPackageInfo.ReferenceFilesAction != ProjectInfoActions.NoChanges;
                if (package == null)
                {
                    return filesToDo ? PackageFailed(NoPackage(packageId)) : new ProjectPackageResult { OperationResult = flags };
                }
                List<string> errors = new List<string>();
                ProjectPackageTaskFile[] taskFiles = ProjectPackageInfo.TaskFile == null ? null : new[] { ProjectPackageInfo.TaskFile };
                flags |= Flag(Apply(package.TaskFiles, taskFiles, f => Key(f.FileID), ProjectPackageInfo.TaskFileAction, "Task file", errors),
                    ProjectPackageOperationResults.TaskFileAdded, ProjectPackageOperationResults.TaskFileDeleted, ProjectPackageOperationResults.TaskFileUpdated);
                flags |= Flag(Apply(package.ReferenceFiles, referenceFiles, f => Key(f.FileID), ProjectPackageInfo.ReferenceFilesAction, "Reference file", errors),
                    ProjectPackageOperationResults.ReferenceFilesAdded, ProjectPackageOperationResults.ReferenceFilesDeleted, ProjectPackageOperationResults.ReferenceFilesUpdated);
                if (errors.Count > 0)
                {
                    flags |= ProjectPackageOperationResults.Failure;
                }
                return new ProjectPackageResult { OperationResult = flags, ErrorDescription = string.Join(" ", errors) };
            }
        }

        /// <summary>Applies one action to the items of one kind, by key; answers the action when it changed something.</summary>
        private static ProjectInfoActions Apply<T>(Dictionary<string, T> store, T[] items, Func<T, string> key, ProjectInfoActions action, string what, List<string> errors)
            where T : class
        {
            bool changed = false;
            if (items == null || action == ProjectInfoActions.NoChanges)
            {
                return ProjectInfoActions.NoChanges;
            }
            foreach (T item in items.Where(i => i != null))
            {
                string k = key(item);
                bool known = store.ContainsKey(k);
                if (action == ProjectInfoActions.Add ? known : !known)
                {
                    errors.Add(what + " " + k + (known ? " exists already." : " is not there."));
                    continue;
                }
                if (action == ProjectInfoActions.Delete)
                {
                    store.Remove(k);
                }
                else
                {
                    store[k] = item;
                }
                changed = true;
            }
            return changed ? action : ProjectInfoActions.NoChanges;
        }

        private static TFlags Flag<TFlags>(ProjectInfoActions done, TFlags added, TFlags deleted, TFlags updated) where TFlags : struct
        {
            switch (done)
            {
                case ProjectInfoActions.Add: return added;
                case ProjectInfoActions.Delete: return deleted;
                case ProjectInfoActions.Update: return updated;
                default: return default(TFlags);
            }
        }

        private static string Key(int id)
        {
            return id.ToString(CultureInfo.InvariantCulture);
        }

        private static string NoProject(int id)
        {
            return "No project has the id " + id + ".";
        }

        private static string NoPackage(int id)
        {
            return "No project package has the id " + id + ".";
        }

        private static ProjectResult ProjectFailed(string error)
        {
            return new ProjectResult { OperationResult = ProjectOperationResults.Failure, ErrorDescription = error };
        }

        private static ProjectPackageResult PackageFailed(string error)
        {
            return new ProjectPackageResult { OperationResult = ProjectPackageOperationResults.Failure, ErrorDescription = error };
        }

        private sealed class StoredProject
        {
            public Project Project;
            public readonly Dictionary<string, ILanguage> Languages = new Dictionary<string, ILanguage>();
            public readonly Dictionary<string, IFile> Files = new Dictionary<string, IFile>();
            public readonly Dictionary<string, IProjectSentence> Sentences = new Dictionary<string, IProjectSentence>();
            public readonly Dictionary<string, IProjectSentenceTranslation> Translations = new Dictionary<string, IProjectSentenceTranslation>();
        }

        private sealed class StoredPackage
        {
            public ProjectPackage Package;
            public readonly Dictionary<string, ProjectPackageTaskFile> TaskFiles = new Dictionary<string, ProjectPackageTaskFile>();
            public readonly Dictionary<string, IProjectPackageReferenceFile> ReferenceFiles = new Dictionary<string, IProjectPackageReferenceFile>();
        }
    }
}
