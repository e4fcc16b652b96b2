' A scrollable control hosted as a page in an Explorer property sheet. Initialize wraps the
' Shell's data object in Files. AddPages then builds a page from an empty in-memory dialog
' template, with PageProc and Callback attached. On WM_INITDIALOG, PageProc moves this control
' into the page window and stores the page and sheet handles, which Changed, Apply and
' CancelToClose need. Sheet notifications reach the overridable OnActivate, OnApply, OnCancel and
' OnShowHelp. Callback's release message frees the template memory and icon, then disposes the
' control.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace TormeRix.ShellExtensions
<Designer("System.Windows.Forms.Design.DocumentDesigner, System.Design"), DesignerCategory("Form")> _
Public Class PropertySheetBase
    Inherits ScrollableControl
    Implements ComDefs.IShellExtInit, ComDefs.IShellPropSheetExt

    ''' <summary>
    ''' Returned to the sheet from notification handlers. The values are the PSNRET codes, so
    ''' Invalid rejects Apply and InvalidNoChangePage also keeps the page active.
    ''' </summary>
    Public Enum NotifyResult As Integer
        NoError = 0
        Invalid = 1
        InvalidNoChangePage = 2
    End Enum

#Region "Constructor"
    ''' <summary>
    ''' ResizeRedraw repaints the whole client area on every resize, which the themed background
    ''' needs because it is drawn over ClientRectangle.
    ''' </summary>
    Public Sub New()
        Dim osv As OperatingSystem
        Me.ResizeRedraw = True
        Me.Size = New Size(350, 450)
        osv = Environment.OSVersion()

        ' Themed painting is enabled on XP (5.1) or higher; earlier versions keep the plain
        ' background.
        If osv.Platform = PlatformID.Win32NT AndAlso (osv.Version.Major > 5 OrElse _
            osv.Version.Major = 5 AndAlso osv.Version.Minor > 0) Then m_IsXP = True
        osv = Nothing
    End Sub
#End Region

#Region "Global Variables"

    ''' <summary>
    ''' Nothing until the Shell calls Initialize, and set back to Nothing when the page is released.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_Files As FileCollection
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_ShowHelpButton As Boolean
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_Icon As System.Drawing.Bitmap
    ''' <summary>
    ''' Kept as a field because Callback must later free the template memory and icon handle that
    ''' AddPages stored in it.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_PropSheet As ComDefs.PROPSHEETPAGE
    ''' <summary>
    ''' Both handles stay zero until WM_INITDIALOG. Until then, the sheet messages sent by Changed,
    ''' Apply and CancelToClose go to no window.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_SheetHandle As IntPtr
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_DlgHandle As IntPtr
    <EditorBrowsable(EditorBrowsableState.Never)> Private m_IsXP As Boolean

#End Region

#Region "Public Properties"

    <Browsable(False)> _
    Public ReadOnly Property Files() As FileCollection
        Get
            Return m_Files
        End Get
    End Property

    <Category("Property Sheet")> _
    Public Property ShowHelpButton() As Boolean
        Get
            Return m_ShowHelpButton
        End Get
        Set(ByVal Value As Boolean)
            m_ShowHelpButton = Value
        End Set
    End Property

    <Category("Property Sheet")> _
    Public Property Icon() As System.Drawing.Bitmap
        Get
            Return m_Icon
        End Get
        Set(ByVal Value As System.Drawing.Bitmap)
            m_Icon = Value
        End Set
    End Property

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Passes the page handle so the sheet marks this page as changed and enables its Apply button.
    ''' </summary>
    Public Sub Changed()
        Common.SendMessage(m_DlgHandle, ComDefs.PSM_CHANGED, m_SheetHandle, IntPtr.Zero)
    End Sub

    Public Sub Reset()
        Common.SendMessage(m_DlgHandle, 1133, m_SheetHandle, IntPtr.Zero)
    End Sub

    Public Sub Apply()
        Common.SendMessage(m_DlgHandle, ComDefs.PSM_APPLY, m_SheetHandle, IntPtr.Zero)
    End Sub

    Public Sub CancelToClose()
        ' Targets the whole sheet, so no page handle is passed.
        Common.SendMessage(m_DlgHandle, ComDefs.PSM_CANCELTOCLOSE, IntPtr.Zero, IntPtr.Zero)
    End Sub

#End Region

#Region "Virtual Functions"
    ''' <summary>
    ''' Runs on every WM_SIZE the page receives, so an override may run more than once and should
    ''' not add controls twice.
    ''' </summary>
    Protected Overridable Sub OnCreatePage()

    End Sub
    Protected Overridable Function OnCancel() As NotifyResult
        Return NotifyResult.NoError
    End Function
    Protected Overridable Function OnApply() As NotifyResult
        Return NotifyResult.NoError
    End Function
    Protected Overridable Function OnActivate() As NotifyResult
        Return NotifyResult.NoError
    End Function
    Protected Overridable Sub OnShowHelp()

    End Sub
#End Region

#Region "Protected Overrides"

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(pevent)
        ' Only on XP or later with a visual style active. The tab theme background is painted over
        ' the plain one, so the page matches themed tab pages. The HDC must be released before the
        ' Graphics object is used again, and the theme handle is opened and closed on each paint.
        If m_IsXP AndAlso Common.IsThemeActive() Then
            Dim hdc As IntPtr, hTheme As IntPtr
            hTheme = Common.OpenThemeData(Me.Handle, "Tab")
            hdc = pevent.Graphics.GetHdc()
            Common.DrawThemeBackground(hTheme, hdc, 10, 1, Me.ClientRectangle, Me.ClientRectangle)
            pevent.Graphics.ReleaseHdc(hdc)
            Common.CloseThemeData(hTheme)
        End If
    End Sub

#End Region

#Region "Private PropertySheet Types"

    ''' <summary>
    ''' Page lifetime callback. PSPCB_CREATE returns True so the page is created. Any other message
    ''' falls through and returns False.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function Callback(ByVal hWnd As IntPtr, _
        ByVal Msg As ComDefs.PSPCALLBACKMESSAGES, ByRef Page As ComDefs.PROPSHEETPAGE) As Boolean

        Select Case Msg
            Case ComDefs.PSPCALLBACKMESSAGES.PSPCB_CREATE
                Return True
            Case ComDefs.PSPCALLBACKMESSAGES.PSPCB_RELEASE
                ' Frees the dialog template that AddPages allocated with AllocCoTaskMem.
                Marshal.FreeCoTaskMem(m_PropSheet.pResource)
                ' The icon handle that AddPages made with GetHicon is freed here too.
                If Not m_PropSheet.hIcon.Equals(IntPtr.Zero) Then Common.DestroyIcon(m_PropSheet.hIcon)
                m_PropSheet = New ComDefs.PROPSHEETPAGE
                If Not m_Icon Is Nothing Then
                    m_Icon.Dispose()
                    m_Icon = Nothing
                End If
                m_Files = Nothing
                ' Disposes the control once the sheet no longer holds the page, so a new page
                ' needs a new instance.
                Me.Dispose()
                System.GC.SuppressFinalize(Me)
                GC.Collect()
        End Select
    End Function

    ''' <summary>
    ''' Dialog procedure of the page window. Messages not handled here return 0.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function PageProc(ByVal hWnd As IntPtr, ByVal Msg As Integer, _
        ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

        Dim hdr As ComDefs.PSHNOTIFY

        Select Case Msg
            Case ComDefs.WM_INITDIALOG
                ' Moves this control inside the page window. The page handle is the one that sheet
                ' messages identify pages by, and its parent is the sheet dialog.
                Common.SetParent(Me.Handle, hWnd)
                Me.m_SheetHandle = hWnd
                Me.m_DlgHandle = Common.GetParent(hWnd)
                Me.Visible = True
                ' Returning 1 from WM_INITDIALOG lets the dialog manager set default focus.
                Return 1
            Case ComDefs.WM_NOTIFY
                ' hdr.code picks the notification, and the handler's NotifyResult becomes the
                ' return value. The sheet reads PSN_APPLY's result from DWL_MSGRESULT (0), so it is
                ' set there and the procedure returns 1.
                hdr = Marshal.PtrToStructure(lParam, GetType(ComDefs.PSHNOTIFY))
                Select Case hdr.code
                    Case ComDefs.PSNOTIFYCODES.PSN_FIRST ' SETACTIVE
                        Return OnActivate()
                    Case ComDefs.PSNOTIFYCODES.PSN_APPLY ' APPLY
                        Common.SetWindowLong(hWnd, 0, OnApply())
                        Return 1
                    Case ComDefs.PSNOTIFYCODES.PSN_RESET ' RESET (CANCEL)
                        Return OnCancel()
                    Case ComDefs.PSNOTIFYCODES.PSN_HELP ' The Help button was choosen from Explorer
                        OnShowHelp()
                End Select
            ' lParam packs the client width in the low word and the height in the high word. For
            ' example, &H01C2015E gives width &H015E = 350 and height &H01C2 = 450.
            Case 5 ' WM_SIZE
                Me.Width = lParam.ToInt32 And Not &HFFFF0000
                Me.Height = lParam.ToInt32 \ &H10000
                OnCreatePage()
        End Select
    End Function

#End Region

#Region "Private PropertySheet Functions"

    ''' <summary>
    ''' Called by the Shell after Initialize to add one page through the fnAddPage callback.
    ''' </summary>
    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub AddPages(ByVal fnAddPage As IntPtr, ByVal lParam As IntPtr) Implements ComDefs.IShellPropSheetExt.AddPages
        Dim hPage As IntPtr

        ' The size must be filled in before CreatePropertySheetPageW reads the structure.
        m_PropSheet.dwSize = Marshal.SizeOf(m_PropSheet)
        ' PSP_DLGINDIRECT: pResource points to the in-memory template below, not a resource name.
        m_PropSheet.dwFlags = ComDefs.PSP_FLAGS.PSP_DEFAULT Or ComDefs.PSP_FLAGS.PSP_DLGINDIRECT Or ComDefs.PSP_FLAGS.PSP_USETITLE Or ComDefs.PSP_FLAGS.PSP_USECALLBACK

        If Me.RightToLeft = RightToLeft.Yes Then m_PropSheet.dwFlags = m_PropSheet.dwFlags Or ComDefs.PSP_FLAGS.PSP_RTLREADING
        If Not m_Icon Is Nothing Then
            m_PropSheet.dwFlags = m_PropSheet.dwFlags Or ComDefs.PSP_FLAGS.PSP_USEHICON
            ' GetHicon creates a new icon handle that the page owns until release.
            m_PropSheet.hIcon = m_Icon.GetHicon()
        End If
        If m_ShowHelpButton Then m_PropSheet.dwFlags = m_PropSheet.dwFlags Or ComDefs.PSP_FLAGS.PSP_HASHELP

        ' Only Style is set. The template declares no controls, so the page is an empty dialog
        ' that this control fills after WM_INITDIALOG.
        Dim template As ComDefs.DLGTEMPLATE
        template.Style = ComDefs.WindowStyles.WS_VISIBLE Or ComDefs.WindowStyles.WS_CHILD Or ComDefs.WindowStyles.WS_CLIPSIBLINGS Or ComDefs.WindowStyles.WS_CAPTION
        m_PropSheet.pResource = Marshal.AllocCoTaskMem(Marshal.SizeOf(template))
        Marshal.StructureToPtr(template, m_PropSheet.pResource, False)
        m_PropSheet.pfnDlgProc = AddressOf PageProc
        m_PropSheet.pfnCallback = AddressOf Callback
        ' Shown as the tab caption because PSP_USETITLE is set.
        m_PropSheet.pszTitle = Me.Text

        hPage = Common.CreatePropertySheetPageW(m_PropSheet)

        If Not hPage.Equals(IntPtr.Zero) Then
            ' If the sheet refuses the page (AddPage returns 0), the sheet does not own it, so the
            ' handle is destroyed here.
            If Common.AddPage(fnAddPage, hPage, lParam) = 0 Then
                Common.DestroyPropertySheetPage(hPage)
            End If
        End If

    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub ReplacePage(ByVal uPageID As Integer, ByVal lpfnReplaceWith As Integer, _
        ByVal lParam As Integer) Implements ComDefs.IShellPropSheetExt.ReplacePage
        'Only required for Control Panel property sheet extensions
    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub Initialize(ByVal pidlFolder As Integer, _
        ByVal lpIDataObject As ComDefs.IDataObject, ByVal hkeyProgID As Integer) Implements ComDefs.IShellExtInit.Initialize
        ' Until this runs, Files is Nothing.
        m_Files = New FileCollection(lpIDataObject)
    End Sub

#End Region

#Region "COM Registration Functions"

    <EditorBrowsableAttribute(EditorBrowsableState.Never), ComRegisterFunction()> _
    Private Shared Sub ComReg(ByVal t As Type)
        ' The base type itself is never registered. Each derived type registers under
        ' PropertySheetHandlers with its own class name.
        If t.Equals(GetType(PropertySheetBase)) Then Exit Sub
        Common.RegisterExtension(t, "PropertySheetHandlers\" & t.Name)
    End Sub
    <EditorBrowsableAttribute(EditorBrowsableState.Never), ComUnregisterFunction()> _
    Private Shared Sub ComUnreg(ByVal t As Type)
        If t.Equals(GetType(PropertySheetBase)) Then Exit Sub
        Common.UnregisterExtension(t, "PropertySheetHandlers\" & t.Name)
    End Sub

#End Region

End Class
End Namespace
