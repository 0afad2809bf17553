' Zips a fixed data folder into an archive in the user's Documents folder when the button is
' clicked.
Imports System.Windows

Public Class wndZipTest

    Private Sub cmdZip_Click(sender As Object, e As RoutedEventArgs)

        Using zip As New Ionic.Zip.ZipFile(System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments), "myzip.zip"))
            zip.AddDirectory("C:\ProgramData\SoccerManager")
            ' Save writes the archive to the path given when the ZipFile was created.
            zip.Save()
        End Using

    End Sub

End Class
