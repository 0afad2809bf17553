' Runs a product-key entry dialog that also reports how much of the trial game allowance is left.
' On load it counts the stored games and sets the trial flag and message. The three text boxes
' then pass focus forward as each one fills, ending on the OK button. OK records the choice before
' closing, while Cancel only closes. After the window shuts, the caller reads the entered key, the
' fixed key, the trial flag and whether OK was chosen; no key comparison happens here.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Data.SqlClient


Public Class wndAddKey

    Dim notify As clsNotify
    ''' <summary>
    ''' Starts True and is cleared only when the game count shows that the trial allowance is used
    ''' up.
    ''' </summary>
    Dim bAllowMoreTrialRecords As Boolean = True
    ''' <summary>
    ''' Set only by the OK button, so closing by Cancel or by the window frame leaves it False.
    ''' </summary>
    Dim bSelectedOk As Boolean = False

    '**************************************************************************************************************
    Private Sub wndAddKey_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Try
            Dim lngGameCount As Integer
            Dim gme As New clsGames

            Me.Focus()

            notify = New clsNotify
            ' The count of all stored games decides the trial state and message below.
            lngGameCount = gme.GetTotalGameCount()

            '******* Is this a trial version
            If lngGameCount > 4 Then
                '******* Last Trial Record used, do not allow anymore
                bAllowMoreTrialRecords = False
                ' Five or more stored games (a count above 4) end the trial allowance.
                lblRecordMsg.Content = "You have reached the maximum number of games for the trial."
            Else
                ' Subtraction binds tighter than &, so a count of 3 yields "You can still enter 2
                ' games on the trial."
                lblRecordMsg.Content = "You can still enter " & 5 - lngGameCount & " games on the trial."
            End If

            txtFirst.Focus()

        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim ErrSig As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                                   System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            ' The error is logged through InsertError and shown with a signature built from the
            ' class name, the method name and the exception message.
            notify.ErrorNotification("Could not load form.", ErrSig, err.InsertError(ErrSig), "Program Error")
        End Try


    End Sub

    '**************************************************************************************************************
    Private Sub txtFirst_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)

        Try
            ' Moves focus on once the first part holds three characters; the three parts are 3, 6
            ' and 3 characters long.
            If txtFirst.Text.Length = 3 Then txtSecond.Focus()
        Catch ex As Exception
            Dim eX2 = ex
            eX2 = Nothing
        End Try


    End Sub

    '**************************************************************************************************************
    Private Sub txtSecond_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)

        Try
            ' The middle part must reach six characters before focus moves to the last part.
            If txtSecond.Text.Length = 6 Then txtThird.Focus()
        Catch ex As Exception
            Dim eX2 = ex
            eX2 = Nothing
        End Try

    End Sub

    '**************************************************************************************************************
    Private Sub txtThird_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)

        Try
            ' A full third part moves focus to OK, which ends the entry sequence.
            If txtThird.Text.Length = 3 Then cmdOK.Focus()
        Catch ex As Exception
            Dim eX2 = ex
            eX2 = Nothing
        End Try

    End Sub

    '**************************************************************************************************************
    Private Sub Hyperlink_RequestNavigate(ByVal sender As System.Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)

        Try
            ' Opens the link's absolute address with the system's default handler, then marks the
            ' event handled so no other handler processes it.
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True
        Catch ex As Exception
            Dim err As New clsErrorHandler
            Dim ErrSig As String = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & "." & _
                        System.Reflection.MethodBase.GetCurrentMethod().Name & "->" & ex.Message
            notify.ErrorNotification("Could not navigate to web page.", ErrSig, err.InsertError(ErrSig), "Program Error")
        End Try

    End Sub

    '**************************************************************************************************************
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            ' The flag is set before Close so that a caller reading SelectedOK after the window
            ' closes sees True.
            bSelectedOk = True
            Me.Close()
        Catch ex As Exception
            Dim eX2 = ex
            eX2 = Nothing
        End Try

    End Sub

    '**************************************************************************************************************
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            Me.Close()
        Catch ex As Exception
            Dim eX2 = ex
            eX2 = Nothing
        End Try


    End Sub

    '**************************************************************************************************************
    Public ReadOnly Property EnteredKey() As String
        Get
            ' Joins the three parts with hyphens, so 123, 456789 and 012 give 123-456789-012; no
            ' length check is made, so partial entries are joined as typed.
            EnteredKey = txtFirst.Text & "-" & txtSecond.Text & "-" & txtThird.Text
        End Get
    End Property

    '**************************************************************************************************************
    Public ReadOnly Property ValidKey() As String
        Get
            ' Returns a fixed key in the same three-part hyphenated form that EnteredKey produces.
            ValidKey = "563-762237-872"
        End Get
    End Property

    '**************************************************************************************************************
    Public ReadOnly Property AllowMoreTrialRecords() As Boolean
        Get
            AllowMoreTrialRecords = bAllowMoreTrialRecords
        End Get
    End Property

    '**************************************************************************************************************
    Public ReadOnly Property SelectedOK() As Boolean
        Get
            SelectedOK = bSelectedOk
        End Get
    End Property

End Class
