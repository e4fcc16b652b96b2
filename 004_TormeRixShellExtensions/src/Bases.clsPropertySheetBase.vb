Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports TormeRix.ShellExtensions.ComDefs

' <summary>
' Base class for Property Sheet derived classes
' </summary>
' <remarks>
' Property Sheets enable users to view and change settings and
' properties of files and other objects within the shell.
' </remarks>
<DesignerCategory("Form")> _
<DesignerAttribute("System.Windows.Forms.Design.DocumentDesigner, System.Design")> _
Public Class PropertySheetBase
    Inherits ScrollableControl
    Implements ComDefs.IShellExtInit ' required for property sheet interface
    Implements ComDefs.IShellPropSheetExt ' required for property sheet interface

    ''' <summary>
    ''' These values are returned as the page procedure's result for the matching notification,
    ''' so their numbers must not change.
    ''' </summary>
    Public Enum NotifyResult As Integer
        NoError = 0
        Invalid = 1
        InvalidNoChangePage = 2
    End Enum

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_Files As FileCollection   ' files selection
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_ShowHelpButton As Boolean ' show help button
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_Icon As Bitmap    ' alternative icon
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_PropSheet As PROPSHEETPAGE    ' current property sheet window
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_SheetHandle, m_DlgHandle As IntPtr ' current property sheet handle
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_IsXP As Boolean   ' flag used to apply themes on XP

    ' <summary>
    ' Initializes properties sheet
    ' </summary>
    Public Sub New()
        MyBase.New()

        ' ResizeRedraw repaints the whole control on every resize, which the themed background
        ' needs. The size is only a default until WM_SIZE supplies the real page size.
        With Me
            .ResizeRedraw = True
            .Size = New Size(350, 450)
        End With

        With Environment.OSVersion
            ' if XP-based system
            If .Platform = PlatformID.Win32NT Then
                ' Version 5 with a minor version above 0, or any later major version, sets the
                ' flag, so OnPaintBackground draws the themed background there.
                If .Version.Major >= 5 Then
                    If .Version.Major > 5 OrElse .Version.Minor > 0 Then
                        m_IsXP = True   ' XP or higher
                    End If
                End If
            End If
        End With
    End Sub ' New

    ' <summary>
    ' Gets the list of selected files
    ' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Files() As FileCollection
        Get
            Return m_Files
        End Get
    End Property ' Files [read-only]

    ' <summary>
    ' Determines whether the property page displays a help button
    ' </summary>
    ' <remarks>
    ' Not applicable to interfaces with streams
    ' </remarks>
    <Category("Property Sheet")> _
    Public Property ShowHelpButton() As Boolean
        Get
            Return m_ShowHelpButton
        End Get
        Set(ByVal Value As Boolean)
            m_ShowHelpButton = Value
        End Set
    End Property ' ShowHelpButton

    ' <summary> 
    ' Gets or sets an alternative icon to be displayed in the page
    ' </summary>
    ' <remarks>
    ' Not applicable to interfaces with streams
    ' </remarks>
    <Category("Property Sheet")> _
    Public Property Icon() As Bitmap
        Get
            Return m_Icon
        End Get
        Set(ByVal Value As Bitmap)
            m_Icon = Value
        End Set
    End Property ' Icon

    ' <summary>
    ' Enables the Apply button and marks the property sheet as modified
    ' </summary>
    ' <remarks>
    ' Call this method whenever you change any properties in a dialog
    ' box that should be applied to the object.<p/>
    ' When the user clicks the Apply button, property handlers receive
    ' a <b>PageApplied</b> event. The property handler should check
    ' its property sheet pages for any uncommitted changes.
    ' </remarks>
    Public Sub Changed()
        ' Both handles stay IntPtr.Zero until WM_INITDIALOG has run, so this and the other
        ' PSM_ senders have no effect before the page exists.
        Common.SendMessage(m_DlgHandle, _
                           1128, _
                           m_SheetHandle, IntPtr.Zero) ' PSM_CHANGED
    End Sub ' Changed

    ' <summary>
    ' Resets the property sheet to its original settings and 
    ' disables the Apply button
    ' </summary>
    Public Sub Reset()
        Common.SendMessage(m_DlgHandle, _
                           1133, _
                           m_SheetHandle, IntPtr.Zero) ' PSM_UNCHANGED
    End Sub ' Reset

    ' <summary>
    ' Causes the changes to be applied to the object
    ' </summary>
    Public Sub Apply()
        Common.SendMessage(m_DlgHandle, _
                           1134, _
                           m_SheetHandle, IntPtr.Zero) ' PSM_APPLY
    End Sub ' Apply

    ' <summary>
    ' Changes the Cancel button of the property sheet to a Close button
    ' </summary>
    Public Sub CancelToClose()
        ' PSM_CANCELTOCLOSE carries no page handle, so both parameters are zero.
        Common.SendMessage(m_DlgHandle, _
                           1131, _
                           IntPtr.Zero, IntPtr.Zero) ' PSM_CANCELTOCLOSE
    End Sub ' CancelToClose

    ' <summary>
    ' Occurs when the property sheet is created
    ' </summary>
    ' <remarks>
    ' When this method is called, all of the information is available 
    ' for initialization of the property sheet's pages.
    ' </remarks>
    Protected Overridable Sub OnCreatePage()
    End Sub ' OnCreatePage

    ' <summary>
    ' Occurs when the user clicks the Cancel button in the property sheet window
    ' </summary>
    ' <returns>Value indicating success or failure</returns>
    Protected Overridable Function OnCancel() As NotifyResult
        Return NotifyResult.NoError
    End Function ' OnCancel

    ' <summary>
    ' Occurs when the user clicks the Apply button in the property sheet window
    ' </summary>
    ' <returns>Value indicating success or failure</returns>
    Protected Overridable Function OnApply() As NotifyResult
        Return NotifyResult.NoError
    End Function ' OnApply

    ' <summary>
    ' Occurs when the property sheet is first activated immediately before being displayed
    ' </summary>
    ' <returns>Value indicating success or failure</returns>
    Protected Overridable Function OnActivate() As NotifyResult
        Return NotifyResult.NoError
    End Function ' OnActivate

    ' <summary>
    ' Occurs when the user clicks the Help button while working with the property sheet
    ' </summary>
    Protected Overridable Sub OnShowHelp()
    End Sub ' OnShowHelp

    ' <summary>
    ' Applies visual styles in case of Windows XP theme manager
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        ' The base background is painted first and the theme is drawn over it.
        MyBase.OnPaintBackground(pevent)
        If m_IsXP Then
            If Common.IsThemeActive() Then
                ' XP and visual styles
                Dim hTheme As IntPtr = Common.OpenThemeData(Me.Handle, "Tab")
                ' The device context must be released before the Graphics object is used
                ' again. The theme handle is opened and closed on every paint, so none is held
                ' between paints.
                Dim hDC As IntPtr = pevent.Graphics.GetHdc
                Common.DrawThemeBackground(hTheme, hDC, 10, 1, ClientRectangle, ClientRectangle)
                pevent.Graphics.ReleaseHdc(hDC)
                Common.CloseThemeData(hTheme)
            End If
        End If
    End Sub ' OnPaintBackground

    ' <summary>
    ' Callback method that is called immediately before the property sheet 
    ' page is created and immediately after the property sheet page is destroyed
    ' </summary>
    ' <remarks>
    ' Callback methods can be used to initialize information before the 
    ' page is created and to perform cleanup after the page is destroyed.
    ' Returns value which indicates if the property sheet page should be
    ' created. For the PSPCB_CREATE message, returning a value of zero prevents
    ' the page from being created.
    ' </remarks>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function Callback(ByVal hWnd As IntPtr, _
                              ByVal Msg As PSPCALLBACKMESSAGES, _
                              ByRef Page As PROPSHEETPAGE) As Boolean
        ' For PSPCB_CREATE, returning True lets the page be created. Any other message returns
        ' False, the function's default value.
        Select Case Msg
            Case PSPCALLBACKMESSAGES.PSPCB_CREATE
                Return True

            ' Runs once after the page is destroyed. It frees the dialog template that
            ' AddPages allocated and disposes this control, so the instance must not be used
            ' afterwards.
            Case PSPCALLBACKMESSAGES.PSPCB_RELEASE
                ' deallocate memory 
                Marshal.FreeCoTaskMem(m_PropSheet.pResource)
                ' The icon handle that AddPages made with GetHicon is freed here too.
                If Not m_PropSheet.hIcon.Equals(IntPtr.Zero) Then Common.DestroyIcon(m_PropSheet.hIcon)
                ' Cleared only after the free, because pResource is read from this structure.
                ' Clearing it also drops the two delegates that the sheet held.
                m_PropSheet = Nothing
                If Not (m_Icon Is Nothing) Then
                    m_Icon.Dispose()
                    m_Icon = Nothing
                End If
                m_Files = Nothing
                Me.Dispose()
                GC.SuppressFinalize(Me)
                GC.Collect()
        End Select ' message 
    End Function ' Callback

    ' <summary>
    ' Dialog procedure for a property sheet page
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function PageProc(ByVal hWnd As IntPtr, _
                        ByVal Msg As Integer, _
                        ByVal wParam As IntPtr, _
                        ByVal lParam As IntPtr) As Integer
        Select Case Msg
            ' The control becomes a child of the page dialog. The page and sheet handles are
            ' cached for the PSM_ messages. Returning 1 lets the dialog set the default focus.
            Case 272 ' WM_INITDIALOG
                ' perform all initializations in this method.
                Common.SetParent(Me.Handle, hWnd)
                m_SheetHandle = hWnd
                m_DlgHandle = Common.GetParent(hWnd)
                Me.Visible = True
                Return 1

            ' The NotifyResult of the handler is the procedure's result. Unhandled codes and
            ' PSN_HELP return 0. The sheet reads PSN_APPLY's result from DWL_MSGRESULT (0), so
            ' it is set there and the procedure returns 1.
            Case 78 ' WM_NOTIFY
                ' Parse the lParam into a PSHNOTIFY structure.
                ' Only the NMHDR is important to us, since it contains the 
                ' pressed button.
                Dim hdr As PSHNOTIFY = _
                        CType(Marshal.PtrToStructure(lParam, GetType(PSHNOTIFY)), _
                        PSHNOTIFY)

                Select Case hdr.code
                    Case PSNOTIFYCODES.PSN_FIRST
                        Return OnActivate()

                    Case PSNOTIFYCODES.PSN_APPLY
                        ' received if IDOK or IDAPPLY pressed
                        Common.SetWindowLong(hWnd, 0, OnApply())
                        Return 1

                    Case PSNOTIFYCODES.PSN_RESET
                        ' received if IDCANCEL pressed
                        Return OnCancel()

                        ' IDHELP pressed
                    Case PSNOTIFYCODES.PSN_HELP
                        OnShowHelp()
                End Select
            ' lParam packs width in the low word and height in the high word. For example,
            ' &H01C2015E gives width 350 and height 450. OnCreatePage runs on every WM_SIZE,
            ' so an override that adds controls can run more than once.
            Case 5 ' WM_SIZE
                ' size has been changed
                Me.Width = lParam.ToInt32() And &HFFFF
                Me.Height = lParam.ToInt32() \ &H10000
                ' allow control creation in OnCreatePage()
                ' before the property sheet dialog is displayed
                OnCreatePage()
        End Select ' message
    End Function ' PageProc

    ' <summary>
    ' Create a new property sheet page
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub AddPages(ByVal fnAddPage As IntPtr, ByVal lParam As IntPtr) Implements ComDefs.IShellPropSheetExt.AddPages
        ' Builds the PROPSHEETPAGE for this instance. The structure, its template and its
        ' delegates live in m_PropSheet until PSPCB_RELEASE clears them.
        Dim hPage As IntPtr
        Dim template As New DLGTEMPLATE

        With m_PropSheet
            ' The property sheet uses dwSize to tell which structure layout it received.
            .dwSize = Marshal.SizeOf(m_PropSheet)
            ' PSP_DLGINDIRECT: pResource points to the in-memory template below.
            .dwFlags = PSP_FLAGS.PSP_DLGINDIRECT + _
                       PSP_FLAGS.PSP_USEREFPARENT + _
                       PSP_FLAGS.PSP_USETITLE + _
                       PSP_FLAGS.PSP_USECALLBACK

            If Me.RightToLeft = RightToLeft.Yes Then
                .dwFlags = .dwFlags Or PSP_FLAGS.PSP_RTLREADING
            End If

            ' GetHicon creates a new icon handle from the bitmap on each call.
            If Not (m_Icon Is Nothing) Then
                .dwFlags = .dwFlags Or PSP_FLAGS.PSP_USEHICON
                .hIcon = m_Icon.GetHicon
            End If

            If m_ShowHelpButton Then
                .dwFlags = .dwFlags Or PSP_FLAGS.PSP_HASHELP
            End If


            ' DS_CONTROL makes the page a child dialog, and this control is placed inside it
            ' at WM_INITDIALOG.
            Dim st As DialogStyles = DialogStyles.DS_3DLOOK + _
                                     DialogStyles.DS_CONTROL + _
                                     DialogStyles.WS_VISIBLE

            template.Style = st
            ' create template
            .pResource = Marshal.AllocCoTaskMem(Marshal.SizeOf(template))
            Marshal.StructureToPtr(template, .pResource, False)
            .pfnDlgProc = New ComDefs.WndProc(AddressOf Me.PageProc)
            .pfnCallback = New ComDefs.PropertySheetCallback(AddressOf Me.Callback)
            ' PSP_USETITLE above makes the sheet use this text as the tab caption.
            .pszTitle = Me.Text
        End With ' m_PropSheet

        ' A null page handle adds nothing. A page the sheet refuses is destroyed here, so it
        ' never leaks.
        hPage = Common.CreatePropertySheetPageW(m_PropSheet)
        ' Test for success and add to propsheet
        If Not hPage.Equals(IntPtr.Zero) AndAlso (Common.AddPage(fnAddPage, hPage, lParam) = 0) Then
            ' if it fails, clean up.
            Common.DestroyPropertySheetPage(hPage)
        End If
    End Sub ' IShellPropSheetExt.AddPages

    ' <summary>
    ' Replaces a page in a property sheet extension
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub ReplacePage(ByVal uPageID As Int32, ByVal lpfnReplaceWith As Int32, ByVal lParam As Int32) Implements ComDefs.IShellPropSheetExt.ReplacePage
        ' not implemented
    End Sub ' IShellPropSheetExt.ReplacePage

    ' <summary>
    ' Initializes the property sheet extension
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub Initialize(ByVal pidlFolder As Int32, _
                   ByVal lpIDataObject As ComDefs.IDataObject, _
                   ByVal hkeyProgID As Int32) Implements ComDefs.IShellExtInit.Initialize
        ' The shell maintains the lpIDataObject until the property 
        ' sheet is closed. 
        '
        ' Do not release this object.
        m_Files = New FileCollection(lpIDataObject)
    End Sub ' IShellExtInit.Initialize

    ' <summary>
    ' Register the component as a Property Sheet Handler
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), _
     ComRegisterFunction()> _
    Private Shared Sub ComReg(ByVal t As Type)
        ' The base class itself is never registered. Each derived class gets a key named after
        ' its type name, so two derived classes with the same Name share one key.
        If t.Equals(GetType(PropertySheetBase)) Then
            ' do nothing
        Else
            Common.RegisterExtension(t, "PropertySheetHandlers\" + t.Name)
        End If
    End Sub ' ComReg

    ' <summary< 
    ' Unregister the component as a Property Sheet Handler
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), _
     ComUnregisterFunction()> _
     Private Shared Sub ComUnreg(ByVal t As Type)
        If t.Equals(GetType(PropertySheetBase)) Then
            ' do nothing
        Else
            Common.UnregisterExtension(t, "PropertySheetHandlers\" + t.Name)
        End If
    End Sub ' ComUnreg
End Class ' PropertySheetBase
