' Adds one item to the context menu for FBXFile types, which starts the external program with the
' "sd" argument. The selection is passed through the Files registry subkey, which is cleared and
' refilled before Process.Start, because the launched program reads it.
Imports System.Windows.Forms
Imports TormeRix.ShellExtensions

<Microsoft.VisualBasic.ComClass("4C83D39F-6808-4a1b-B04C-9E75D340DED7", "A30FC452-F8DE-404f-BCEA-166F17950462", "69F55F5F-873B-4084-B170-19D5ED750861")> _
<ExtensionFileTypes("FBXFile")> _
Public Class FBXContextMenu : Inherits TormeRix.ShellExtensions.ContextMenuHandlerBase
    Public Sub New()
        MenuItems.Add(New MenuItem("Create Self Decrypting EXE File", AddressOf DoIt))
    End Sub

    Public Overrides Function OnMenuSelected(ByVal Item As MenuItem) As String
        Try
            Select Case Item.Text
                Case "Create Self Decrypting EXE File"
                    Return "This option will create an EXE file that can decrypt on any PC"
            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Sub DoIt(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim Parameter As String

            ' This fixed argument is the only command this handler sends, unlike the three-way
            ' choice in ContextMenu.
            Parameter = "sd"

            Dim Executable As String = ReadSystemRegValue(AppRegKey, "Executable")
            DeleteUserRegKey(AppRegKey & "\Files")
            ' Only the first selected path is written, so any other selected files are not passed
            ' on.
            WriteUserRegValue(AppRegKey & "\Files", Files.Item(0), "")
            Process.Start(Executable, Parameter)
        Catch exc As Exception
            System.Windows.Forms.MessageBox.Show(exc.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub
End Class
