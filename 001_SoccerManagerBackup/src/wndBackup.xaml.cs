/*
 * Backs up the SoccerManager folder under the user's documents into a ZIP archive, or restores it
 * from one, without freezing the window. cmdExecute_Click stores the chosen mode and path in
 * fields, disables the controls, starts a one-second timer and launches a BackgroundWorker. On a
 * worker thread, DoWork reads those fields and calls BackupFiles or RestoreFiles. The timer's
 * Elapsed handler runs off the UI thread and posts elapsed-time text through the label's
 * Dispatcher. RunWorkerCompleted stops the timer, re-enables the controls and reports success or
 * the worker's error. Helper methods rethrow failures as a new Exception carrying only the
 * original message, and the event handlers show it in a message box.
 */
#pragma warning disable CS1591

namespace SoccerManagerBackup
{
    using Ionic.Zip;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using Microsoft.Win32;
    using SoccerManagerBackup.My;
    using System;
    using System.ComponentModel;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Timers;
    using System.Windows;
    using System.Windows.Threading;

    public partial class wndBackup : Window
    {

        /// <summary>
        /// Fields are set before InitializeComponent. Assigning bckgrndExecute and myTimer goes
        /// through their property setters, which attach the DoWork, RunWorkerCompleted and Elapsed
        /// handlers.
        /// </summary>
        public wndBackup()
        {
            this.Loaded += new RoutedEventHandler(this.wndBackup_Loaded);
            this.bWindowLoaded = false;
            this.bDoBackup = true;
            this.sBackupFile = "";
            this.bckgrndExecute = new BackgroundWorker();
            this.bFilesRestored = false;
            this.myTimer = new Timer();
            this.InitializeComponent();
        }

        /// <summary>
        /// The setter detaches the handlers from the previous worker before attaching them to the
        /// new one, so replacing the worker never leaves both wired or double-subscribed.
        /// </summary>
        private BackgroundWorker bckgrndExecute
        {
            get
            {
                return this._bckgrndExecute;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                DoWorkEventHandler doWorkHandler = new DoWorkEventHandler(this.bckgrndExecute_DoWork);
                RunWorkerCompletedEventHandler completedHandler = new RunWorkerCompletedEventHandler(this.bckgrndExecute_RunWorkerCompleted);
                BackgroundWorker worker = this._bckgrndExecute;
                if (worker != null)
                {
                    worker.DoWork -= doWorkHandler;
                    worker.RunWorkerCompleted -= completedHandler;
                }
                this._bckgrndExecute = value;
                worker = this._bckgrndExecute;
                if (worker != null)
                {
                    worker.DoWork += doWorkHandler;
                    worker.RunWorkerCompleted += completedHandler;
                }
            }
        }

        /// <summary>
        /// Like bckgrndExecute, assigning a new timer moves the Elapsed handler from the old
        /// instance to the new one.
        /// </summary>
        private Timer myTimer
        {
            get
            {
                return this._myTimer;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                ElapsedEventHandler handler = new ElapsedEventHandler(this.myTimer_Elapsed);
                Timer timer = this._myTimer;
                if (timer != null)
                {
                    timer.Elapsed -= handler;
                }
                this._myTimer = value;
                timer = this._myTimer;
                if (timer != null)
                {
                    timer.Elapsed += handler;
                }
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread, so it touches no controls. It depends on bDoBackup and
        /// sBackupFile having been set by cmdExecute_Click before RunWorkerAsync. Any exception
        /// thrown here reaches RunWorkerCompleted as e.Error.
        /// </summary>
        private void bckgrndExecute_DoWork(object sender, DoWorkEventArgs e)
        {
            if (this.bDoBackup)
            {
                this.BackupFiles();
            }
            else
            {
                this.RestoreFiles();
            }
        }

        /// <summary>
        /// The worker was created on the UI thread, so this handler runs there and can update
        /// controls directly.
        /// </summary>
        private void bckgrndExecute_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Stopping the timer first means no further elapsed-time ticks are started once
                // the result is known.
                this.myTimer.Stop();
                this.EnableForm(true);
                this.myBusyIndicator.IsBusy = false;
                if (e.Error != null)
                {
                    if (this.bDoBackup)
                    {
                        this.DisplayMsg("Error with backup - files not backed up.");
                    }
                    else
                    {
                        this.DisplayMsg("Error with restore - files not restored.");
                    }
                    Interaction.MsgBox("Problem with backup/restore process -> " + e.Error.Message, MsgBoxStyle.OkOnly, null);
                }
                else if (this.bDoBackup)
                {
                    this.DisplayMsg("Files successfully backed up!");
                }
                else
                {
                    this.DisplayMsg("Files successfully restored!");
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox("Problem with backup/restore process -> " + exception.Message, MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Deleting any existing archive first means the ZIP is built from scratch rather than
        /// opened and added to. AddDirectory stores entries relative to the SoccerManager folder,
        /// which is why RestoreFiles extracts them back into that same folder.
        /// </summary>
        private void BackupFiles()
        {
            try
            {
                if (MyWpfExtension.Computer.FileSystem.FileExists(this.sBackupFile))
                {
                    MyWpfExtension.Computer.FileSystem.DeleteFile(this.sBackupFile);
                }
                using (ZipFile file = new ZipFile(this.sBackupFile))
                {
                    file.AddDirectory(this.ImageStore());
                    file.Save();
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        /// <summary>
        /// Returns the SoccerManager folder inside the user's Documents (Personal) folder, always
        /// ending in a backslash.
        /// </summary>
        private string ImageStore()
        {
            try
            {
                return Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\SoccerManager\";
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        private void cmdBrowse_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // IsChecked is a nullable bool, so comparing with true treats an indeterminate
                // state as the restore choice.
                if (this.rdoBackup.IsChecked == true)
                {
                    this.GetFileLocForBackup();
                }
                else
                {
                    this.GetFileLocForRestore();
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox("Could not select file -> " + exception.Message, MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Only checks that a path was entered, not that it exists. Disabling the form prevents a
        /// second RunWorkerAsync call while the worker is still busy.
        /// </summary>
        private void cmdExecute_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (this.txtFolderName.Text != "")
                {
                    this.myBusyIndicator.IsBusy = true;
                    this.EnableForm(false);
                    // With a 1000 ms interval and the counter reset to 0, the first tick shows "1
                    // seconds", the next "2 seconds", and so on.
                    this.myTimer.Interval = 1000.0;
                    this.iElapsedSecs = 0;
                    this.myTimer.Start();
                    // The mode and path are copied into fields here because the worker thread
                    // reads these fields, not the controls.
                    this.bDoBackup = this.rdoBackup.IsChecked.Value;
                    this.sBackupFile = this.txtFolderName.Text;
                    if (this.bDoBackup)
                    {
                        this.DisplayMsg("Backing Up...");
                    }
                    else
                    {
                        this.DisplayMsg("Restoring...");
                    }
                    this.bckgrndExecute.RunWorkerAsync();
                }
                else
                {
                    Interaction.MsgBox("A file must be selected for backup/restore.", MsgBoxStyle.OkOnly, null);
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox("Could not complete operation -> " + exception.Message, MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Also used as the target of DelegateUpdateMsgForUI, so timer ticks can call it through
        /// the Dispatcher.
        /// </summary>
        private void DisplayMsg(string sMsg)
        {
            try
            {
                this.lblActivityMsg.Content = sMsg;
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        private void EnableForm(bool bEnable)
        {
            try
            {
                this.txtFolderName.IsEnabled = bEnable;
                this.cmdBrowse.IsEnabled = bEnable;
                this.cmdExecute.IsEnabled = bEnable;
                this.rdoBackup.IsEnabled = bEnable;
                this.rdoRestore.IsEnabled = bEnable;
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        /// <summary>
        /// ShowDialog returns null or false when the user cancels; only a true result replaces the
        /// path. The file name is just a suggested default.
        /// </summary>
        private void GetFileLocForBackup()
        {
            try
            {
                SaveFileDialog dialog = new SaveFileDialog
                {
                    Filter = "ZIP|*.zip",
                    FileName = "SoccerManagerBackup.zip",
                    Title = "Select File For Backup"
                };
                if (dialog.ShowDialog() == true)
                {
                    this.txtFolderName.Text = dialog.FileName;
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        private void GetFileLocForRestore()
        {
            try
            {
                OpenFileDialog dialog = new OpenFileDialog
                {
                    Filter = "ZIP|*.zip",
                    FileName = "SoccerManagerBackup.zip",
                    Title = "Select File For Restore"
                };
                if (dialog.ShowDialog() == true)
                {
                    this.txtFolderName.Text = dialog.FileName;
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        /// <summary>
        /// System.Timers.Timer raises Elapsed on a thread-pool thread, so the label is updated by
        /// queueing DisplayMsg on its Dispatcher instead of setting it here.
        /// </summary>
        private void myTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            DelegateUpdateMsgForUI method = new DelegateUpdateMsgForUI(this.DisplayMsg);
            // The checked addition throws OverflowException rather than wrapping to a negative
            // count if the counter passes int.MaxValue.
            this.iElapsedSecs = checked(this.iElapsedSecs + 1);
            string arg = "Elapsed Time: " + Conversions.ToString(this.iElapsedSecs) + " seconds";
            this.lblActivityMsg.Dispatcher.BeginInvoke(method, DispatcherPriority.Normal, new object[] { arg });
        }

        /// <summary>
        /// Extracts each entry into the SoccerManager folder, overwriting existing files without
        /// prompting. Entries whose path resolves outside that folder are skipped. The first entry
        /// that fails stops the loop, and any files already extracted stay in place.
        /// </summary>
        private void RestoreFiles()
        {
            try
            {
                using (ZipFile zip = ZipFile.Read(this.sBackupFile))
                {
                    foreach (ZipEntry current in zip)
                    {
                        try
                        {
                            string store = this.ImageStore();
                            if (IsInsideFolder(store, current.FileName))
                            {
                                current.Extract(store, ExtractExistingFileAction.OverwriteSilently);
                            }
                        }
                        catch (Exception exception)
                        {
                            ProjectData.SetProjectError(exception);
                            ProjectData.ClearProjectError();
                            // The bare throw passes the original exception to the outer catch,
                            // which ends the whole restore.
                            throw;
                        }
                    }
                }
                // This flag is only set after the loop finishes, and only if no entry failed to
                // extract.
                this.bFilesRestored = true;
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        /// <summary>
        /// Tells whether entryName, combined with baseFolder and normalised, still lies inside
        /// baseFolder. For example, with root C:\Store\, the entry teams\a.png resolves to
        /// C:\Store\teams\a.png and passes, but ..\x.txt resolves to C:\x.txt and fails. A rooted
        /// entry name makes Path.Combine return the entry unchanged, so it is judged by its own
        /// location.
        /// </summary>
        private static bool IsInsideFolder(string baseFolder, string entryName)
        {
            string root = Path.GetFullPath(baseFolder);
            // The trailing separator keeps a sibling such as C:\StoreOld\ from matching the prefix
            // C:\Store.
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                root += Path.DirectorySeparatorChar;
            }
            string target = Path.GetFullPath(Path.Combine(root, entryName));
            // The comparison ignores case, matching how Windows treats paths.
            return target.StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        private void rdoBackup_Checked(object sender, RoutedEventArgs e)
        {
            try
            {
                this.SetBackupRestoreText();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox("Could not change text -> " + exception.Message, MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Handling both Checked and Unchecked on the backup option lets the label and button text
        /// follow the selection in either direction.
        /// </summary>
        private void rdoBackup_Unchecked(object sender, RoutedEventArgs e)
        {
            try
            {
                this.SetBackupRestoreText();
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox("Could not change text -> " + exception.Message, MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        private void SetBackupRestoreText()
        {
            try
            {
                // Checked can fire while InitializeComponent is still applying XAML, before the
                // label and button may be usable. The flag skips updates until Loaded has run.
                // Loaded does not call this method, so the initial text comes from the XAML.
                if (this.bWindowLoaded)
                {
                    if (this.rdoBackup.IsChecked == true)
                    {
                        this.lblFolderName.Content = "Backup To Folder:";
                        this.cmdExecute.Content = "Backup";
                    }
                    else
                    {
                        this.lblFolderName.Content = "Restore From Folder:";
                        this.cmdExecute.Content = "Restore";
                    }
                }
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                throw new Exception(exception.Message);
            }
        }

        private void wndBackup_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // From here on, radio button changes update the label and button text.
                this.bWindowLoaded = true;
                this.DisplayMsg("Window Loaded!");
            }
            catch (Exception exception)
            {
                ProjectData.SetProjectError(exception);
                Interaction.MsgBox("Could not load window -> " + exception.Message, MsgBoxStyle.OkOnly, null);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Written on the UI thread before the worker starts and read by the worker and by
        /// RunWorkerCompleted: true means back up, false means restore.
        /// </summary>
        private bool bDoBackup;
        private bool bFilesRestored;

        private bool bWindowLoaded;
        /// <summary>
        /// Full path of the ZIP archive chosen by the user, copied from the text box when the
        /// operation starts.
        /// </summary>
        private string sBackupFile;
        [AccessedThroughProperty("bckgrndExecute")]
        private BackgroundWorker _bckgrndExecute;
        [AccessedThroughProperty("myTimer")]
        private Timer _myTimer;
        /// <summary>
        /// Seconds since the current operation started. It is reset on the UI thread and
        /// incremented on the timer's thread.
        /// </summary>
        private int iElapsedSecs;

        /// <summary>
        /// Signature matching DisplayMsg, used to marshal label updates from the timer thread to
        /// the Dispatcher.
        /// </summary>
        private delegate void DelegateUpdateMsgForUI(string sMsg);
    }
}

#pragma warning restore CS1591
