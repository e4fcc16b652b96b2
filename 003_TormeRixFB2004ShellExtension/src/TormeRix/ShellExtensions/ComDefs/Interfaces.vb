Imports System.ComponentModel

Namespace TormeRix.ShellExtensions.ComDefs
''' <summary>
''' The shell's COM interfaces that the handlers implement or call. Each declares its methods in
''' the order of its vtable.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Never), ComVisible(True), Guid("000214E8-0000-0000-C000-000000000046"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Public Interface IShellExtInit
    ''' <summary>
    ''' Without PreserveSig, a failing HRESULT from Initialize is thrown as an exception rather than
    ''' returned.
    ''' </summary>
    Sub Initialize(ByVal pidlFolder As Integer, ByVal lpIDataObject As IDataObject, ByVal hkeyProgID As Integer)
End Interface

<EditorBrowsable(EditorBrowsableState.Never), ComVisible(True), Guid("000214E4-0000-0000-C000-000000000046"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Public Interface IContextMenu
    ''' <summary>
    ''' PreserveSig hands back the raw HRESULT, whose success code carries the number of command IDs
    ''' the handler used.
    ''' </summary>
    <PreserveSig()> Function QueryContextMenu(ByVal hMenu As IntPtr, ByVal iMenu As Integer, ByVal idCmdFirst As Integer, _
        ByVal idCmdLast As Integer, ByVal uFlags As Integer) As Integer
    ''' <summary>
    ''' lpVerb carries either a pointer to a verb string or a command offset in its low word.
    ''' </summary>
    <PreserveSig()> Function InvokeCommand(ByRef pici As CMINVOKECOMMANDINFO) As Integer
    ''' <summary>
    ''' uFlags picks what is written to pszName, for example 4 for GCS_VERBW and 5 for
    ''' GCS_HELPTEXTW. cchMax counts characters, not bytes.
    ''' </summary>
    <PreserveSig()> Function GetCommandString(ByVal idCmd As Integer, ByVal uFlags As Integer, ByVal pReserved As IntPtr, _
        ByVal pszName As IntPtr, ByVal cchMax As Integer) As Integer
End Interface

<EditorBrowsable(EditorBrowsableState.Never), ComVisible(True), Guid("0000010E-0000-0000-C000-000000000046"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Public Interface IDataObject
    ''' <summary>
    ''' These interfaces bind by vtable slot, so swapping any two declarations here would route
    ''' calls to the wrong method.
    ''' </summary>
    <PreserveSig()> Function GetData(ByRef pformatetcIn As FORMATETC, ByRef pmedium As STGMEDIUM) As Integer
    <PreserveSig()> Function GetDataHere(ByRef pformatetc As FORMATETC, ByRef pmedium As STGMEDIUM) As Integer
    <PreserveSig()> Function QueryGetData(ByRef pformatetc As FORMATETC) As Integer
    <PreserveSig()> Function GetCanonicalFormatEtc(ByRef pformatectIn As FORMATETC, ByRef pformatetcOut As FORMATETC) As Integer
    <PreserveSig()> Function SetData(ByRef pformatetc As FORMATETC, ByRef pmedium As STGMEDIUM, ByVal fRelease As Boolean) As Integer
    <PreserveSig()> Function EnumFormatEtc(ByVal dwDirection As DATADIR, ByRef ppenumFormatEtc As IntPtr) As Integer
    <PreserveSig()> Function DAdvise(ByRef pformatetc As FORMATETC, ByVal advf As Integer, ByVal pAdvSink As IntPtr, ByRef pdwConnection As Integer) As Integer
    <PreserveSig()> Function DUnadvise(ByVal dwConnection As Integer) As Integer
    <PreserveSig()> Function EnumDAdvise(ByRef ppenumAdvise As IntPtr) As Integer
End Interface

<EditorBrowsable(EditorBrowsableState.Never), ComVisible(True), Guid("00021500-0000-0000-C000-000000000046"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Public Interface IQueryInfo
    ''' <summary>
    ''' Tip receives a CoTaskMem string, which the caller must free.
    ''' </summary>
    Sub GetInfoTip(ByVal Flags As QueryInfoFlags, ByRef Tip As IntPtr)
    Function GetInfoFlags() As InfoFlags
End Interface

<EditorBrowsable(EditorBrowsableState.Never), ComVisible(True), Guid("BB2E617C-0920-11D1-9A0B-00C04FC2D6C1"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Public Interface IExtractImage
    ''' <summary>
    ''' prgSize is the thumbnail size asked for, in pixels. pdwFlags is passed in and may be changed
    ''' on return.
    ''' </summary>
    Sub GetLocation(ByVal pszPathBuffer As Int32, ByVal cch As Int32, ByRef pdwPriority As Int32, ByRef prgSize As SIZE, _
        ByVal dwRecClrDepth As Int32, ByRef pdwFlags As ThumbnailFlags)
    Function Extract() As Int32
End Interface

<EditorBrowsable(EditorBrowsableState.Never), ComVisible(True), Guid("953BB1EE-93B4-11D1-98A3-00C04FB687DA"), _
    InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Public Interface IExtractImage2
    ''' <summary>
    ''' Without PreserveSig, the returned Long maps to the final out parameter, the 64-bit FILETIME
    ''' stamp.
    ''' </summary>
    Function GetDateStamp() As Long
End Interface

<EditorBrowsable(EditorBrowsableState.Never)> Public Structure SIZE
    Public cx As Integer
    Public cy As Integer
End Structure

''' <summary>
''' What GetData is asked for: CF_HDROP (15) as TYMED_HGLOBAL (1) for the selected files.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Never)> Public Structure FORMATETC
    ''' <summary>
    ''' CLIPFORMAT is 16 bits, and sequential layout pads ptd to pointer alignment.
    ''' </summary>
    Public cfFormat As Short
    Public ptd As IntPtr
    Public dwAspect As Integer
    Public lindex As Integer
    ''' <summary>
    ''' tymed is a bit set, and 1 is TYMED_HGLOBAL.
    ''' </summary>
    Public tymed As Integer
End Structure

<EditorBrowsable(EditorBrowsableState.Never)> Public Structure STGMEDIUM
    Public tymed As Integer
    ''' <summary>
    ''' hGlobal occupies the slot of the native union of medium handles.
    ''' </summary>
    Public hGlobal As IntPtr
    Public pUnkForRelease As IntPtr
End Structure

''' <summary>
''' These are bits for CMINVOKECOMMANDINFO.fMask and combine with Or. Unicode marks the extended
''' form that also carries wide strings.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Never), Flags()> Public Enum InvokeCommandMask As Integer
    Icon = &H10
    HotKey = &H20
    FlagNoUi = &H400
    Unicode = &H4000
    NoConsole = &H8000
    AsyncOk = &H100000
    PtInvoke = &H20000000
End Enum
End Namespace
