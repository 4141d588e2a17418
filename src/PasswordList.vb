Imports System.Configuration
Imports Mono.Data.Sqlite

Namespace Passwordstate

    Public Class PasswordList

        ''' <summary>
        ''' Sets the folder and every folder nested under it, at any depth, to inherit permissions
        ''' from the Password Lists beneath them. An id that matches no folder changes nothing.
        ''' </summary>
        Public Shared Sub SetFolderToInheritPermissions(ByVal folderID As Integer)
            Using connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Database").ConnectionString)
                connection.Open()
                Using command As New SqliteCommand(
                    "WITH RECURSIVE Structure(FolderID) AS (" &
                    "SELECT FolderID FROM Folders WHERE FolderID = @FolderID " &
                    "UNION SELECT Folders.FolderID FROM Folders JOIN Structure ON Folders.ParentID = Structure.FolderID) " &
                    "UPDATE Folders SET InheritPermissions = 1 WHERE FolderID IN (SELECT FolderID FROM Structure)", connection)
                    command.Parameters.AddWithValue("@FolderID", folderID)
                    command.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

End Namespace
