Imports System.ComponentModel
Imports System.Text

Namespace TormeRix.ShellExtensions
''' <summary>
''' Base for context menu handlers. Explorer hands the selection to Initialize, asks for the menu
''' through QueryContextMenu, for an item's help text through GetCommandString, and runs the
''' chosen item's Click through InvokeCommand.
''' </summary>
Public MustInherit Class ContextMenuHandlerBase
    Implements ComDefs.IShellExtInit, ComDefs.IContextMenu

    <EditorBrowsable(EditorBrowsableState.Never)> Private m_Files As FileCollection
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_Menu As New System.Windows.Forms.ContextMenu
    ''' <summary>
    ''' Every item put into Explorer's menu, popups included; an item's command id is
    ''' idCmdFirst plus its index here.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_Commands As New List(Of MenuItem)

    Public ReadOnly Property Files() As FileCollection
        Get
            Return m_Files
        End Get
    End Property

    Public ReadOnly Property MenuItems() As Menu.MenuItemCollection
        Get
            Return m_Menu.MenuItems
        End Get
    End Property

    ''' <summary>
    ''' The help text Explorer shows for an item.
    ''' </summary>
    Public Overridable Function OnMenuSelected(ByVal Item As MenuItem) As String
        Return ""
    End Function

#Region "IShellExtInit and IContextMenu"

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub Initialize(ByVal pidlFolder As Integer, ByVal lpIDataObject As ComDefs.IDataObject, _
        ByVal hkeyProgID As Integer) Implements ComDefs.IShellExtInit.Initialize
        m_Files = New FileCollection(lpIDataObject)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function QueryContextMenu(ByVal hMenu As IntPtr, ByVal iMenu As Integer, ByVal idCmdFirst As Integer, _
        ByVal idCmdLast As Integer, ByVal uFlags As Integer) As Integer Implements ComDefs.IContextMenu.QueryContextMenu
        m_Commands.Clear()
        For Each item As MenuItem In MenuItems
            InsertItem(hMenu, iMenu, item, idCmdFirst)
            iMenu += 1
        Next
        ' A success HRESULT whose code is the number of command ids taken.
        Return m_Commands.Count
    End Function

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub InsertItem(ByVal hMenu As IntPtr, ByVal position As Integer, ByVal item As MenuItem, ByVal idCmdFirst As Integer)
        Dim id As Integer = idCmdFirst + m_Commands.Count
        m_Commands.Add(item)
        If item.MenuItems.Count = 0 Then
            Common.InsertMenu(hMenu, position, Common.MF_BYPOSITION Or Common.MF_STRING, New IntPtr(id), item.Text)
        Else
            Dim hSubMenu As IntPtr = Common.CreatePopupMenu()
            For index As Integer = 0 To item.MenuItems.Count - 1
                InsertItem(hSubMenu, index, item.MenuItems(index), idCmdFirst)
            Next
            Common.InsertMenu(hMenu, position, Common.MF_BYPOSITION Or Common.MF_STRING Or Common.MF_POPUP, hSubMenu, item.Text)
        End If
    End Sub

    ''' <summary>
    ''' lpVerb is either a command offset (its high word zero) or an ANSI verb, the item's text.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function InvokeCommand(ByRef pici As ComDefs.CMINVOKECOMMANDINFO) As Integer Implements ComDefs.IContextMenu.InvokeCommand
        Dim item As MenuItem = Nothing
        If (pici.lpVerb.ToInt64 >> 16) = 0 Then
            If pici.lpVerb.ToInt32 < m_Commands.Count Then item = m_Commands(pici.lpVerb.ToInt32)
        Else
            Dim verb As String = Marshal.PtrToStringAnsi(pici.lpVerb)
            item = m_Commands.Find(Function(command As MenuItem) command.Text = verb)
        End If
        If item Is Nothing Then Return &H80070057 ' E_INVALIDARG
        item.PerformClick()
        Return 0
    End Function

    ''' <summary>
    ''' Answers GCS_HELPTEXT with OnMenuSelected and GCS_VERB with the item's text, as ANSI or,
    ''' with GCS_UNICODE (4), as Unicode, cut to cchMax characters with the null.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function GetCommandString(ByVal idCmd As Integer, ByVal uFlags As Integer, ByVal pReserved As IntPtr, _
        ByVal pszName As IntPtr, ByVal cchMax As Integer) As Integer Implements ComDefs.IContextMenu.GetCommandString
        If idCmd < 0 OrElse idCmd >= m_Commands.Count OrElse cchMax < 1 Then Return &H80070057 ' E_INVALIDARG
        Dim text As String
        Select Case uFlags And Not 4
            Case 0 ' GCS_VERB
                text = m_Commands(idCmd).Text
            Case 1 ' GCS_HELPTEXT
                text = OnMenuSelected(m_Commands(idCmd))
            Case 2 ' GCS_VALIDATE
                Return 0
            Case Else
                Return &H80004001 ' E_NOTIMPL
        End Select
        If text Is Nothing Then text = ""
        If text.Length > cchMax - 1 Then text = text.Substring(0, cchMax - 1)
        If (uFlags And 4) <> 0 Then
            Marshal.Copy((text & vbNullChar).ToCharArray, 0, pszName, text.Length + 1)
        Else
            Dim bytes() As Byte = Encoding.Default.GetBytes(text & vbNullChar)
            Marshal.Copy(bytes, 0, pszName, Math.Min(bytes.Length, cchMax))
        End If
        Return 0
    End Function

#End Region

#Region "COM Registration Functions"

    <EditorBrowsable(EditorBrowsableState.Never), ComRegisterFunction()> _
    Private Shared Sub ComReg(ByVal t As Type)
        Common.RegisterExtension(t, "ContextMenuHandlers\" & t.Name)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never), ComUnregisterFunction()> _
    Private Shared Sub ComUnreg(ByVal t As Type)
        Common.UnregisterExtension(t, "ContextMenuHandlers\" & t.Name)
    End Sub

#End Region

End Class
End Namespace
