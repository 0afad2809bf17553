Imports Microsoft.Win32
Imports System.IO
Imports Ionic.Zip

Public Class wndBackup
    Private util As clsUtilityLib
    Private notify As clsNotify
    Private bWindowLoaded As Boolean = False
    Private bDoBackup As Boolean = True
    Private sBackupFile As String = ""
    Private WithEvents bckgrndExecute As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' This is set only by RestoreFiles and is exposed through Files_Restored for the caller once
    ''' the window is done.
    ''' </summary>
    Private bFilesRestored As Boolean = False

    '########################################################################################
    ' General/Helper Methods
    '########################################################################################

    Private Sub wndBackup_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        '----------------------------------------------------------------------
        ' initialize screen components/data
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'setup notify object
            util = New clsUtilityLib
            ' DisplayMsg and the restore code depend on util, so it must be created before
            ' anything else runs.
            notify = New clsNotify

            'almost all of the code will rely on the window being properly loaded. the code will not be processed when false
            bWindowLoaded = True

            'display message
            DisplayMsg("Window Loaded!", True)

        Catch ex As Exception
            Dim errHandler As New clsErrorHandler
            Dim sErrorMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            'notify user there is a problem loading form
            notify.ErrorNotification("Could not load window.", sErrorMsg, errHandler.InsertError(sErrorMsg), "Program Error")
        End Try
    End Sub
    '########################################################################################
    ' Form Display/Selection Methods
    '########################################################################################

    Private Sub rdoBackup_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        '----------------------------------------------------------------------
        ' user checks backup backup button
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'change text
            SetBackupRestoreText()
        Catch ex As Exception
            Dim errHandler As New clsErrorHandler
            Dim sErrorMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            'notify user there is a problem
            notify.ErrorNotification("Could not change text.", sErrorMsg, errHandler.InsertError(sErrorMsg), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Only rdoBackup has handlers. Choosing Restore unchecks rdoBackup, and this event is the only
    ''' route by which the restore text gets set.
    ''' </summary>
    Private Sub rdoBackup_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        '----------------------------------------------------------------------
        ' user checks backup backup button (uncheck is fired inadvertently in xaml, setting up an extra trigger to make sure stuff happens
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'change text
            SetBackupRestoreText()
        Catch ex As Exception
            Dim errHandler As New clsErrorHandler
            Dim sErrorMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            'notify user there is a problem
            notify.ErrorNotification("Could not change text.", sErrorMsg, errHandler.InsertError(sErrorMsg), "Program Error")
        End Try
    End Sub
    Private Sub SetBackupRestoreText()
        '----------------------------------------------------------------------
        ' set the text for backup/restore
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'setup new values
            If bWindowLoaded Then
                If rdoBackup.IsChecked Then
                    'working with backup
                    lblFolderName.Content = "Backup To Folder:"
                    cmdExecute.Content = "Backup"
                Else
                    'working with restore
                    lblFolderName.Content = "Restore From Folder:"
                    cmdExecute.Content = "Restore"
                End If
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub cmdBrowse_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        '----------------------------------------------------------------------
        ' user clicks to open the browse window
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'open appropriate windows
            If rdoBackup.IsChecked Then
                GetFileLocForBackup()
            Else
                GetFileLocForRestore()
            End If

        Catch ex As Exception
            Dim errHandler As New clsErrorHandler
            Dim sErrorMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            'notify user there is a problem
            notify.ErrorNotification("Could not select file.", sErrorMsg, errHandler.InsertError(sErrorMsg), "Program Error")
        End Try
    End Sub
    Private Sub GetFileLocForBackup()
        '----------------------------------------------------------------------
        ' opens the file location windows for backup
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            Dim dlgNewDoc As New Microsoft.Win32.SaveFileDialog

            'restrict to zip files
            dlgNewDoc.Filter = "ZIP|*.zip"

            'setup default file name (just set the same everytime)
            dlgNewDoc.FileName = "SoccerManagerBackup.zip"

            'setup title
            dlgNewDoc.Title = "Select File For Backup"

            'display diag
            If dlgNewDoc.ShowDialog().GetValueOrDefault() Then
                'set the folder name
                txtFolderName.Text = dlgNewDoc.FileName()
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub GetFileLocForRestore()
        '----------------------------------------------------------------------
        ' opens the file location windows for restore
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            Dim dlgNewDoc As New Microsoft.Win32.OpenFileDialog

            'restrict to zip files
            dlgNewDoc.Filter = "ZIP|*.zip"

            'setup default file name (just set the same everytime)
            dlgNewDoc.FileName = "SoccerManagerBackup.zip"

            'setup title
            dlgNewDoc.Title = "Select File For Restore"

            'display diag
            If dlgNewDoc.ShowDialog().GetValueOrDefault() Then
                'set the folder name
                txtFolderName.Text = dlgNewDoc.FileName()
            End If

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub cmdExecute_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        '----------------------------------------------------------------------
        ' execute the backup/restore process
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'make sure a file has been selected
            If Not (txtFolderName.Text = "") Then
                'set for processing, print a message
                EnableForm(False)

                'setany public variables for execution
                bDoBackup = rdoBackup.IsChecked
                ' The path is copied into a field because the worker thread cannot read
                ' txtFolderName. Only an empty string is rejected; any other text is used as the
                ' path.
                sBackupFile = txtFolderName.Text
                If bDoBackup Then
                    DisplayMsg("Backing Up...", True)
                Else
                    DisplayMsg("Restoring...", True)
                    ' The open database file cannot be replaced; the next data call opens the
                    ' restored one.
                    Call New clsDataAccess().CloseConnection()
                End If

                'kick off processing
                bckgrndExecute.RunWorkerAsync()

            Else
                'send a message that a file must be selected
                notify.WarningNotification("A file must be selected for backup/restore.", "Missing Data Values")
            End If

        Catch ex As Exception
            Dim errHandler As New clsErrorHandler
            Dim sErrorMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            'notify user there is a problem
            notify.ErrorNotification("Could not complete operation.", sErrorMsg, errHandler.InsertError(sErrorMsg), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' This runs on the worker thread, so BackupFiles and RestoreFiles must not touch any WPF
    ''' control. They read only bDoBackup and sBackupFile, which are set on the UI thread before the
    ''' worker starts. An exception thrown here reaches RunWorkerCompleted as e.Error.
    ''' </summary>
    Private Sub bckgrndExecute_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bckgrndExecute.DoWork
        '----------------------------------------------------------------------
        ' processes the backup/restore
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        If bDoBackup Then
            BackupFiles()
        Else
            RestoreFiles()
        End If
    End Sub
    ''' <summary>
    ''' This runs on the UI thread, so it can update controls. The form is re-enabled after both
    ''' failure and success.
    ''' </summary>
    Private Sub bckgrndExecute_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bckgrndExecute.RunWorkerCompleted
        '----------------------------------------------------------------------
        ' finishes running the backup/restore
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'notify of problem
            If Not (e.Error Is Nothing) Then
                Dim errHandler As New clsErrorHandler
                ' e.Error carries the already wrapped message, so the logged text chains the
                ' method names, for example
                ' "wndBackup.bckgrndExecute_RunWorkerCompleted->wndBackup.BackupFiles->" followed
                ' by the original message.
                Dim sErrorMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & e.Error.Message

                'notify user there is a problem with the process
                notify.ErrorNotification("Problem with backup/restore process.", sErrorMsg, errHandler.InsertError(sErrorMsg), "Program Error")
            Else
                'notify of success
                If bDoBackup Then
                    DisplayMsg("Files successfully backed up!", True)
                Else
                    DisplayMsg("Files successfully restored!", True)
                End If
            End If

            'reset the window to received input again
            EnableForm(True)

        Catch ex As Exception
            Dim errHandler As New clsErrorHandler
            Dim sErrorMsg As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message

            'notify user there is a problem with the process
            notify.ErrorNotification("Problem with backup/restore process.", sErrorMsg, errHandler.InsertError(sErrorMsg), "Program Error")
        End Try

    End Sub
    Private Sub BackupFiles()
        '----------------------------------------------------------------------
        ' Creates a backup zip
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'delete backup zip instance if it already exists
            If My.Computer.FileSystem.FileExists(sBackupFile) Then My.Computer.FileSystem.DeleteFile(sBackupFile)

            'create the zipper
            Using zipArchive As New ZipFile(sBackupFile)

                'create a zip file
                zipArchive.AddDirectory(util.ImageStore())
                zipArchive.Save()
            End Using

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub RestoreFiles()
        '----------------------------------------------------------------------
        ' restores the image files from a backup zip
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            ' source: http://stackoverflow.com/questions/106323/how-to-unzip-a-file-using-the-net-framework
            Using zip1 As ZipFile = ZipFile.Read(sBackupFile)
                Dim e As ZipEntry
                For Each e In zip1
                    ' An entry that cannot be extracted stops the restore and is reported, and the
                    ' flag below is then not set.
                    Try
                        'unzip out a directory, only for entries that land inside the image store
                        If IsInsideFolder(util.ImageStore, e.FileName) Then
                            ' Existing files with the same name are replaced by the archive copy;
                            ' files in the store that are not in the archive are left as they are.
                            e.Extract(util.ImageStore, ExtractExistingFileAction.OverwriteSilently)
                        End If
                    Catch exFile As Exception
                        Throw
                    End Try
                Next
            End Using

            'set the files restored flag for any application that needs to know this
            bFilesRestored = True

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Function IsInsideFolder(sBaseDir As String, sEntryName As String) As Boolean
        '----------------------------------------------------------------------
        ' checks that an archive entry resolves to a location within the base folder
        ' parameters: base folder, entry name
        ' return: true when the entry stays within the base folder
        '----------------------------------------------------------------------
        Dim sFullBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(sBaseDir), ".", sBaseDir))
        ' The trailing separator keeps a sibling folder from passing the prefix test: without it,
        ' "C:\Images2\a.jpg" would start with "C:\Images".
        If Not sFullBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sFullBase &= Path.DirectorySeparatorChar
        ' Path.Combine returns the entry name alone when it is rooted, and GetFullPath resolves
        ' any ".." segments, so an absolute entry name or one such as "..\x.jpg" resolves outside
        ' the base and fails the prefix test below.
        Dim sTarget As String = Path.GetFullPath(Path.Combine(sFullBase, sEntryName))
        ' The comparison ignores case because Windows paths are case-insensitive.
        Return sTarget.StartsWith(sFullBase, StringComparison.OrdinalIgnoreCase)
    End Function
    Private Sub DisplayMsg(sMsg As String, bIsSuccessMsg As Boolean)
        '----------------------------------------------------------------------
        ' displays activity msg
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'assign to the label as content
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)

            'set the style
            statMsgs.Style = IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError"))

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub
    Private Sub EnableForm(ByVal bEnable As Boolean)
        '----------------------------------------------------------------------
        ' this routine will enable/disable the form
        ' in general, any time the form is being chaged, this should be set to false
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Try
            'setup enablement
            txtFolderName.IsEnabled = bEnable
            cmdBrowse.IsEnabled = bEnable
            cmdExecute.IsEnabled = bEnable
            rdoBackup.IsEnabled = bEnable
            rdoRestore.IsEnabled = bEnable

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    '########################################################################################
    ' Property Methods
    '########################################################################################

    Public ReadOnly Property Files_Restored() As Boolean
        '----------------------------------------------------------------------
        ' This readonly value acts a flag telling the app to refresh all the collections
        ' parameters: 
        ' return: 
        '----------------------------------------------------------------------
        Get
            ' This becomes True only after a restore completes its loop, and it stays True for the
            ' rest of this window's lifetime.
            Return bFilesRestored
        End Get
    End Property
End Class
