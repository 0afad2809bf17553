' A WPF window for creating or editing one drill record. Text boxes and two lookup combo boxes are
' filled through a clsDrills object, and saves go back through it. A caller can pass an existing
' record in through DrillRec before the window loads. On load the lookups are filled, the record
' is shown with its change state reset, and it is bound to the save button and myMod. Saving looks
' up or creates the drill type and age group IDs, then inserts or updates the record and sets
' Drill_Saved for the caller to read.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Data

Public Class wndAddDrill

    Private notify As clsNotify
    Private drill As clsDrills
    Private util As clsUtilityLib
    ''' <summary>
    ''' Starts as a fresh record, so the window opens blank unless DrillRec is set first; a Drill_ID
    ''' of -1 makes cmdSave_Click insert rather than update.
    ''' </summary>
    Private myDrill As New clsDrillRec
    ''' <summary>
    ''' Exposed through Drill_Saved so the caller can tell after closing whether anything was
    ''' written.
    ''' </summary>
    Private bDrillSaved As Boolean = False

#Region "Events"

    ''' <summary>
    ''' Prompts only when the record is dirty, and answering no cancels the close; any exception is
    ''' swallowed, so a failure here never keeps the window open.
    ''' </summary>
    Private Sub wndAddDrill_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Try

            If myDrill IsNot Nothing Then
                If myDrill.IsDirty Then
                    If notify.QuestionNotification("Drill has not been saved. Continue?", "Continue?") = False Then
                        e.Cancel = True
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub wndAddDrill_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Try

            drill = New clsDrills
            notify = New clsNotify
            util = New clsUtilityLib

            ' The lists are filled before GetDrillInfo, because setting SelectedValue to an ID
            ' only selects something once items with that ID exist.
            Call FillComboBoxes(True, True)
            If myDrill IsNot Nothing Then Call GetDrillInfo()
            Call BindToControls()
            Call DisplayMsg("Window Loaded!", True)

        Catch ex As Exception

            Dim errHandler As New clsErrorHandler

            Dim sTitle As String = "Program Error"
            ' The message names this class and method in front of the exception text; InsertError
            ' logs it and returns an ID that is shown to the user.
            Dim sMsg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message
            Dim sCaption As String = "Could not load window."
            Dim sErrID As String = errHandler.InsertError(sMsg)

            'let the user know there a problem
            Call notify.ErrorNotification(sCaption, sMsg, sErrID, sTitle)

        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            Dim oDrillType As New clsDrillTypeRec
            Dim oAgeGroup As New clsAgeGroupRec
            Dim iDrillTypeID As Integer = -1
            Dim iAgeGroupID As Integer = -1

            'validate before saving
            If txtDrillName.Text = "" Or txtDrill.Text = "" Then
                ' Both the name and the drill text are required, while the type and the age group
                ' may be left blank.
                notify.WarningNotification("Please enter a drill and a drill name!", "Missing Data Values")
                Return
            End If

            'check to see if a drill type combo box value exists. a blank drill type
            'is aloud
            If cbDrillType.Text <> "" Then

                ' A return of -1 is treated as no match for the typed text, which adds it as a new
                ' type.
                iDrillTypeID = drill.GetDrillTypeID(cbDrillType.Text)

                'if this is a new type then add it to the tbl
                If iDrillTypeID = -1 Then
                    oDrillType.Drill_Type = cbDrillType.Text
                    iDrillTypeID = drill.AddDrillType(oDrillType)
                    ' Only the drill type list is reloaded so the new type appears; the reload
                    ' clears that combo's selection.
                    Call FillComboBoxes(False, True)
                End If

            End If

            'check to see if an age group combo box value exists. a blank age group
            'is aloud
            If cbAgeGroup.Text <> "" Then

                iAgeGroupID = drill.GetAgeGroupID(cbAgeGroup.Text)

                'if this is a new group then add it to the tbl
                If iAgeGroupID = -1 Then
                    oAgeGroup.Age_Group = cbAgeGroup.Text
                    iAgeGroupID = drill.AddAgeGroup(oAgeGroup)
                    ' Only the age group list is reloaded here, mirroring the drill type case
                    ' above.
                    Call FillComboBoxes(True, False)
                End If

            End If

            'update drill info
            myDrill.Age_Group_ID = iAgeGroupID
            ' A blank combo leaves its ID at -1, so for example an empty age group is stored as
            ' Age_Group_ID -1.
            myDrill.Drill_Type_ID = iDrillTypeID
            myDrill.Drill_Name = txtDrillName.Text
            myDrill.Drill = txtDrill.Text
            myDrill.Comments = txtComments.Text

            ' After a successful insert both lists are reloaded and GetDrillInfo runs again,
            ' resetting the record to Unchanged so closing no longer prompts.
            If myDrill.Drill_ID = -1 Then
                If drill.AddDrill(myDrill) Then
                    Call DisplayMsg("Drill Successfully Inserted!", True)
                    Call FillComboBoxes(True, True)
                    Call GetDrillInfo()
                End If
            Else
                If drill.UpdateDrill(myDrill) Then
                    Call DisplayMsg("Drill Successfully Updated!", True)
                    ' A list reloaded above for a new type or age group lost its selection, so the
                    ' saved IDs are selected again, as after an insert.
                    Call GetDrillInfo()
                End If
            End If


            ' Reached whenever no exception occurred, whether or not AddDrill or UpdateDrill
            ' returned True.
            bDrillSaved = True

        Catch ex As Exception

            Dim errHandler As New clsErrorHandler

            Dim sTitle As String = "Program Error"
            Dim sMsg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message
            Dim sCaption As String = "Could not save drill."
            Dim sErrID As String = errHandler.InsertError(sMsg)

            'let the user know there a problem
            Call notify.ErrorNotification(sCaption, sMsg, sErrID, sTitle)

        End Try

    End Sub

    Private Sub cmdNewDrill_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Try

            'create a new clsDrillRec obj where all the fields
            'are set to -1
            myDrill = New clsDrillRec

            ' The new record is rebound before the controls are cleared, so the save button and
            ' myMod follow the blank record.
            Call BindToControls()

            txtDrillName.Text = ""
            ' A SelectedIndex of -1 clears the visible selection; the Items.Count check skips
            ' empty lists.
            If cbDrillType.Items.Count > 0 Then cbDrillType.SelectedIndex = -1
            If cbAgeGroup.Items.Count > 0 Then cbAgeGroup.SelectedIndex = -1
            txtDrill.Text = ""
            txtComments.Text = ""

        Catch ex As Exception

            Dim errHandler As New clsErrorHandler

            Dim sTitle As String = "Program Error"
            Dim sMsg As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message
            Dim sCaption As String = "Could not clear window."
            Dim sErrID As String = errHandler.InsertError(sMsg)

            'let the user know there a problem
            Call notify.ErrorNotification(sCaption, sMsg, sErrID, sTitle)

        End Try

    End Sub

#End Region

#Region "Form Functions"

    ''' <summary>
    ''' An ID of -1, or any ID missing from a list, matches no item, so that combo is shown blank.
    ''' </summary>
    Private Sub GetDrillInfo()

        'populate window controls with the information from the clsDrillRec obj

        Try

            txtDrillName.Text = myDrill.Drill_Name
            cbDrillType.SelectedValue = myDrill.Drill_Type_ID
            cbAgeGroup.SelectedValue = myDrill.Age_Group_ID
            txtDrill.Text = myDrill.Drill
            txtComments.Text = myDrill.Comments

            'reset for comparison
            myDrill.EntityState = clsDirtyDog.EntityStateEnum.Unchanged

        Catch ex As Exception

            ' Wraps the error with a fixed prefix and keeps the original as the inner exception
            ' for the caller's handler.
            Throw New Exception("frmDrillSave.GetDrillInfo->" & ex.Message, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Each combo receives its list as DataContext and an empty Binding on ItemsSource, so the
    ''' items come straight from that DataContext. SelectedValue -1 then clears the selection.
    ''' </summary>
    Private Sub FillComboBoxes(ByVal bFillAgeGroups As Boolean, ByVal bFillDrillTypes As Boolean)

        Try

            Dim lst_AgeGroupRecs As New ObservableCollection(Of clsAgeGroupRec)
            Dim lst_DrillTypeRecs As New ObservableCollection(Of clsDrillTypeRec)
            Dim oBinding As New Binding

            'age group combo
            If bFillAgeGroups = True Then
                lst_AgeGroupRecs = drill.GetAgeGroups(False)
                cbAgeGroup.SelectedValuePath = "Age_Group_ID"
                cbAgeGroup.DisplayMemberPath = "Age_Group"
                cbAgeGroup.DataContext = lst_AgeGroupRecs
                cbAgeGroup.SetBinding(ComboBox.ItemsSourceProperty, oBinding)
                cbAgeGroup.SelectedValue = -1
            End If

            'drill type combo
            If bFillDrillTypes = True Then
                lst_DrillTypeRecs = drill.GetDrillTypes(False)
                cbDrillType.SelectedValuePath = "Drill_Type_ID"
                cbDrillType.DisplayMemberPath = "Drill_Type"
                cbDrillType.DataContext = lst_DrillTypeRecs
                cbDrillType.SetBinding(ComboBox.ItemsSourceProperty, oBinding)
                cbDrillType.SelectedValue = -1
            End If

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Must run again whenever myDrill is replaced, or these controls keep bindings to the old
    ''' record.
    ''' </summary>
    Private Sub BindToControls()

        Try

            cmdSave.DataContext = myDrill
            myMod.DataContext = myDrill

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Sub

    Private Sub DisplayMsg(ByVal sMsg As String, ByVal bIsSuccessMsg As Boolean)

        Try

            ' The message text is passed through util.AddTimeToMsg before it is shown.
            lblActivityMsg.Content = util.AddTimeToMsg(sMsg)
            ' IIf evaluates both FindResource calls, so both styles must exist or a missing key
            ' throws even when the other one was chosen.
            statMsgs.Style = CType(IIf(bIsSuccessMsg, Me.FindResource("ActivityMsgSuccess"), Me.FindResource("ActivityMsgError")), System.Windows.Style)

        Catch ex As Exception
            Throw New Exception(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & Reflection.MethodBase.GetCurrentMethod.Name & "->" & ex.Message, ex)
        End Try

    End Sub

#End Region

#Region "Text Box Changed"

    ''' <summary>
    ''' Only the first edit switches the record to Modified and raises RowHeaderPropChange; later
    ''' keystrokes find it dirty already and do nothing. Errors are ignored.
    ''' </summary>
    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)

        Try

            If myDrill.IsDirty = False Then
                myDrill.EntityState = clsDirtyDog.EntityStateEnum.Modified
                myDrill.RowHeaderPropChange()
            End If

        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Meant to be read after the window closes; it stays False unless a save pass completed.
    ''' </summary>
    Public ReadOnly Property Drill_Saved As Boolean
        Get
            Return bDrillSaved
        End Get
    End Property

    ''' <summary>
    ''' Must be set before the window loads, since Loaded is what displays the record through
    ''' GetDrillInfo.
    ''' </summary>
    Public WriteOnly Property DrillRec As clsDrillRec
        Set(ByVal myValue As clsDrillRec)
            myDrill = myValue
        End Set
    End Property

End Class
