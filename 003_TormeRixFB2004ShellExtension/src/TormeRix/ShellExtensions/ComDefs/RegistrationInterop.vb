' Native layouts that are marshalled to and from the Shell, so field order and types must match
' the Win32 declarations.
Imports System.ComponentModel

Namespace TormeRix.ShellExtensions.ComDefs
<EditorBrowsableAttribute(EditorBrowsableState.Never)> Public Structure CMINVOKECOMMANDINFO
    ''' <summary>
    ''' Byte size of the whole structure, as the Win32 caller sets it.
    ''' </summary>
    Public cbSize As Integer
    Public fMask As InvokeCommandMask
    Public hwnd As System.IntPtr
    Public lpVerb As IntPtr
    Public lpParameters As IntPtr
    Public lpDirectory As IntPtr
    Public nShow As Integer
    Public dwHotKey As Integer
    Public hIcon As IntPtr
End Structure

<EditorBrowsableAttribute(EditorBrowsableState.Never)> Public Enum DATADIR As Integer
    ''' <summary>
    ''' Values follow the OLE DATADIR enumeration: get is 1 and set is 2.
    ''' </summary>
    DATADIR_GET = 1
    DATADIR_SET = 2
End Enum
End Namespace
