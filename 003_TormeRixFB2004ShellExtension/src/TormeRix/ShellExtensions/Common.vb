Imports System.Text
Imports Microsoft.Win32

Namespace TormeRix.ShellExtensions
''' <summary>
''' Registration and the native calls that the handler base classes share.
''' </summary>
Friend Module Common

    Friend Const MF_STRING As Integer = &H0
    Friend Const MF_POPUP As Integer = &H10
    Friend Const MF_BYPOSITION As Integer = &H400

    <DllImport("user32.dll")> _
    Friend Function CreatePopupMenu() As IntPtr
    End Function

    <DllImport("user32.dll", EntryPoint:="InsertMenuW", CharSet:=CharSet.Unicode)> _
    Friend Function InsertMenu(ByVal hMenu As IntPtr, ByVal uPosition As Integer, ByVal uFlags As Integer, _
        ByVal uIDNewItem As IntPtr, ByVal lpNewItem As String) As Boolean
    End Function

    ''' <summary>
    ''' With iFile -1 gives the number of paths; with no buffer, the length of path iFile.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="DragQueryFileW", CharSet:=CharSet.Unicode)> _
    Friend Function DragQueryFile(ByVal hDrop As IntPtr, ByVal iFile As Integer, ByVal lpszFile As StringBuilder, _
        ByVal cch As Integer) As Integer
    End Function

    <DllImport("ole32.dll")> _
    Friend Sub ReleaseStgMedium(ByRef pmedium As ComDefs.STGMEDIUM)
    End Sub

    ''' <summary>
    ''' The "B" format is the GUID in braces with hyphens, upper-cased here, and this one string is
    ''' both the default value under each shellex key and the value name under Approved. The tests
    ''' compare against it literally.
    ''' </summary>
    Friend Function GetClassID(ByVal t As Type) As String
        Return t.GUID.ToString("B").ToUpper
    End Function

    ''' <summary>
    ''' Writes the handler's class id under HKEY_CLASSES_ROOT\type\shellex\key for each of its
    ''' ExtensionFileTypes, and approves it as a shell extension.
    ''' </summary>
    Friend Sub RegisterExtension(ByVal t As Type, ByVal key As String)
        ' Computed once, so every file type's key and the Approved entry carry the same class id.
        Dim clsid As String = GetClassID(t)
        ' A type without the attribute yields an empty array, so no shellex key is written, but
        ' the Approved entry below still is.
        For Each fileType As String In FileTypes(t)
            ' CreateSubKey opens the key or creates it with any missing parents. For example
            ' ".fbx" with key "ContextMenuHandlers\ContextMenu" gives
            ' ".fbx\shellex\ContextMenuHandlers\ContextMenu".
            Dim reg As RegistryKey = Registry.ClassesRoot.CreateSubKey(fileType & "\shellex\" & key)
            ' The empty name sets the key's default value.
            reg.SetValue("", clsid)
            reg.Close()
        Next
        Dim approved As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved")
        ' The value name is the class id and its data is the type's short name.
        approved.SetValue(clsid, t.Name)
        approved.Close()
    End Sub

    ''' <summary>
    ''' This must be given the same key string as RegisterExtension, or the handler keys it wrote
    ''' stay behind.
    ''' </summary>
    Friend Sub UnregisterExtension(ByVal t As Type, ByVal key As String)
        For Each fileType As String In FileTypes(t)
            ' Only the last key of the path is removed, and because of False a key that is already
            ' gone raises no error.
            Registry.ClassesRoot.DeleteSubKey(fileType & "\shellex\" & key, False)
        Next
        ' The key is opened writable so its value can be deleted. It is Nothing when the key does
        ' not exist, which the check below handles.
        Dim approved As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", True)
        If approved IsNot Nothing Then
            ' False makes a class id that was never approved a no-op rather than an error.
            approved.DeleteValue(GetClassID(t), False)
            approved.Close()
        End If
    End Sub

    Private Function FileTypes(ByVal t As Type) As String()
        Dim types As ExtensionFileTypesAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ExtensionFileTypesAttribute)), ExtensionFileTypesAttribute)
        If types Is Nothing Then Return New String() {}
        ' The entries are used exactly as the comma split leaves them, so a space after a comma
        ' becomes part of the registry key name.
        Return types.FileTypes
    End Function

End Module
End Namespace
