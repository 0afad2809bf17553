Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Public Class wndAddSeason
    Inherits System.Windows.Window

    Dim season As clsSeasons
    Dim myTeam As clsTeamRec
    Dim mySeason As clsSeasonRec
    Dim sImagePath As String
    Dim sImageName As String
    Dim bEditing As Boolean = False
    Dim util As clsUtilityLib
    ''' <summary>
    ''' These are kept as fields because edit setup selects them by reference.
    ''' </summary>
    Dim QuarterComboBoxItem As New ComboBoxItem()
    Dim HalfComboBoxItem As New ComboBoxItem()
    Dim bSeasonSaved As Boolean
    Dim notify As clsNotify
    Dim iMaxPlayers As Integer

    ''' <summary>
    ''' After a delete mySeason is Nothing. Reading IsDirty then throws, the exception is swallowed,
    ''' and the window closes without asking.
    ''' </summary>
    Private Sub wndAddSeason_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            'Warn user unsaved rows could be lost if program closed?
            If mySeason.IsDirty Then
                ' A False answer cancels the close and keeps the edits on screen.
                If notify.QuestionNotification("There are unsaved records. Continue?", "Continue?") = False Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

    Private Sub wndAddSeason_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            season = New clsSeasons
            util = New clsUtilityLib
            notify = New clsNotify
            SetupComboBox()
            ' SetupComboBox must run first, because SetupForEdit selects combo items and season
            ' type values that only exist once it has filled the combos.
            If bEditing = True Then
                Me.SetupForEdit()
            Else
                Me.SetupForAdd()
            End If
            DisplayMsg("Window Loaded!", True)
        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMessage As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not load window.", sMessage, myHandler.InsertError(sMessage), "Program Error")
        End Try
    End Sub

    Private Sub SetupComboBox()
        Try
            'Combo Box setup (drop down for the amount of breaks aka. halves or quarters)
            'Load combo items for binding
            HalfComboBoxItem.Content = "Halves"
            QuarterComboBoxItem.Content = "Quarters"
            cbNumBreaks.Items.Add(HalfComboBoxItem)
            cbNumBreaks.Items.Add(QuarterComboBoxItem)
            ' Selecting here raises cbNumBreaks_SelectionChanged. In add mode mySeason is still
            ' Nothing at this point, so that handler's exception is swallowed.
            cbNumBreaks.SelectedItem = HalfComboBoxItem
            'Create objects
            Dim SeasonTypes As New ObservableCollection(Of clsSeasonTypeRec)
            Dim seasonTypeCls As New clsSeasonType
            Dim mySeasonTypesBinding As Binding = New Binding
            SeasonTypes = seasonTypeCls.GetSeasonTypes(True)
            Me.cbSeasonType.DataContext = SeasonTypes
            mySeasonTypesBinding = New Binding
            ' A binding with no path binds ItemsSource to the DataContext itself, which is the
            ' season type collection.
            cbSeasonType.SetBinding(ComboBox.ItemsSourceProperty, mySeasonTypesBinding)
            ' SelectedValue is Season_Type_ID, which is both saved and set back when editing.
            Me.cbSeasonType.SelectedValuePath = "Season_Type_ID"
            Me.cbSeasonType.DisplayMemberPath = "Season_Type"
            Me.cbSeasonType.SelectedIndex = 0
        Catch ex As Exception
            ' Each rethrow prefixes "Class.Method->", so messages chain. For example,
            ' "wndAddSeason.wndAddSeason_Loaded->wndAddSeason.SetupForEdit->" followed by the
            ' original message.
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' This must run after mySeason is assigned. Assigning a new record later would leave these
    ''' controls bound to the old one.
    ''' </summary>
    Private Sub BindSeasonToControls()
        Try
            'Bind controls to season class.
            Me.SeasonDataState.DataContext = mySeason
            Me.myMod.DataContext = mySeason
            Me.cmdSaveSeason.DataContext = mySeason
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub SetupForEdit()
        Try
            Dim games As New clsGames
            Dim schemes As New clsSchemes
            Dim seasonGamesCount As Integer = 0
            Dim schemesCount As Integer = 0
            Dim bDisable As Boolean = False

            cmdDeleteSeason.Visibility = Windows.Visibility.Visible

            'get game count for season, if the same season is assigned to 
            'a game we don't want to let the user modify game specific 
            'information.
            seasonGamesCount = games.GetGamesForSeason(mySeason.Season_ID).Count
            schemesCount = schemes.GetSchemeCountForSeason(mySeason.Season_ID)

            'If no game is assigned and there is no picture and no schemes then they 
            'can edit these fields.
            bDisable = (seasonGamesCount = 0) And (schemesCount = 0) And (mySeason.Season_Picture = "")
            'Set dirty flag back to unchanged.
            mySeason.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            Me.txtMaxPlayers.IsEnabled = bDisable
            Me.cbNumBreaks.IsEnabled = bDisable
            Me.txtSeasonName.IsEnabled = bDisable

            'setup season controls.
            Me.lblTeamName.Content = mySeason.Team_Name
            Me.txtSeasonName.Text = mySeason.Season_Name
            Me.txtMaxPlayers.Text = mySeason.Max_Players_On_Field
            txtSeasonDesc.Text = mySeason.Season_Description
            cbNumBreaks.SelectedItem = IIf(mySeason.Number_Of_Breaks = 4, QuarterComboBoxItem, HalfComboBoxItem)
            cbSeasonType.SelectedValue = mySeason.Season_Type_ID
            ' A break time of 0 or less is shown as an empty box.
            txtBreakTime.Text = If(mySeason.Break_Time > 0, mySeason.Break_Time, "")

            'bind controls to season object
            BindSeasonToControls()

            'Handle picture task by default set image source to nothing.
            Me.imgSeasonPic.Source = Nothing

            If mySeason.Season_Picture <> "" Then
                'Setup controls based upon what is available in the recordset.
                'read image data
                Dim SeasonPic As New BitmapImage
                'Just get the name of the image from the path and jam the 2 path pieces back together.
                'stream is used to hold the image in memory so setting the image does not lock it.
                Dim seasonImageStream As New IO.FileStream(util.ImageStore & mySeason.Season_Picture, IO.FileMode.Open, IO.FileAccess.Read)
                Dim buffer(seasonImageStream.Length) As Byte
                seasonImageStream.Read(buffer, 0, buffer.Length)
                seasonImageStream.Close()
                Dim seasonDataStream As New IO.MemoryStream(buffer)
                SeasonPic.BeginInit()
                SeasonPic.StreamSource = seasonDataStream
                ' Only the width is set, so WPF scales the height to keep the aspect ratio and
                ' decodes a smaller bitmap.
                SeasonPic.DecodePixelWidth = 200
                SeasonPic.EndInit()
                'Set image into screen control
                Me.imgSeasonPic.Source = SeasonPic
                seasonImageStream = Nothing
                SeasonPic = Nothing
                seasonDataStream = Nothing
            End If
            'Set season record to unchanged
            mySeason.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub SetupForAdd()
        Try
            'setup presets, delete button not needed when adding season
            cmdDeleteSeason.Visibility = Windows.Visibility.Collapsed
            Me.lblTeamName.Content = myTeam.Team_Name
            mySeason = New clsSeasonRec
            mySeason.Team_ID = myTeam.Team_ID
            mySeason.Team_Name = myTeam.Team_Name
            ' A new record starts Unchanged, so closing without edits does not prompt.
            mySeason.EntityState = clsDirtyDog.EntityStateEnum.Unchanged
            'bind controls to season object
            BindSeasonToControls()
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdBrowsePic_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim ofd As New Microsoft.Win32.OpenFileDialog
            'display browse dialog and return image path.
            'setup default folder to user's pictures file.
            'Set delfault file type to filter
            ofd.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyPictures
            ofd.Filter = "JPEG Files|*.jpg"
            If ofd.ShowDialog() Then
                'if file selected set image path to full file name 
                'and safe file name to just file name 
                sImagePath = ofd.FileName
                sImageName = ofd.SafeFileName

                'display image
                Dim Image As New BitmapImage
                'reset image before load
                Me.imgSeasonPic.Source = Nothing
                Image.BeginInit()
                Image.UriSource = New Uri(sImagePath)
                Image.DecodePixelWidth = 200
                Image.EndInit()
                Me.imgSeasonPic.Source = Image
                'Set dirty flag back to unchanged and then to modified
                'makes sure one change is detected for on the fly save
                'game class.
                If mySeason.IsDirty = False Then
                    mySeason.EntityState = clsDirtyDog.EntityStateEnum.Modified
                    mySeason.RowHeaderPropChange()
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    Private Sub cmdSaveSeason_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            'Determine if we have something to save
            If txtSeasonName.Text <> "" And txtMaxPlayers.Text <> "" Then
                If bEditing = False Then
                    'Setup object to save
                    mySeason.Season_Name = txtSeasonName.Text
                    mySeason.Team_ID = myTeam.Team_ID
                    mySeason.Max_Players_On_Field = txtMaxPlayers.Text
                    ' cbNumBreaks.Text is the selected item's content. "Quarters" stores 4 and
                    ' anything else stores 2, matching the edit setup, which shows Quarters only
                    ' for 4.
                    mySeason.Number_Of_Breaks = IIf(cbNumBreaks.Text = "Quarters", 4, 2)
                    ' Val: an empty break-minutes box (no break time) gives 0, as the edit setup shows it.
                    mySeason.Break_Time = Val(txtBreakTime.Text)
                    mySeason.Season_Description = txtSeasonDesc.Text
                    mySeason.Season_Type_ID = cbSeasonType.SelectedValue
                    ' The picture path is relative to the image store and is built from the names.
                    ' For team "Hawks" and season "Fall" it is \Hawks\Fall\Hawks_Fall.jpg.
                    If sImageName <> "" Then mySeason.Season_Picture = "\" & mySeason.Team_Name & "\" & mySeason.Season_Name & "\" & mySeason.Team_Name & "_" & mySeason.Season_Name & ".jpg"
                    'save object
                    If season.AddSeason(mySeason, sImagePath) Then
                        DisplayMsg("Season Added!", True)
                        bSeasonSaved = True
                    End If
                Else
                    'Setup object to save
                    mySeason.Season_Name = txtSeasonName.Text
                    mySeason.Season_Description = txtSeasonDesc.Text
                    mySeason.Max_Players_On_Field = txtMaxPlayers.Text
                    mySeason.Number_Of_Breaks = IIf(cbNumBreaks.Text = "Quarters", 4, 2)
                    mySeason.Break_Time = Val(txtBreakTime.Text)
                    mySeason.Season_Type_ID = cbSeasonType.SelectedValue
                    'Check to see if an image has been added.  If so rename it else
                    'leave the same (may or may not have been previously setup).
                    If sImageName <> "" Then
                        mySeason.Season_Picture = "\" & mySeason.Team_Name & "\" & mySeason.Season_Name & "\" & mySeason.Team_Name & "_" & mySeason.Season_Name & ".jpg"
                    Else
                        'Get current image name if exists.
                        If mySeason.Season_Picture <> "" Then
                            sImageName = My.Computer.FileSystem.GetName(mySeason.Season_Picture)
                            ' The path is rebuilt from the current names, so a renamed season gets
                            ' a path under its new name.
                            mySeason.Season_Picture = "\" & mySeason.Team_Name & "\" & mySeason.Season_Name & "\" & mySeason.Team_Name & "_" & mySeason.Season_Name & ".jpg"
                        End If
                    End If
                    'save object
                    If season.UpdateSeason(mySeason, sImagePath) Then
                        DisplayMsg("Season Updated!", True)
                        bSeasonSaved = True
                    End If
                End If
                ' Cleared after every save attempt that has the required values, so a later save
                ' without browsing is not treated as a new picture.
                sImageName = ""
            Else
                notify.WarningNotification("Must have a season name and number of players.", "Missing Data Values")
            End If
        Catch ex As Exception
            ' Save errors are only shown to the user and are not passed to clsErrorHandler.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim txtBox As TextBox = CType(sender, TextBox)
            txtBox.SelectAll()
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)
        Try
            'Display game message to screen
            Me.lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both arguments, so both styles must exist as resources or this throws.
            Me.statMsgs.Style = IIf(bIsSuccessMsg, FindResource("ActivityMsgSuccess"), FindResource("ActivityMsgError"))
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The mode follows whichever property is set last before the window loads. Team_Record gives
    ''' add mode and needs myTeam, and Season_Record gives edit mode.
    ''' </summary>
    Public WriteOnly Property Team_Record() As clsTeamRec
        Set(ByVal value As clsTeamRec)
            myTeam = value
            bEditing = False
        End Set
    End Property

    Public WriteOnly Property Season_Record() As clsSeasonRec
        Set(ByVal value As clsSeasonRec)
            mySeason = value
            bEditing = True
        End Set
    End Property

    ''' <summary>
    ''' True after a successful add, update or delete, so the caller knows to refresh.
    ''' </summary>
    Public ReadOnly Property Season_Saved() As Boolean
        Get
            Return bSeasonSaved
        End Get
    End Property

    Private Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Try
            'this actions force the record into edit mode
            'this also forces the ctrlRecModified control to update any changes.
            If mySeason.IsDirty = False Then
                mySeason.EntityState = clsDirtyDog.EntityStateEnum.Modified
                mySeason.RowHeaderPropChange()
            End If
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Every key except Tab is consumed here, so the box only ever holds a number this handler
    ''' writes. Tab passes through so focus can still move.
    ''' </summary>
    Private Sub txtMaxPlayers_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        Try
            If txtMaxPlayers.Text.Trim() <> "" Then
                iMaxPlayers = txtMaxPlayers.Text
            Else
                iMaxPlayers = 0
            End If
            If e.Key <> Key.Tab Then
                Select Case e.Key
                    Case Key.Up
                        ' The arrows wrap within 1 to 11. Up at 11 gives 1, Down at 1 gives 11,
                        ' and an empty box (0) gives 1 on Up and 11 on Down. Digits can still
                        ' produce 0.
                        If iMaxPlayers + 1 < 12 Then
                            iMaxPlayers += 1
                        Else
                            iMaxPlayers = 1
                        End If
                    Case Key.Down
                        If iMaxPlayers - 1 >= 1 Then
                            iMaxPlayers -= 1
                        Else
                            iMaxPlayers = 11
                        End If
                    Case Else
                        iMaxPlayers = HandleNumberKeys(e, txtMaxPlayers.Text, 11, iMaxPlayers)
                End Select
                txtMaxPlayers.Text = iMaxPlayers.ToString("0")
                e.Handled = True
            End If
        Catch ex As Exception
            notify.ErrorNotification("Problem with entry.", ex.Message, "", "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a value from the last digit already in the box plus the pressed digit, kept only if
    ''' it is at most iMaxValue. With a max of 11: "1" then 1 gives 11; "1" then 5 gives 15, too
    ''' large, so 5; "11" then 2 gives 12, so 2; "0" then 7 gives 7. A non-digit key leaves sVal
    ''' empty, so iLastVal comes back unchanged.
    ''' </summary>
    Private Function HandleNumberKeys(ByVal e As System.Windows.Input.KeyEventArgs, ByVal sTxtBoxValue As String, ByVal iMaxValue As Integer, ByVal iLastVal As Integer) As Integer
        Try
            Dim sVal As String = ""
            Dim iValue As Integer
            Dim iUpdateValue As Integer = iLastVal
            Select Case e.Key
                Case Key.D1, Key.NumPad1
                    sVal = Right(sTxtBoxValue, 1) & "1"
                Case Key.D2, Key.NumPad2
                    sVal = Right(sTxtBoxValue, 1) & "2"
                Case Key.D3, Key.NumPad3
                    sVal = Right(sTxtBoxValue, 1) & "3"
                Case Key.D4, Key.NumPad4
                    sVal = Right(sTxtBoxValue, 1) & "4"
                Case Key.D5, Key.NumPad5
                    sVal = Right(sTxtBoxValue, 1) & "5"
                Case Key.D6, Key.NumPad6
                    sVal = Right(sTxtBoxValue, 1) & "6"
                Case Key.D7, Key.NumPad7
                    sVal = Right(sTxtBoxValue, 1) & "7"
                Case Key.D8, Key.NumPad8
                    sVal = Right(sTxtBoxValue, 1) & "8"
                Case Key.D9, Key.NumPad9
                    sVal = Right(sTxtBoxValue, 1) & "9"
                Case Key.D0, Key.NumPad0
                    sVal = Right(sTxtBoxValue, 1) & "0"
            End Select

            If Integer.TryParse(sVal, iValue) Then
                If iValue <= iMaxValue Then
                    iUpdateValue = iValue
                Else
                    'Value to large so strip off first value and try again.
                    sVal = Right(sVal, 1)
                    If Integer.TryParse(sVal, iValue) Then
                        If iValue <= iMaxValue Then iUpdateValue = iValue
                    End If
                End If
            End If
            Return iUpdateValue
        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Function

    Private Sub cmdDeleteSeason_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim sMessage As String = ""
            If notify.QuestionNotification("Delete this season?", "Continue?") = True Then
                ' DeleteSeason fills sMessage for both success and refusal, and the text is shown
                ' either way.
                If season.DeleteSeason(mySeason, sMessage) Then
                    DisplayMsg(sMessage, True)
                    bSeasonSaved = True
                    txtSeasonName.IsEnabled = False
                    txtMaxPlayers.IsEnabled = False
                    txtSeasonDesc.IsEnabled = False
                    cbNumBreaks.IsEnabled = False
                    cmdBrowsePic.IsEnabled = False
                    cmdSaveSeason.IsEnabled = False
                    cmdDeleteSeason.IsEnabled = False
                    ' From here on, handlers that touch mySeason throw and swallow the exception,
                    ' and Closing no longer prompts.
                    mySeason = Nothing
                Else
                    notify.WarningNotification(sMessage, "Can't Delete")
                End If
            End If

        Catch ex As Exception
            Dim myHandler As New clsErrorHandler
            Dim sMessage As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not delete season.", sMessage, myHandler.InsertError(sMessage), "Program Error")
        End Try
    End Sub

    Private Sub cbNumBreaks_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            'this actions force the record into edit mode
            'this also forces the ctrlRecModified control to update any changes.
            If mySeason.IsDirty = False Then
                mySeason.EntityState = clsDirtyDog.EntityStateEnum.Modified
                mySeason.RowHeaderPropChange()
            End If
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

    Private Sub cbSeasonType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            'this actions force the record into edit mode
            'this also forces the ctrlRecModified control to update any changes.
            If mySeason.IsDirty = False Then
                mySeason.EntityState = clsDirtyDog.EntityStateEnum.Modified
                mySeason.RowHeaderPropChange()
            End If
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

    Private Sub txtBreakTime_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles txtBreakTime.ValueChanged
        Try
            'this actions force the record into edit mode
            'this also forces the ctrlRecModified control to update any changes.
            If mySeason.IsDirty = False Then
                mySeason.EntityState = clsDirtyDog.EntityStateEnum.Modified
                mySeason.RowHeaderPropChange()
            End If
        Catch ex As Exception
            ex = Nothing
        End Try
    End Sub

End Class
