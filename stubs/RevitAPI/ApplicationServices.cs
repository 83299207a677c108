// Stands in for the Revit API (Autodesk.Revit.ApplicationServices, DB.Events, Exceptions): the application session, its documents and events.
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Events;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("RevitHost")]
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ElumTools.Tests")]
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ValrefenRevit.Tests")]

namespace Autodesk.Revit.ApplicationServices
{
    public class Application : IDisposable
    {
        internal Application() { }
        internal readonly List<Document> Docs = new List<Document>();
        public string SharedParametersFilename { get; set; } = "";
        public double ShortCurveTolerance => 1.0 / 256;
        /// <summary>
        /// Fixed at "2024" in this stub; in Revit it gives the version of the running session.
        /// </summary>
        public string VersionNumber => "2024";
        /// <summary>
        /// A fixed string here; Revit's Language is a LanguageType value for the session's
        /// interface language.
        /// </summary>
        public string Language => "English_USA";
        public Creation.Application Create { get; } = new Creation.Application();
        public DocumentSet Documents { get { var s = new DocumentSet(); s.Items.AddRange(Docs); return s; } }
        public event EventHandler<DocumentChangedEventArgs> DocumentChanged;
        public event EventHandler<DocumentOpenedEventArgs> DocumentOpened;
        public event EventHandler<DocumentCreatedEventArgs> DocumentCreated;
        public event EventHandler<DocumentClosingEventArgs> DocumentClosing;
        public event EventHandler<DocumentSavedAsEventArgs> DocumentSavedAs;
        /// <summary>
        /// No code in this class raises this event, while Revit raises it before a synchronize with
        /// central.
        /// </summary>
        public event EventHandler<DocumentSynchronizingWithCentralEventArgs> DocumentSynchronizingWithCentral;

        public DefinitionFile OpenSharedParameterFile()
        {
            if (string.IsNullOrEmpty(SharedParametersFilename) || !File.Exists(SharedParametersFilename)) return null;
            try { return new DefinitionFile(SharedParametersFilename); }
            catch (Exception e) { throw new Exceptions.FileAccessException("The shared parameter file can't be read: " + e.Message); }
        }

        // Opens a model file in the stand-in's JSON format (see MODEL.md).
        public Document OpenDocumentFile(string fileName)
        {
            var doc = ModelFile.Load(this, fileName);
            Docs.Add(doc);
            // Only DocumentOpened is raised here; Revit also raises DocumentOpening before the
            // file is opened.
            DocumentOpened?.Invoke(this, new DocumentOpenedEventArgs(doc));
            return doc;
        }

        // Creates a new, unsaved project from a template, here a model file in the stand-in's format.
        public Document NewProjectDocument(string templateFileName)
        {
            var doc = ModelFile.Load(this, templateFileName);
            doc.PathName = ""; doc.Title = "Project" + (Docs.Count + 1);
            Docs.Add(doc);
            // Only DocumentCreated is raised here; Revit also raises DocumentCreating first.
            DocumentCreated?.Invoke(this, new DocumentCreatedEventArgs(doc));
            return doc;
        }

        internal void CloseDocument(Document doc)
        {
            DocumentClosing?.Invoke(this, new DocumentClosingEventArgs(doc));
            // Closing raises only DocumentClosing here; Revit also raises DocumentClosed once the
            // document is gone.
            Docs.Remove(doc);
        }

        internal void RaiseDocumentChanged(DocumentChangedEventArgs args) => DocumentChanged?.Invoke(this, args);
        internal void RaiseSavedAs(Document doc) => DocumentSavedAs?.Invoke(this, new DocumentSavedAsEventArgs(doc));
        public void Dispose() { }
    }

    // The application as add-ins see it at startup; its events are the Application's.
    public class ControlledApplication
    {
        internal ControlledApplication(Application application) { App = application; }
        internal readonly Application App;
        public string VersionNumber => App.VersionNumber;
        public event EventHandler<DocumentChangedEventArgs> DocumentChanged { add => App.DocumentChanged += value; remove => App.DocumentChanged -= value; }
        public event EventHandler<DocumentOpenedEventArgs> DocumentOpened { add => App.DocumentOpened += value; remove => App.DocumentOpened -= value; }
        public event EventHandler<DocumentCreatedEventArgs> DocumentCreated { add => App.DocumentCreated += value; remove => App.DocumentCreated -= value; }
        public event EventHandler<DocumentClosingEventArgs> DocumentClosing { add => App.DocumentClosing += value; remove => App.DocumentClosing -= value; }
        public event EventHandler<DocumentSavedAsEventArgs> DocumentSavedAs { add => App.DocumentSavedAs += value; remove => App.DocumentSavedAs -= value; }
        public event EventHandler<DocumentSynchronizingWithCentralEventArgs> DocumentSynchronizingWithCentral { add => App.DocumentSynchronizingWithCentral += value; remove => App.DocumentSynchronizingWithCentral -= value; }
    }
}

namespace Autodesk.Revit.DB.Events
{
    public class RevitAPIEventArgs : EventArgs { }

    public class DocumentChangedEventArgs : RevitAPIEventArgs
    {
        readonly Document document;
        readonly ICollection<ElementId> added, modified, deleted;
        internal DocumentChangedEventArgs(Document document, ICollection<ElementId> added, ICollection<ElementId> modified, ICollection<ElementId> deleted, string name)
        { this.document = document; this.added = added; this.modified = modified; this.deleted = deleted; transactionName = name; }
        /// <summary>
        /// The transaction name is stored but not exposed, whereas Revit's args give the names
        /// through GetTransactionNames.
        /// </summary>
        readonly string transactionName;
        internal bool Any => added.Count + modified.Count + deleted.Count > 0;
        public Document GetDocument() => document;
        public ICollection<ElementId> GetAddedElementIds() => added;
        public ICollection<ElementId> GetModifiedElementIds() => modified;
        public ICollection<ElementId> GetDeletedElementIds() => deleted;
    }

    public class DocumentEventArgs : RevitAPIEventArgs
    {
        internal DocumentEventArgs(Document document) { Document = document; }
        public Document Document { get; }
    }

    public class DocumentOpenedEventArgs : DocumentEventArgs { internal DocumentOpenedEventArgs(Document d) : base(d) { } }
    public class DocumentCreatedEventArgs : DocumentEventArgs { internal DocumentCreatedEventArgs(Document d) : base(d) { } }
    public class DocumentClosingEventArgs : DocumentEventArgs { internal DocumentClosingEventArgs(Document d) : base(d) { } }
    public class DocumentSavedAsEventArgs : DocumentEventArgs { internal DocumentSavedAsEventArgs(Document d) : base(d) { } }
    public class DocumentSynchronizingWithCentralEventArgs : DocumentEventArgs { internal DocumentSynchronizingWithCentralEventArgs(Document d) : base(d) { } }
}

namespace Autodesk.Revit.Exceptions
{
    public class ApplicationException : System.ApplicationException { public ApplicationException(string message) : base(message) { } }
    public class ArgumentException : ApplicationException { public ArgumentException(string message) : base(message) { } }
    public class ArgumentNullException : ArgumentException { public ArgumentNullException(string message) : base(message) { } }
    public class ArgumentsInconsistentException : ArgumentException { public ArgumentsInconsistentException(string message) : base(message) { } }
    public class InvalidOperationException : ApplicationException { public InvalidOperationException(string message) : base(message) { } }
    public class ModificationOutsideTransactionException : InvalidOperationException { public ModificationOutsideTransactionException(string message) : base(message) { } }
    public class OperationCanceledException : ApplicationException { public OperationCanceledException(string message) : base(message) { } }
    public class FileAccessException : ApplicationException { public FileAccessException(string message) : base(message) { } }
    public class InternalException : ApplicationException { public InternalException(string message) : base(message) { } }
    public class RevitServerException : ApplicationException { public RevitServerException(string message) : base(message) { } }
}
