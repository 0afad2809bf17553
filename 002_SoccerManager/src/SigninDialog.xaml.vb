' Shows an error in a dialog window. Callers set the write-only ID, message, detail and title
' properties, and the Loaded handler copies the stored values into the controls and the window
' title. Expanding the detail area makes the window taller, and collapsing it makes it shorter
' again.
Imports System.Windows
Imports System.Windows.Controls


Partial Public Class ErrorDialog

    ''' <summary>
    ''' If the caller never sets Error_ID, the dialog shows -1.
    ''' </summary>
    Private iErrorID As Integer = -1
    Private sErrorMsg As String
    Private sDetailMsg As String
    Private sErrorTitle As String

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        
    End Sub

    ''' <summary>
    ''' The values are read only once, when the window loads, so setting a property after that does
    ''' not change what is shown.
    ''' </summary>
    Private Sub wndErrorDialog_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            lblErrorMsg.Content = sErrorMsg
            Title = sErrorTitle
            txtErrorDetail.Text = sDetailMsg
            txtErrorID.Text = CStr(iErrorID)
        Catch ex As Exception
            ' The message is prefixed with the class and method name, giving
            ' "ErrorDialog.wndErrorDialog_Loaded->" followed by the exception text.
            MsgBox(Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name + "." + _
                Reflection.MethodBase.GetCurrentMethod().Name + "->" + ex.Message)
        End Try
    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, _
                           ByVal e As System.Windows.RoutedEventArgs)
        Try
            Me.Close()
        Catch ex As Exception
        Finally
            Close()
        End Try
    End Sub

    Private Sub ErrorExpander_Expanded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' The taller height leaves room for the detail text.
            Me.Height = 340
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ErrorExpander_Collapsed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Me.Height = 160
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each property only stores its value; nothing on screen changes until Loaded runs.
    ''' </summary>
    Public WriteOnly Property Error_ID As Integer
        Set(ByVal value As Integer)
            iErrorID = value
        End Set
    End Property

    Public WriteOnly Property ErrorMsg As String
        Set(ByVal value As String)
            sErrorMsg = value
        End Set
    End Property
    Public WriteOnly Property DetailMsg As String
        Set(ByVal value As String)
            sDetailMsg = value
        End Set
    End Property
    Public WriteOnly Property ErrorTitle As String
        Set(ByVal value As String)
            sErrorTitle = value
        End Set
    End Property

   
End Class
