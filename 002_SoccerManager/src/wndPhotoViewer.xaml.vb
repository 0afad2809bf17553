' Shows the JPEG photos stored for one team's season as a list of thumbnails, with a full-size
' viewer, zoom, previous/next navigation, deletion and drag-and-drop import. On load the window
' fills a team/season menu, creating a default team and season when none exist. The chosen season
' sets the folder under the image store that Refresh reads. Refresh clears the list and the Photos
' collection, then AddPhotosInFolder builds one ListBoxItem per file, each holding its full path
' in Tag for ShowPhoto and DeleteCurrentPhoto. Dropped JPEGs are shrunk by ResizeAndCopy into that
' folder, and then the list is rebuilt.
Imports System.Collections.Generic
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Class wndPhotoViewer
    ''' <summary>
    ''' One ScaleTransform is shared by every thumbnail's LayoutTransform, so changing its scale
    ''' resizes all thumbnails at once; the 3.0 start value matches the 3 that refreshButton_Click
    ''' puts back on zoomSlider.
    ''' </summary>
    Dim st As ScaleTransform = New ScaleTransform(3.0, 3.0)
    Dim dummyNode As Object = Nothing

    Dim photos As Photos = New Photos
    Dim team As clsTeams
    Dim season As clsSeasons
    Dim lstTeams As ObservableCollection(Of clsTeamRec)
    Dim notify As clsNotify
    Dim mySeason As clsSeasonRec
    Dim util As clsUtilityLib
    ''' <summary>
    ''' Folder of the selected season, built in NewSeasonSelected; it stays empty until a season is
    ''' chosen.
    ''' </summary>
    Dim sCurrentFolder As String = ""
    Private Sub wndPhotoViewer_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The helpers are created before FillTeamSeasonMenu runs, because that method uses
            ' team, season and notify.
            notify = New clsNotify
            lstTeams = New ObservableCollection(Of clsTeamRec)
            team = New clsTeams
            season = New clsSeasons
            util = New clsUtilityLib

            ' Attaching the routed Click handler to the parent menu catches clicks that bubble up
            ' from every generated child item, so one handler serves all seasons.
            mnuSeasonSel.AddHandler(MenuItem.ClickEvent, New RoutedEventHandler(AddressOf SeasonMenuItem_Click))

            'Fill team/season menu.

            FillTeamSeasonMenu()
        Catch ex As Exception
            Dim oErr As New clsErrorHandler
            Dim sCurrentProcedure As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Error loading teams and seasons.", sCurrentProcedure, oErr.InsertError(sCurrentProcedure), "Program Error")
        End Try

    End Sub
    ''' <summary>
    ''' e.OriginalSource is the menu item that was actually clicked. mySeason must already be set,
    ''' because its runtime type is what the header is compared against.
    ''' </summary>
    Private Sub SeasonMenuItem_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim mnuItem As MenuItem = e.OriginalSource
            ' Only items whose Header is a season record switch the season; clicks on items with
            ' headers of other types are ignored.
            If mnuItem.Header.GetType Is mySeason.GetType Then
                mySeason = mnuItem.Header
                NewSeasonSelected()
            End If

        Catch ex As Exception
            Dim oErr As New clsErrorHandler
            Dim sCurrentProcedure As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Error selecting season.", sCurrentProcedure, oErr.InsertError(sCurrentProcedure), "Program Error")
        End Try
    End Sub
    Private Sub NewSeasonSelected()
        Try
            lblSeason.Content = mySeason.Team_Name & " - " & mySeason.Season_Name
            ' Example: an image store of C:\Img, team "My Team" and season "2024 Season" give
            ' C:\Img\My Team\2024 Season.
            sCurrentFolder = util.ImageStore() & "\" & mySeason.Team_Name & "\" & mySeason.Season_Name
            ' Invoke runs Refresh on the window's dispatcher and waits for it to finish, so the
            ' list is rebuilt before this method returns.
            Me.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New System.Threading.ThreadStart(AddressOf Me.Refresh))
        Catch ex As Exception
            Dim oErr As New clsErrorHandler
            Dim sCurrentProcedure As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Error loading season photos.", sCurrentProcedure, oErr.InsertError(sCurrentProcedure), "Program Error")
        End Try
    End Sub
    ''' <summary>
    ''' Errors are re-thrown with this method's name as a prefix and are reported by
    ''' wndPhotoViewer_Loaded.
    ''' </summary>
    Private Sub FillTeamSeasonMenu()
        'Sets lstTeams collection to all teams/seasons that exist in the db
        Try
            lstTeams = team.GetTeams

            If lstTeams.Count = 0 Then 'No team present. Create one.
                Dim oTeam As New clsTeamRec
                oTeam.Team_Name = "My Team"
                oTeam.Team_Description = "First Team"
                oTeam.Sort_Order = 1
                ' The season is created only if AddTeam succeeds, and its Team_ID is read from
                ' oTeam after AddTeam returns.
                If team.AddTeam(oTeam, "") Then
                    Dim oSeason As New clsSeasonRec
                    oSeason.Season_Name = Now.Year & " Season"
                    oSeason.Season_Description = "First Season"
                    oSeason.Max_Players_On_Field = 11
                    oSeason.Number_Of_Breaks = 2
                    oSeason.Team_ID = oTeam.Team_ID
                    If season.AddSeason(oSeason, "") Then
                        notify.SuccessNotification("A new Team and Season have been created." & vbNewLine _
                                                   & "Please modify these items by selecting 'Teams...' and 'Seasons...' from the menu.", "Success")
                    End If
                End If
                ' The teams are read again so the menu shows the records just saved.
                lstTeams = team.GetTeams
            End If

            mnuSeasonSel.DataContext = lstTeams
            Dim fooBinding As New Windows.Data.Binding()
            ' A Binding with no path binds ItemsSource to the DataContext itself, which is
            ' lstTeams.
            mnuSeasonSel.SetBinding(ItemsControl.ItemsSourceProperty, fooBinding)

            ' A season passed in through SeasonRec before loading is kept; otherwise the first
            ' season of the first team is used, which requires that team to have at least one
            ' season.
            If mySeason Is Nothing Then
                If lstTeams.Count > 0 Then
                    mySeason = lstTeams(0).Seasons(0)
                Else
                    notify.WarningNotification("Please create a season before accessing this window.", "Missing Data Values")
                    Exit Sub
                End If
            End If

            'Set the first/current season to be viewed
            NewSeasonSelected()

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." &
                                    System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Also called by the previous and next buttons after they change the selection. The Tag read
    ''' here is the full file path set in AddPhotosInFolder.
    ''' </summary>
    Private Sub ShowPhoto(ByVal sender As Object, ByVal e As EventArgs)
        'Context: PictureBox
        'Purpose: Double-Click
        ' Display photo & ZoomSlider
        Dim path As String = TryCast(TryCast(pictureBox.SelectedItem, ListBoxItem).Tag, String)
        imageView.Visibility = Visibility.Visible
        backButton.Visibility = Visibility.Visible ' Display back button
        image.Source = New BitmapImage(New Uri(path))
    End Sub

    ''' <summary>
    ''' A missing folder raises DirectoryNotFoundException, which is an IOException, so a season
    ''' with no folder yet shows an empty list. Items added before a failure stay in the list.
    ''' </summary>
    Private Sub AddPhotosInFolder(ByVal folder As String)
        Try


            ' On Windows the "*.jpg" pattern matches without regard to case.
            For Each photo As String In Directory.GetFiles(folder, "*.jpg")
                Dim oPhoto As New Photo(photo)
                ' The photos collection is kept in step with the list items, and Refresh clears
                ' both.
                photos.Add(oPhoto)

                Dim item As New ListBoxItem()
                item.Padding = New Thickness(3, 8, 3, 8)
                ' Double-clicking a thumbnail opens it in the full-size viewer.
                AddHandler item.MouseDoubleClick, AddressOf ShowPhoto

                ' Scale
                Dim transformGroup As New TransformGroup()
                transformGroup.Children.Add(st)
                ' Rotate
                transformGroup.Children.Add(New RotateTransform())
                item.LayoutTransform = transformGroup


                item.Tag = photo ' Tag
                Dim thumbnail As New Image()
                ' The 35-unit height is scaled by st, so at the default 3.0 a thumbnail shows
                ' about 105 units tall.
                thumbnail.Height = 35
                Dim photoUri As New Uri(photo)
                Dim WICDecoder As System.Windows.Media.Imaging.BitmapDecoder = System.Windows.Media.Imaging.BitmapDecoder.Create(photoUri, System.Windows.Media.Imaging.BitmapCreateOptions.DelayCreation, System.Windows.Media.Imaging.BitmapCacheOption.Default)

                thumbnail.Source = New BitmapImage(photoUri)
                Dim name As New TextBlock() ' Name

                name.Text = IO.Path.GetFileName(photo)

                Dim dateTime As New TextBlock() ' DateTime

                dateTime.Text = oPhoto.DateTime.ToString()

                Dim stackPanel As New StackPanel()
                stackPanel.Children.Add(name)
                stackPanel.Children.Add(dateTime)
                ' The tooltip shows the file name and last-write time taken from the Photo record.
                item.ToolTip = stackPanel
                item.Content = thumbnail
                pictureBox.Items.Add(item)
            Next
        Catch ex As UnauthorizedAccessException

        Catch ex As System.IO.IOException

        End Try
    End Sub

    ''' <summary>
    ''' The Finally restores the cursor even when loading fails; exceptions still reach the caller.
    ''' </summary>
    Private Sub Refresh()
        Try

            Me.Cursor = Cursors.Wait
            imageView.Visibility = Visibility.Hidden ' Hide image viewer & zoomSlider
            backButton.Visibility = Visibility.Hidden ' Hide Back Button

            ' Both collections are cleared first, so a reload never shows duplicates.
            pictureBox.Items.Clear()
            photos.Clear()


            AddPhotosInFolder(sCurrentFolder)

        Finally
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub

    Private Sub pictureBox_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        ' An empty AddedItems means the selection was cleared, so the navigation and delete
        ' buttons are disabled and dimmed to half opacity.
        If e.AddedItems.Count = 0 Then
            previousButton.IsEnabled = False
            previousButton.Opacity = 0.50
            nextButton.IsEnabled = False
            nextButton.Opacity = 0.50
            deleteButton.IsEnabled = False
            deleteButton.Opacity = 0.50
        Else
            previousButton.IsEnabled = True
            previousButton.Opacity = 1.0
            nextButton.IsEnabled = True
            nextButton.Opacity = 1.0
            deleteButton.IsEnabled = True
            deleteButton.Opacity = 1.0
        End If
    End Sub
    ''' <summary>
    ''' Deletes the file named by the selected item's Tag after the user confirms. If the delete
    ''' fails, an error is shown and the item stays in the list. The matching entry in photos
    ''' remains until the next Refresh.
    ''' </summary>
    Private Sub DeleteCurrentPhoto()
        Dim path As String = TryCast(TryCast((pictureBox.SelectedItem), ListBoxItem).Tag, String)

        If Windows.MessageBox.Show("Are you sure you want to delete '" & path & "'?", "Delete Picture", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            Try

                File.Delete(path)
                pictureBox.Items.Remove(pictureBox.SelectedItem)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Cannot Delete File", MessageBoxButton.OK, MessageBoxImage.Error)

            End Try
        End If
    End Sub
    Private Sub backButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        imageView.Visibility = Visibility.Hidden ' Hide image viewer & zoomSlider
        backButton.Visibility = Visibility.Hidden ' Hide Back Button
    End Sub
    Private Sub zoomSlider_ValueChanged(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Both axes get the same value so thumbnails keep their proportions.
        st.ScaleX = zoomSlider.Value
        st.ScaleY = zoomSlider.Value

    End Sub

    Private Sub previousButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Wraps backwards: from index 0 it goes to the last item, and with nothing selected (-1)
        ' the index becomes -2 and also goes to the last item.
        Dim index As Integer = pictureBox.SelectedIndex - 1

        If index < 0 Then
            index = pictureBox.Items.Count - 1

        End If
        ' Setting IsSelected changes SelectedItem, which ShowPhoto then reads.
        TryCast(pictureBox.Items.Item(index), ListBoxItem).IsSelected = True
        pictureBox.ScrollIntoView(pictureBox.SelectedItem)
        ShowPhoto(sender, e)
    End Sub

    Private Sub nextButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Wraps forwards: from the last index (Count - 1) it goes to 0, and with nothing selected
        ' (-1) it starts at the first item.
        Dim index As Integer = pictureBox.SelectedIndex + 1

        If index = pictureBox.Items.Count Then
            index = 0

        End If
        TryCast(pictureBox.Items.Item(index), ListBoxItem).IsSelected = True
        pictureBox.ScrollIntoView(pictureBox.SelectedItem)
        ShowPhoto(sender, e)
    End Sub
    Private Sub deleteButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        DeleteCurrentPhoto()
    End Sub

    Private Sub pictureBox_Drop(sender As Object, e As System.Windows.DragEventArgs) Handles pictureBox.Drop
        Try

            ' Only file drops are handled; the list is refreshed afterwards even when nothing was
            ' copied.
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim fileList As String() = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())

                For Each file As String In fileList
                    Dim fi As FileInfo = My.Computer.FileSystem.GetFileInfo(file)

                    ' The check looks for ".jpg" or ".JPG" anywhere in the name, so mixed-case
                    ' extensions such as ".Jpg" are skipped.
                    If fi.Name.Contains(".jpg") Or fi.Name.Contains(".JPG") Then
                        ' The season folder is created on first use so the copy has somewhere to
                        ' go.
                        If My.Computer.FileSystem.DirectoryExists(sCurrentFolder) = False Then My.Computer.FileSystem.CreateDirectory(sCurrentFolder)
                        ' The slider (0 to 90 %) is the fraction removed, as ResizeAndCopy takes
                        ' it; at 0 the picture keeps its size.
                        ResizeAndCopy(file, sCurrentFolder & "\" & fi.Name, resizeSlider.Value)
                    End If
                Next
            End If
            Me.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New System.Threading.ThreadStart(AddressOf Me.Refresh))
        Catch ex As Exception
            Dim oErr As New clsErrorHandler
            Dim sCurrentProcedure As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not add picture.", sCurrentProcedure, oErr.InsertError(sCurrentProcedure), "Program Error")
        End Try
    End Sub

    ''' <summary>
    ''' Writes sSrc to sDest as a JPEG, scaled down by percentResize. Any failure is re-thrown with
    ''' this method's name as a prefix and is reported by pictureBox_Drop.
    ''' </summary>
    Private Sub ResizeAndCopy(ByVal sSrc As String, ByVal sDest As String, ByVal percentResize As Double)
        Dim oImage As System.Drawing.Bitmap = Nothing
        Dim newImage As System.Drawing.Bitmap = Nothing
        Dim g As System.Drawing.Graphics = Nothing
        Try
            oImage = New System.Drawing.Bitmap(sSrc)
            ' Example: a width of 1000 and percentResize 0.25 give 1000 - 250 = 750; a value of 1
            ' or more leaves a size of zero or less, and the Bitmap constructor then throws.
            Dim nWidth As Integer = oImage.Width - oImage.Width * percentResize
            Dim nHeight As Integer = oImage.Height - oImage.Height * percentResize
            newImage = New System.Drawing.Bitmap(nWidth, nHeight)
            g = System.Drawing.Graphics.FromImage(newImage)
            ' Bicubic interpolation gives a smoother result when shrinking.
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(oImage, New System.Drawing.Rectangle(0, 0, nWidth, nHeight), _
                            New System.Drawing.Rectangle(0, 0, oImage.Width, oImage.Height), _
                            System.Drawing.GraphicsUnit.Pixel)
            g.Dispose()

            ' The source bitmap is released before saving, so its file is no longer held open.
            oImage.Dispose()
            newImage.Save(sDest, System.Drawing.Imaging.ImageFormat.Jpeg)
            newImage.Dispose()

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                                    System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message, ex)

        Finally
            ' The Finally also releases the bitmaps and graphics object when an exception stops
            ' the steps above.
            If g IsNot Nothing Then g.Dispose()
            If oImage IsNot Nothing Then oImage.Dispose()
            If newImage IsNot Nothing Then newImage.Dispose()
        End Try
    End Sub

    Private Sub refreshButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Resets the zoom to the same scale st starts with before the folder is reloaded.
            zoomSlider.Value = 3
            Me.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New System.Threading.ThreadStart(AddressOf Me.Refresh))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Lets the caller choose the season before the window loads; FillTeamSeasonMenu keeps it
    ''' instead of picking the first season.
    ''' </summary>
    Public WriteOnly Property SeasonRec() As clsSeasonRec
        Set(value As clsSeasonRec)
            mySeason = value
        End Set
    End Property
End Class

Public Class Photo
    Private m_name As String
    Private m_dateTime As DateTime
    Private m_size As String
    Private m_path As String
    ''' <summary>
    ''' Reads the file's facts once, when the object is built; later changes to the file are not
    ''' reflected.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        Dim info As FileInfo = New FileInfo(filename)
        ' Integer division rounds down: 2,500 bytes give "2 KB", under 1,024 give "0 KB", and
        ' 1,536,000 give "1,500 KB".
        m_size = (info.Length \ 1024).ToString("N0") + " KB"
        m_dateTime = info.LastWriteTime
        m_name = info.Name
        m_path = info.DirectoryName
    End Sub


    Public ReadOnly Property Name() As String
        Get
            Return m_name
        End Get
    End Property

    Public ReadOnly Property DateTime() As DateTime
        Get
            Return m_dateTime
        End Get
    End Property

    Public ReadOnly Property Size() As String
        Get
            Return m_size
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            Return m_path
        End Get
    End Property

    Public ReadOnly Property FullPath() As String
        Get
            ' Joins the stored directory and file name back into one path, which OnPhotoDeleted
            ' compares against event paths.
            Return IO.Path.Combine(Path, Name)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return FullPath
    End Function
End Class

Public Class Photos
    Inherits Collection(Of Photo)
    ''' <summary>
    ''' Holds file watchers by key; ClearItems empties it together with the photos.
    ''' </summary>
    Private watchers As Dictionary(Of String, FileSystemWatcher) = New Dictionary(Of String, FileSystemWatcher)()
    Public Event ItemsUpdated As EventHandler
    ''' <summary>
    ''' Clear() on the collection calls this override, so Refresh resets the watchers as well.
    ''' </summary>
    Protected Overrides Sub ClearItems()
        MyBase.ClearItems()
        watchers.Clear()
    End Sub
    ''' <summary>
    ''' Removes the first photo whose FullPath equals the deleted file's path. ItemsUpdated is
    ''' raised even when no match is found.
    ''' </summary>
    Private Sub OnPhotoDeleted(sender As Object, e As FileSystemEventArgs)
        Dim index As Integer = -1

        For i As Integer = 0 To Items.Count - 1

            If Items(i).FullPath = e.FullPath Then
                index = i
                Exit For
            End If
        Next
        If index >= 0 Then
            Items.RemoveAt(index)
        End If
        RaiseEvent ItemsUpdated(Me, New EventArgs())
    End Sub
End Class
