/*
 * Points the Revit application's shared-parameter file at a generated main file while a document
 * is worked on, and restores the earlier setting on disposal. Construction creates a main-file
 * creator and a TM32 creator, then calls Initialize, which builds both files, saves the
 * application's current SharedParametersFilename and switches it to the main creator's path.
 * SetupSharedParametersFile runs an enhancer and then an initializer against the document.
 * GetMainSharedParametersFile rebuilds or repoints that setup when the open file is not the
 * expected one, and the removal methods unbind definitions from the document's parameter bindings.
 * Dispose writes the saved filename back and deletes the file given by DefineFileInfo.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.Revit.DB;
using Valrefen.Core;
using Autodesk.Revit.UI;

namespace Valrefen.Revit
{
    [System.Runtime.Versioning.SupportedOSPlatform("windows")]
    public class SharedParameterManager : ParameterManagerBase, IDisposable
    {

        /// <summary>
        /// Initialize sets this false on every early exit and true only when both creator paths
        /// came back non-empty and switching the application file did not throw.
        /// </summary>
        public bool SharedParameterFileIsInitialized { get; set; }

        /// <summary>
        /// Application filename captured by Initialize before it is overwritten; Reset writes it
        /// back.
        /// </summary>
        private string PreviousFile;

        private SharedParameterMainFileCreator _sharedParameterFileHandler;
        public SharedParameterMainFileCreator SharedParameterFileCreator
        {
            get { return _sharedParameterFileHandler; }
            set { _sharedParameterFileHandler = value; }
        }
        private SharedParameterTM32Creator _sharedParameterTM32FileHandler;
        public SharedParameterTM32Creator SharedParameterTM32FileCreator
        {
            get { return _sharedParameterTM32FileHandler; }
            set { _sharedParameterTM32FileHandler = value; }
        }

        /// <summary>
        ///  Path to Shared Parameter File
        /// </summary>
        public string MainSharedParameterPath { get; set; }

        public string TM32SharedParameterPath { get; set; }


        protected Document Document;

        /// <summary>
        /// Public flag that RemoveAllProjectParameters holds true only for the length of one
        /// UpdateProjectParameters call.
        /// </summary>
        public bool RemoveParametersMode = false;

        public SharedParameterManager(Document doc) : base(doc)
        {
            // The base constructor has already run with the same argument by the time this check
            // logs and throws.
            if (doc == null)
            {
                "SharedParameterManager constructor: doc is null".Log();
                throw new ArgumentNullException(nameof(doc), "Document cannot be null");
            }

            this.Document = doc;


            // Both creators must be assigned before Initialize, which returns with the flag false
            // if either is null; any exception is logged and rethrown, so construction fails.
            try
            {
                SharedParameterFileCreator = new SharedParameterMainFileCreator();

                SharedParameterTM32FileCreator = new SharedParameterTM32Creator();

                Initialize();
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterManager constructor: Exception during initialization");
                throw;
            }
        }


        /// <summary>
        /// Does nothing when Document is null; otherwise runs two steps, each wrapped so that an
        /// exception is logged rather than thrown to the caller.
        /// </summary>
        public void SetupSharedParametersFile()
        {
            if (Document == null)
            {
                "SharedParameterManager.SetupSharedParametersFile: Document is null".Log();
                return;
            }

            try
            {
                SharedParametersEnhancer manager = new SharedParametersEnhancer(Document, this);
                if (manager == null)
                {
                    "SharedParameterManager.SetupSharedParametersFile: Failed to create SharedParametersEnhancer".Log();
                    return;
                }

                manager.UpdateProjectParameters();
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterManager.SetupSharedParametersFile: Exception updating TM32 parameters");
            }

            // Runs even when the enhancer step threw, because that exception was caught above.
            try
            {
                var initializer = new SharedParameterInitializer(Document, this);
                if (initializer == null)
                {
                    "SharedParameterManager.SetupSharedParametersFile: Failed to create SharedParameterInitializer".Log();
                    return;
                }
                initializer.InitializeParameters();
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterManager.SetupSharedParametersFile: Exception initializing parameters");
            }
        }
        /// <summary>
        /// Can run more than once, since GetMainSharedParametersFile calls it again after Reset;
        /// each run recreates both files and switches the application file again.
        /// </summary>
        protected void Initialize()
        {
            if (SharedParameterFileCreator == null)
            {
                "SharedParameterManager.Initialize: SharedParameterFileCreator is null".Log();
                SharedParameterFileIsInitialized = false;
                return;
            }

           
            if (SharedParameterTM32FileCreator == null)
            {
                "SharedParameterManager.Initialize: SharedParameterTM32FileCreator is null".Log();
                SharedParameterFileIsInitialized = false;
                return;
            }

            if (Document?.Application == null)
            {
                "SharedParameterManager.Initialize: Document.Application is null".Log();
                SharedParameterFileIsInitialized = false;
                return;
            }

            try
            {
                // An empty path is only logged here; it still makes the flag false at the end.
                MainSharedParameterPath = SharedParameterFileCreator.CreateFile();
                if (string.IsNullOrEmpty(MainSharedParameterPath))
                {
                    "SharedParameterManager.Initialize: CreateFile returned null or empty for MainSharedParameterPath".Log();
                }
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterManager.Initialize: Exception creating main shared parameter file");
                SharedParameterFileIsInitialized = false;
                return;
            }

            try
            {
                // A thrown exception here returns early, so the application's filename is left
                // untouched.
                TM32SharedParameterPath = SharedParameterTM32FileCreator.CreateFile();
                if (string.IsNullOrEmpty(TM32SharedParameterPath))
                {
                    "SharedParameterManager.Initialize: CreateFile returned null or empty for TM32SharedParameterPath".Log();
                }
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterManager.Initialize: Exception creating TM32 shared parameter file");
                SharedParameterFileIsInitialized = false;
                return;
            }

            try
            {
                // Saved before the switch. On a repeat call after Reset the current value already
                // equals the saved one, so the first saved filename is kept.
                PreviousFile = this.Document.Application.SharedParametersFilename;
                var path = SharedParameterFileCreator.GetPath();
                if (string.IsNullOrEmpty(path))
                {
                    "SharedParameterManager.Initialize: GetPath returned null or empty".Log();
                    SharedParameterFileIsInitialized = false;
                    return;
                }
                // Assigning the filename alone does not load it; OpenSharedParameterFile reads the
                // new path.
                Document.Application.SharedParametersFilename = path;
                Document.Application.OpenSharedParameterFile();
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterManager.Initialize: Exception setting SharedParametersFilename or opening file");
                SharedParameterFileIsInitialized = false;
                return;
            }

            // For example, main path set and TM32 path empty gives false even though the
            // application now points at the main file.
            SharedParameterFileIsInitialized = !string.IsNullOrEmpty(MainSharedParameterPath) && !string.IsNullOrEmpty(TM32SharedParameterPath);
        }

        /// <summary>
        /// Virtual location of the main file, read by the comparison in GetMainSharedParametersFile
        /// and by Reset when deleting.
        /// </summary>
        protected virtual FileInfo DefineFileInfo()
        {
            return ApplicationData.SharedParametersFileInfo;
        }

        /// <summary>
        /// Restores the saved application filename first, then optionally deletes the file from
        /// DefineFileInfo.
        /// </summary>
        private void Reset(bool deleteFile)
        {
            Document.Application.SharedParametersFilename = this.PreviousFile;

            if (deleteFile)
            {
                DeleteSharedParametersFile(DefineFileInfo());
            }
        }

        /// <summary>
        /// The finally block clears the flag even when the enhancer throws, so later calls run in
        /// normal mode.
        /// </summary>
        public void RemoveAllProjectParameters(SharedParametersEnhancer manager)
        {
            RemoveParametersMode = true;
            try
            {
                manager.UpdateProjectParameters();
            }
            finally
            {
                RemoveParametersMode = false;
            }
        }

        /// <summary>
        /// Uses the application's currently open file; only when none opens does it fall back to
        /// the main file, which may reinitialize.
        /// </summary>
        public DefinitionFile GetActiveSharedParametersFile()
        {
            DefinitionFile activeFile = Document.Application.OpenSharedParameterFile();
            if (activeFile == null)
            {
                // Check if main shared parameters file is defined
                return GetMainSharedParametersFile();
            }

            return activeFile;
        }

        /// <summary>
        /// With createNew true (the default) any mismatch rebuilds the setup; false only
        /// repoints the application when the main file still exists.
        /// </summary>
        public virtual DefinitionFile GetMainSharedParametersFile(bool createNew = true)
        {
            try
            {
                DefinitionFile activeFile = Document.Application.OpenSharedParameterFile();
                // Check if main shared parameters file is defined
                string mainFile = DefineFileInfo().FullName;

                // Both sides coalesce to empty strings, so with no open file and a non-empty main
                // path they differ. For example, active null and main path non-empty continue on
                // to the rebuild branch.
                if ((activeFile?.Filename ?? "") == (mainFile ?? ""))
                {
                    return activeFile;
                }

                // With createNew false and the main file still on disk, only the filename is
                // repointed; otherwise Reset(false) restores the saved filename and Initialize
                // recreates both files.
                if (createNew || !File.Exists(DefineFileInfo().FullName))
                {
                    // Validate shared parameter settings
                    Reset(false);
                    this.Initialize();
                }
                else
                {
                    Document.Application.SharedParametersFilename = DefineFileInfo().FullName;
                }

                // Reopens whatever filename is now set, which may be null if Initialize exited
                // early.
                return Document.Application.OpenSharedParameterFile();
            }
            catch (Exception ex)
            {
                ex.Log("Could not open shared parameters file:" + Environment.NewLine +
                  Document.Application.SharedParametersFilename);
                // Any exception is logged with the application's current filename and yields null
                // to the caller.
                return null;
            }
        }

        /// <summary>
        /// Resolves the definition inside the given group and delegates to the Definition overload;
        /// a null group or unresolved definition is logged and skipped.
        /// </summary>
        public void RemoveProjectParameter(SharedParameter parameter, DefinitionGroup group)
        {
            if (group == null)
            {
                $"SharedParameterManager.RemoveProjectParameter: group is null for parameter '{parameter}'".Log();
                return;
            }
            try
            {
                Definition definition = GetParameterDefinition(group, parameter);

                if (definition == null)
                {
                    $"SharedParameterManager.RemoveProjectParameter: GetParameterDefinition returned null for parameter '{parameter}'".Log();
                    return;
                }
                RemoveProjectParameter(definition);
            }
            catch (Exception ex)
            {
                ex.Log($"SharedParameterManager.RemoveProjectParameter: Exception removing parameter '{parameter}'");
            }
        }

        /// <summary>
        /// Unbinds a definition only if the document's bindings contain it; a definition that is
        /// not bound is a silent no-op.
        /// </summary>
        public void RemoveProjectParameter(Definition definition)
        {
            if (definition == null)
            {
                "SharedParameterManager.RemoveProjectParameter: definition is null".Log();
                return;
            }
            if (Document?.ParameterBindings == null)
            {
                ("SharedParameterManager.RemoveProjectParameter: Document.ParameterBindings is null for parameter '" + definition.Name + "'").Log();
                return;
            }
            try
            {
                if (Document.ParameterBindings.Contains(definition))
                {
                    // A false return from Remove is logged and shown to the user in a dialog
                    // rather than thrown.
                    if (!Document.ParameterBindings.Remove(definition))
                    {
                        ("SharedParameterManager.RemoveProjectParameter: Failed to remove parameter '" + definition.Name + "'").Log();
                        TaskDialog.Show(ApplicationData.ProductNameId, $"Could not remove shared parameter: {definition.Name}");
                    }
                }
            }
            catch (Exception ex)
            {
                ex.Log("SharedParameterManager.RemoveProjectParameter: Exception removing parameter '" + definition.Name + "'");
            }
        }

        #region IDisposable

        private bool disposedValue;

        /// <summary>
        /// Only the disposing path calls Reset with file deletion; both paths mark the object
        /// disposed, so later calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue && disposing)
            {
                Reset(deleteFile: true);
            }

            disposedValue = true;
        }


        ~SharedParameterManager()
        {
            // Do not change this code. Put cleanup code in 'Dispose(bool disposing)' method
            Dispose(disposing: false);
        }

        public void Dispose()
        {
            // Do not change this code. Put cleanup code in 'Dispose(bool disposing)' method
            Dispose(disposing: true);
            // The finalizer is suppressed because Reset has already run on this path.
            GC.SuppressFinalize(this);
        }
        #endregion
    }
}
