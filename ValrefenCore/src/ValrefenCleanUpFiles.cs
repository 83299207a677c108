/*
 * Deletes files created before a UTC cutoff under a root folder, optionally walking subfolders,
 * and removes subfolders left empty. OnDemand mode runs the walk on the caller's thread; any other
 * mode runs it on a new BackgroundWorker. Clean resets the counters and catches every exception,
 * so one failure ends the rest of the walk and leaves the counts at what was done so far.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;

namespace Valrefen.Core
{
    public class ValrefenCleanUpFiles
    {
        private BackgroundWorker _Worker;

        #region CONSTRUCTION

        public ValrefenCleanUpFiles()
        {
        }

        public ValrefenCleanUpFiles(string rootFolderPath, bool includeSubfolders, CleanUpFilesMode mode, DateTime deleteFilesOlderThanUtc)
        {
            RootFolderPath = rootFolderPath;
            IncludeSubFolders = includeSubfolders;
            Mode = mode;
            DeleteFilesOlderThanUtc = deleteFilesOlderThanUtc;
        }

        /// <summary>
        /// The cutoff is fixed when the object is built: a 7-day span gives now minus 7 days at
        /// construction, not at PerformCleanup.
        /// </summary>
        public ValrefenCleanUpFiles(string rootFolderPath, bool includeSubfolders, CleanUpFilesMode mode, TimeSpan deleteFilesOlderThan)
            : this(rootFolderPath, includeSubfolders, mode, DateTime.UtcNow - deleteFilesOlderThan)
        {
        }
        #endregion

        #region  PROPERTIES

        public string RootFolderPath { get; set; }

        public bool IncludeSubFolders { get; set; }

        public CleanUpFilesMode Mode { get; set; }

        public DateTime DeleteFilesOlderThanUtc { get; set; }

        public DateTime CleanUpUtc { get; private set; }

        public int FoldersDeletedCount { get; private set; }

        public int FilesDeletedCount { get; private set; }

        /// <summary>
        /// The setter unhooks the handlers from the old worker and hooks them to the new one, under
        /// a lock on this instance.
        /// </summary>
        private BackgroundWorker Worker
        {
            [DebuggerNonUserCode]
            get
            {
                return _Worker;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [DebuggerNonUserCode]
            set
            {
                {
                    if (_Worker != null)
                    {
                        _Worker.DoWork -= Worker_DoWork;
                        _Worker.RunWorkerCompleted -= Worker_RunWorkerCompleted;
                    }

                    _Worker = value;
                    if (value != null)
                    {
                        _Worker.DoWork += Worker_DoWork;
                        _Worker.RunWorkerCompleted += Worker_RunWorkerCompleted;
                    }
                }
            }
        }
        #endregion

        #region  EVENT HANDLERS

        private void Worker_DoWork(object sender, DoWorkEventArgs e)
        {
            Clean();
        }

        private void Worker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
        }
        #endregion

        #region  METHODS

        public void PerformCleanup()
        {
            // Records when this run started, before the work itself begins.
            CleanUpUtc = DateTime.UtcNow;
            if (Mode == CleanUpFilesMode.OnDemand)
            {
                Clean();
            }
            else
            {
                // A fresh worker is created for each run, so earlier runs no longer raise events
                // on this object.
                Worker = new BackgroundWorker();
                Worker.RunWorkerAsync();
            }
        }

        private void Clean()
        {
            try
            {
                FoldersDeletedCount = 0;
                FilesDeletedCount = 0;
                CleanDirectory(new DirectoryInfo(RootFolderPath), IncludeSubFolders);
            }
            catch (Exception ex)
            {
                // Background failures are also reported, while on-demand failures are only logged.
                if (Mode == CleanUpFilesMode.OnDemand)
                {
                    ex.Log("Unable to complete file system cleanup.");
                }
                else
                {
                    ex.Log(ExceptionMode.LogAndReport, "Unable to complete file system cleanup.");
                }
            }
        }

        private void CleanDirectory(DirectoryInfo directory, bool recursive)
        {
            CleanDirectoryFiles(directory);
            // When not recursive, only the root's own files are handled, and the root itself is
            // never deleted.
            if (recursive)
            {
                foreach (var sub in directory.GetDirectories())
                {
                    CleanDirectory(sub, true);
                }
            }
            // A folder is removed only once nothing remains in it after cleaning, so one recent
            // file keeps its folder and all parent folders. The root is matched case-insensitively
            // on its full path and is always kept.
            if (directory.GetFiles().Length == 0 && directory.GetDirectories().Length == 0
                && !string.Equals(directory.FullName, new DirectoryInfo(RootFolderPath).FullName, StringComparison.OrdinalIgnoreCase))
            {
                directory.Delete();
                FoldersDeletedCount++;
            }
        }

        private void CleanDirectoryFiles(DirectoryInfo directory)
        {
            foreach (var file in directory.GetFiles())
            {
                // Only creation time is compared; a file whose creation time equals the cutoff is
                // kept.
                if (file.CreationTimeUtc < DeleteFilesOlderThanUtc)
                {
                    // Clearing the read-only attribute lets Delete remove files that are marked
                    // read-only.
                    file.IsReadOnly = false;
                    file.Delete();
                    FilesDeletedCount++;
                }
            }

        }

        #endregion

        public enum CleanUpFilesMode
        {
            None,
            OnDemand,
            Automatic
        }

    }
}
