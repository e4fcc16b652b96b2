' Adds a "FileBarricader 2004" submenu with Encrypt, Decrypt and Delete entries to the shell
' context menu, and routes all three to one click handler. OnMenuSelected returns a help string
' chosen by the item's text. DoIt turns the clicked text into a command word and hands the
' selection to an external program through the registry. It clears the Files subkey, writes each
' selected path there, then starts the executable named in the registry with that word, so the key
' is filled before the process starts.
Imports System.Windows.Forms
Imports TormeRix.ShellExtensions

<Microsoft.VisualBasic.ComClass("4675C4B6-CE13-48f8-925F-4C5BF6E8080A", "9C91B531-29DD-4849-A83E-5A0317FEC8E1", "03215D06-40D8-4b4c-BCF1-0C6F1AE0CFDB")> _
<ExtensionFileTypes("*,folder")> _
Public Class ContextMenu : Inherits TormeRix.ShellExtensions.ContextMenuHandlerBase
    Public Sub New()
        Dim FBMenu As New MenuItem("FileBarricader 2004")
        FBMenu.MenuItems.Add("Encrypt...", AddressOf DoIt)
        FBMenu.MenuItems.Add("Decrypt...", AddressOf DoIt)
        FBMenu.MenuItems.Add("Delete...", AddressOf DoIt)
        MenuItems.Add(FBMenu)
    End Sub

    Public Overrides Function OnMenuSelected(ByVal Item As MenuItem) As String
        Try
            ' Items are matched by their exact display text, so a caption changed in New must also
            ' be changed here and in DoIt; text that matches no case returns Nothing.
            Select Case Item.Text
                Case "FileBarricader 2004"
                    Return "Provides Access To Security Related Features"
                Case "Encrypt..."
                    Return "Encrypts Selected Unprotected Files"
                Case "Decrypt..."
                    Return "Decrypts Selected Protected Files"
                Case "Delete..."
                    Return "Securely Deletes Selected Files"
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Sub DoIt(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim Parameter As String

            Select Case CType(sender, System.Windows.Forms.MenuItem).Text
                Case "Encrypt..."
                    Parameter = "encrypt"
                Case "Decrypt..."
                    Parameter = "decrypt"
                Case "Delete..."
                    Parameter = "delete"
            End Select

            Dim Executable As String = ReadSystemRegValue(AppRegKey, "Executable")
            ' Deleting the key first drops paths left from an earlier selection. Each path is
            ' stored as a value name with empty data, so a repeated path yields one entry.
            DeleteUserRegKey(AppRegKey & "\Files")
            For X As Integer = 0 To Files.Count - 1
                WriteUserRegValue(AppRegKey & "\Files", Files.Item(X), "")
            Next
            Process.Start(Executable, Parameter)
        Catch exc As Exception
            System.Windows.Forms.MessageBox.Show(exc.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
End Class
