''' <summary>
''' Shows modal user messages and turns the user's choice into a value. Success, warning and
''' question messages use the standard message box, while errors use an ErrorDialog window. Each
''' method wraps any exception in a new one whose message is prefixed with
''' "ClassName.MethodName-&gt;", so a message that passes through several such methods shows the
''' call chain.
''' </summary>
Public Class clsNotify

    Public Sub New()

    End Sub

    Public Sub SuccessNotification(ByVal sMsg As String, Optional ByVal sTitle As String = "Success")
        Try
            '-----------------------
            ' Show Success message
            '-----------------------
            MsgBox(sMsg, MsgBoxStyle.OkOnly, sTitle)


        Catch ex As Exception
            ' The original exception stays as InnerException, so its stack trace is kept while the
            ' message gains this method's name.
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Public Sub ErrorNotification(ByVal sShortMsg As String, ByVal sDetailMsg As String, Optional ByVal sErrorID As String = "", Optional sTitle As String = "Program Error")
        Try
            '-----------------------
            ' Show Error message
            '-----------------------
            Dim e = New ErrorDialog()

            ' When no error ID is given, Error_ID gets -1. IIf returns Object, so the chosen value
            ' is converted to Error_ID's type when assigned.
            e.Error_ID = IIf(sErrorID <> "", sErrorID, -1)
            e.ErrorMsg = sShortMsg
            e.DetailMsg = sDetailMsg
            e.ErrorTitle = sTitle
            ' ShowDialog blocks until the user closes the dialog, so the caller resumes only after
            ' that.
            e.ShowDialog()

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Public Sub WarningNotification(ByVal sMsg As String, Optional ByVal sTitle As String = "Missing Data Values")
        Try
            '-----------------------
            ' Show Warning message
            '-----------------------
            MsgBox(sMsg, MsgBoxStyle.Exclamation, sTitle)

        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Sub

    Public Function QuestionNotification(ByVal sMsg As String, Optional ByVal sTitle As String = "Continue?") As Boolean
        Try
            '-----------------------
            ' Show Question
            '-----------------------
            If MsgBox(sMsg, MsgBoxStyle.YesNo, sTitle) = MsgBoxResult.Yes Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name & "." & System.Reflection.MethodInfo.GetCurrentMethod().Name & "->" & ex.Message, ex)

        End Try
    End Function
End Class
