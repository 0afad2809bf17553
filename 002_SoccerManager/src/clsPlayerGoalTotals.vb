''' <summary>
''' Holds one player's goal counts for a game across four breaks, for a row in a data-bound grid. It
''' uses three members it gets from clsDirtyDog: RaisePropertyChangedEvent, DataStateChanged and
''' IsDirty. Each break setter stores its value, reports Modified for that column and for the
''' derived All_Break_Total, then refreshes the row header. The header's color is read from IsDirty,
''' so an edited row changes color in the grid.
''' </summary>
Public Class clsPlayerGoalTotals
    Inherits clsDirtyDog

    Private sRowHeaderText As String
    Private iPlayerID As Int32
    Private iGameID As Int32
    Private bIsOurTeam As Boolean
    Private sPlayerName As String
    Private iBreak1Total As Int32
    Private iBreak2Total As Int32
    Private iBreak3Total As Int32
    Private iBreak4Total As Int32

	''' <summary>
	''' Raises change notices for both header properties together, so a bound row header reads its
	''' color and text again after a cell edit.
	''' </summary>
	Public Sub RowHeaderPropChange()
		Try
			RaisePropertyChangedEvent("RowHeaderColor")
            RaisePropertyChangedEvent("RowHeaderText")

		Catch ex As Exception
			Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

		End Try
	End Sub

    ''' <summary>
    ''' Lets code outside the class raise a change notice for any property name, for example after
    ''' changing a field directly.
    ''' </summary>
    Public Sub RaisePropChanged(ByVal sPropertyName As String)
        Try
            RaisePropertyChangedEvent(sPropertyName)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Public Property Player_ID() As Int32
        Get
            Return iPlayerID
        End Get
        Set(value As Int32)
            iPlayerID = value
        End Set
    End Property

    Public Property Game_ID() As Int32
        Get
            Return iGameID
        End Get
        Set(value As Int32)
            iGameID = value
        End Set
    End Property

    Public Property Is_Our_Team() As Boolean
        Get
            Return bIsOurTeam
        End Get
        Set(value As Boolean)
            bIsOurTeam = value
        End Set
    End Property

    Public Property Player_Name() As String
        Get
            Return sPlayerName
        End Get
        Set(value As String)
            sPlayerName = value
        End Set
    End Property

    Public Property Break_1_Total() As Int32
        Get
            Return iBreak1Total
        End Get
        Set(value As Int32)
            iBreak1Total = value
            '-------------------------------------------------------------------------------------------------------------------------------------------
            ' When this row/column is changed notify the parent class that data has been modified so that it can count the total number of rows changed
            '-------------------------------------------------------------------------------------------------------------------------------------------
            Me.DataStateChanged(EntityStateEnum.Modified, "Break_1_Total")
            ' All_Break_Total has no field of its own, so it must be reported here. Without this,
            ' a bound total column would keep showing the old sum.
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property Break_2_Total() As Int32
        Get
            Return iBreak2Total
        End Get
        Set(value As Int32)
            iBreak2Total = value
            '-------------------------------------------------------------------------------------------------------------------------------------------
            ' When this row/column is changed notify the parent class that data has been modified so that it can count the total number of rows changed
            '-------------------------------------------------------------------------------------------------------------------------------------------
            Me.DataStateChanged(EntityStateEnum.Modified, "Break_2_Total")
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property Break_3_Total() As Int32
        Get
            Return iBreak3Total
        End Get
        Set(value As Int32)
            iBreak3Total = value
            '-------------------------------------------------------------------------------------------------------------------------------------------
            ' When this row/column is changed notify the parent class that data has been modified so that it can count the total number of rows changed
            '-------------------------------------------------------------------------------------------------------------------------------------------
            Me.DataStateChanged(EntityStateEnum.Modified, "Break_3_Total")
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property Break_4_Total() As Int32
        Get
            Return iBreak4Total
        End Get
        Set(value As Int32)
            iBreak4Total = value
            '-------------------------------------------------------------------------------------------------------------------------------------------
            ' When this row/column is changed notify the parent class that data has been modified so that it can count the total number of rows changed
            '-------------------------------------------------------------------------------------------------------------------------------------------
            Me.DataStateChanged(EntityStateEnum.Modified, "Break_4_Total")
            Me.DataStateChanged(EntityStateEnum.Modified, "All_Break_Total")
            Me.RowHeaderPropChange()
        End Set
    End Property

    ''' <summary>
    ''' The total is worked out on each read. For example, breaks 1, 0, 2 and 1 give 4. The setter
    ''' does nothing, so any value a binding writes back is dropped.
    ''' </summary>
    Public Property All_Break_Total() As Int32
        Get
            Return iBreak1Total + iBreak2Total + iBreak3Total + iBreak4Total
        End Get
        Set(value As Int32)

        End Set
    End Property

    ''' <summary>
    ''' The color comes from IsDirty each time it is read: "LightGreen" when the row is dirty, and
    ''' "White" when it is not. The getter returns its result by assigning to the property's name.
    ''' </summary>
    Public Property RowHeaderColor() As String
        Get
            If Me.IsDirty Then
                RowHeaderColor = "LightGreen"
            Else
                RowHeaderColor = "White"
            End If
        End Get
        Set(value As String)
            ' Any value written here is ignored. The write only raises the header notices again,
            ' so the bound color is read once more.
            Me.RowHeaderPropChange()
        End Set
    End Property

    Public Property RowHeaderText() As String
        Get
            Return Me.sRowHeaderText
        End Get
        Set(value As String)
            Me.sRowHeaderText = value
        End Set
    End Property

    ''' <summary>
    ''' The breaks are set through their properties instead of their fields. As a result, each
    ''' setter's DataStateChanged and header notices run during construction. Game_ID and
    ''' Is_Our_Team stay at 0 and False.
    ''' </summary>
    Public Sub New()
        Try
            ' Player_ID starts at -1, not 0.
            iPlayerID = -1
            sPlayerName = ""
            Break_1_Total = 0
            Break_2_Total = 0
            Break_3_Total = 0
            Break_4_Total = 0

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub
End Class
