' Writes an error text to the Error_Log table and returns the new row's ID, using clsDataAccess
' for both the insert and the lookup. Failures are not rethrown; they are shown as a warning
' through clsNotify.
Imports System.Reflection

Public Class clsErrorHandler

    Private db As clsDataAccess
    Private util As clsUtilityLib
    Private notify As clsNotify

    Public Sub New()
        Try
            ' The parameterless clsDataAccess constructor opens the shared connection, so this
            ' constructor throws if the database cannot be opened.
            db = New clsDataAccess
            util = New clsUtilityLib
            notify = New clsNotify
        Catch ex As Exception
            Throw New Exception(MethodBase.GetCurrentMethod.DeclaringType.Name & "." & _
                                MethodBase.GetCurrentMethod.Name & "->" & _
                                ex.Message, ex)
        End Try
    End Sub


    Public Function InsertError(ByVal sErrorText As String) As Integer

        Try
            Dim sSQL As String
            Dim iRetVal As Integer
            Dim iNewID As String = ""
            'insert db log
            sSQL = "INSERT INTO Error_Log (Error_Date, Error_Text) VALUES (" & _
                util.DateForWhere(Now) & ", '" & _
                util.AddApostrophe(sErrorText) & "')"

            'execute the command
            db.ExecSQL(sSQL, iRetVal)

            'get the new error id
            If iRetVal > 0 Then
                sSQL = "SELECT MAX(Error_ID) FROM Error_Log"
                ' The ID returns as text and CInt converts it, for example "42" to 42. If no row
                ' was inserted, iNewID stays "", and CInt throws into the catch.
                db.ExecScalarSQL(sSQL, iNewID)
            End If
            Return CInt(iNewID)
        Catch ex As Exception
            ' clsDataAccess wraps its errors, so InnerException, where there is one, holds the
            ' underlying message.
            ' After the warning the function returns 0.
            Dim sMsg As String = ex.Message
            If ex.InnerException IsNot Nothing Then sMsg = ex.InnerException.Message
            notify.WarningNotification("Could not open database!->" & sMsg, "Missing Data Values")
        End Try

    End Function

End Class
