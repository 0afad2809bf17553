' Holds one player's roster data for editing in a data grid and tracks which fields have been
' edited. Each editable setter compares the new value with the stored one. Only when they differ
' does it store the value, report a Modified state under that property's name, and call
' RowHeaderPropChange so the grid re-reads the row header color, which is computed from IsDirty.
' Birthdate drives derived read-only next-birthday values and a string form for display and entry.
' A second small class carries a player's evaluation with its season name, with no change
' tracking.
Imports System.Data.OleDb
Imports System.Windows.Controls
Imports System.Reflection


Public Class clsPlayerRec
    Inherits clsDirtyDog

    ''' <summary>
    ''' The player, season and team key setters store their value without calling DataStateChanged,
    ''' so assigning them does not report a modification.
    ''' </summary>
    Private iPlayerID As Integer
    Private iSeasonID As Integer
    Private iTeamID As Integer
    Private sPlayerName As String
    Private sPlayerFirstName As String
    Private sPlayerLastName As String
    Private sParent1 As String
    Private sParent2 As String
    Private sAddress As String
    Private sPhone1 As String
    Private sPhone2 As String
    Private sEmail As String
    Private dtBirthdate As Nullable(Of Date)
    Private sPlayerComments As String
    Private bIsActive As Boolean
    Private sUniformNumber As String
    Private sPlayerEval As String
    Private sRowHeaderText As String
    Private util As New clsUtilityLib

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Raises notices for both row header properties after any tracked edit. RowHeaderColor is
    ''' computed on each read, so without this notice the grid would keep showing the old color.
    ''' Failures are rethrown with the class and method name prefixed to the message, and the
    ''' original is kept as the inner exception.
    ''' </summary>
    Public Sub RowHeaderPropChange()
        Try
            'tell the datagrid to update
            RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets outside code make the grid re-read any one property by name, with the same error
    ''' wrapping as RowHeaderPropChange.
    ''' </summary>
    Public Sub RaisePropChanged(ByVal sPropertyName As String)
        'Called when columns are toggled on and off in the datagrid
        Try
            'tell the datagrid to update
            RaisePropertyChangedEvent(sPropertyName)

        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name + "." + MethodBase.GetCurrentMethod.Name + "->" + ex.Message, ex)
        End Try
    End Sub

    Public Property Player_ID() As Integer
        Get
            Return iPlayerID
        End Get
        Set(ByVal value As Integer)
            iPlayerID = value
        End Set
    End Property

    Public Property Season_ID() As Integer
        Get
            Return iSeasonID
        End Get
        Set(ByVal value As Integer)
            iSeasonID = value
        End Set
    End Property

    Public Property Team_ID() As Integer
        Get
            Return iTeamID
        End Get
        Set(ByVal value As Integer)
            iTeamID = value
        End Set
    End Property

    Public Property Player_Name() As String
        Get
            Return (sPlayerName)
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so clearing a
            ' never-set value to "" does not mark the record modified. The same holds for every
            ' string setter below.
            If (value <> sPlayerName) Then
                sPlayerName = value
                DataStateChanged(EntityStateEnum.Modified, "Player_Name")
                RowHeaderPropChange()
            End If

        End Set
    End Property
    Public Property Player_First_Name() As String
        Get
            Return (sPlayerFirstName)
        End Get
        Set(ByVal value As String)
            If (value <> sPlayerFirstName) Then
                sPlayerFirstName = value
                DataStateChanged(EntityStateEnum.Modified, "Player_First_Name")
                RowHeaderPropChange()
            End If

        End Set
    End Property
    Public Property Player_Last_Name() As String
        Get
            Return (sPlayerLastName)
        End Get
        Set(ByVal value As String)
            If (value <> sPlayerLastName) Then
                sPlayerLastName = value
                DataStateChanged(EntityStateEnum.Modified, "Player_Last_Name")
                RowHeaderPropChange()
            End If

        End Set
    End Property
    Public Property Player_Full_Name() As String
        Get
            ' Built on each read from the first and last names, where a missing part counts as
            ' empty, so a player with neither gives a single space. The setter discards its value,
            ' and Player_Name is stored separately and not kept in step.
            Return (sPlayerFirstName + " " + sPlayerLastName)
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Public Property Parent1() As String
        Get
            Return (sParent1)
        End Get
        Set(ByVal value As String)
            If (value <> sParent1) Then
                sParent1 = value
                DataStateChanged(EntityStateEnum.Modified, "Parent1")
                RowHeaderPropChange()
            End If

        End Set
    End Property
    Public Property Parent2() As String
        Get
            Return (sParent2)
        End Get
        Set(ByVal value As String)
            If (value <> sParent2) Then
                sParent2 = value
                DataStateChanged(EntityStateEnum.Modified, "Parent2")
                RowHeaderPropChange()
            End If

        End Set
    End Property
    Public Property Address() As String
        Get
            Return (sAddress)
        End Get
        Set(ByVal value As String)
            If (value <> sAddress) Then
                sAddress = value
                DataStateChanged(EntityStateEnum.Modified, "Address")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    Public Property Phone1() As String
        Get
            Return (sPhone1)
        End Get
        Set(ByVal value As String)
            If (value <> sPhone1) Then
                sPhone1 = value
                DataStateChanged(EntityStateEnum.Modified, "Phone1")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    Public Property Phone2() As String
        Get
            Return (sPhone2)
        End Get
        Set(ByVal value As String)
            If (value <> sPhone2) Then
                sPhone2 = value
                DataStateChanged(EntityStateEnum.Modified, "Phone2")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    Public Property Email() As String
        Get
            Return (sEmail)
        End Get
        Set(ByVal value As String)
            If (value <> sEmail) Then
                sEmail = value
                DataStateChanged(EntityStateEnum.Modified, "Email")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    Public Property Birthdate() As Nullable(Of Date)
        Get
            Return (dtBirthdate)
        End Get
        Set(value As Nullable(Of Date))
            ' Nullable Equals treats two empty values as equal and otherwise compares the dates,
            ' so going from no date to a date, or back, counts as a change.
            If dtBirthdate.Equals(value) = False Then
                dtBirthdate = value
                DataStateChanged(EntityStateEnum.Modified, "Birthdate")
                ' BirthdateStr is derived from this field, so it is reported as modified too,
                ' letting a grid column bound to the string refresh.
                DataStateChanged(EntityStateEnum.Modified, "BirthdateStr")
                RowHeaderPropChange()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no birthdate is set. Otherwise the time part is dropped and the year is
    ''' replaced by the current year, and if that moment has already passed it moves on one year.
    ''' Example: born on 20 May and read on 1 August, the first step gives this year's 20 May, which
    ''' is past, so next year's 20 May is returned. The result is midnight while Now carries the
    ''' time of day, so reading on the birthday itself also yields next year. A 29 February
    ''' birthdate becomes 28 February in non-leap years through AddYears.
    ''' </summary>
    Public ReadOnly Property NextBirthday() As Nullable(Of Date)
        Get
            Dim dtNextBirthday As Nullable(Of Date)
            If dtBirthdate.HasValue = True Then
                'Change year of birthdate to this year
                dtNextBirthday = dtBirthdate.Value.Date.AddYears(Now.Year - dtBirthdate.Value.Year)

                'If have already past the birthday this year then add one year to the birth date so that it is in the future
                If dtNextBirthday < Now Then
                    dtNextBirthday = dtNextBirthday.Value.AddYears(1)
                End If
            End If

            Return dtNextBirthday

        End Get
    End Property

    ''' <summary>
    ''' Display form of NextBirthday through util.FormatDate, or an empty string when no birthdate
    ''' is set.
    ''' </summary>
    Public ReadOnly Property NextBirthdayStr() As String
        Get
            If NextBirthday.HasValue = True Then
                Return util.FormatDate(NextBirthday.Value)
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' String face of Birthdate for text entry. Reading gives the formatted date or an empty
    ''' string. Writing an empty string clears the date, and text that Date.TryParse rejects is
    ''' ignored so the old date stays. Parsable text goes through the Birthdate setter, so change
    ''' tracking and notices still happen.
    ''' </summary>
    Public Property BirthdateStr() As String
        Get
            If Not dtBirthdate Is Nothing Then
                Return util.FormatDate(dtBirthdate.Value)
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            If value = "" Then
                Birthdate = Nothing
            Else
                Dim dBirthdate As Date
                If Date.TryParse(value, dBirthdate) Then
                    Birthdate = CDate(value)
                End If
            End If

        End Set
    End Property

    Public Property Player_Comments() As String
        Get
            Return (sPlayerComments)
        End Get
        Set(ByVal value As String)
            If (value <> sPlayerComments) Then
                sPlayerComments = value
                DataStateChanged(EntityStateEnum.Modified, "Player_Comments")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    Public Property Is_Active() As Boolean
        Get
            Return (bIsActive)
        End Get
        Set(ByVal value As Boolean)
            If value <> bIsActive Then
                bIsActive = value
                DataStateChanged(EntityStateEnum.Modified, "Is_Active")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    Public Property Uniform_Number() As String
        Get
            Return (sUniformNumber)
        End Get
        Set(ByVal value As String)
            If (value <> sUniformNumber) Then
                sUniformNumber = value
                DataStateChanged(EntityStateEnum.Modified, "Uniform_Number")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    Public Property Player_Evaluation() As String
        Get
            Return (sPlayerEval)
        End Get
        Set(ByVal value As String)
            If (value <> sPlayerEval) Then
                sPlayerEval = value
                DataStateChanged(EntityStateEnum.Modified, "Player_Evaluation")
                RowHeaderPropChange()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Row header background as a color name: LightGreen while IsDirty is true, White otherwise. An
    ''' assigned value is never stored; assigning only re-raises the header notices.
    ''' </summary>
    Public Property RowHeaderColor() As String
        Get
            If IsDirty = True Then
                Return "LightGreen"
            Else
                Return "White"
            End If
        End Get
        Set(value As String)
            RowHeaderPropChange()
        End Set
    End Property

    ''' <summary>
    ''' Plain stored text with no notice on set. The grid picks up a new value the next time
    ''' RowHeaderPropChange runs.
    ''' </summary>
    Public Property RowHeaderText() As String
        Get
            Return sRowHeaderText
        End Get
        Set(value As String)
            sRowHeaderText = value
        End Set
    End Property

End Class

''' <summary>
''' Pairs a player name and a season name with that season's evaluation text, as plain
''' auto-properties without the change tracking of clsPlayerRec.
''' </summary>
Public Class clsPlayerEval
    Public Property Player_Name As String
    Public Property Season_Name As String
    Public Property Player_Evaluation As String

End Class
