Imports System.Windows

Public Class wndZipTest

    Private Sub cmdZip_Click(sender As Object, e As RoutedEventArgs)

        Dim zip As New Ionic.Zip.ZipFile("C:\Users\user01\Documents\myzip.zip")
        zip.AddDirectory("C:\ProgramData\SoccerManager")
        ' Nothing is written to disk until Save is called.
        zip.Save()

    End Sub

End Class
