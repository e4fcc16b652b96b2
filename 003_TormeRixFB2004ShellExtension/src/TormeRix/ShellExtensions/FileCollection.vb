Imports System.Collections.ObjectModel
Imports System.Text

Namespace TormeRix.ShellExtensions
''' <summary>
''' The paths of the selection Explorer hands over: the CF_HDROP block of its data object.
''' </summary>
Public Class FileCollection
    Inherits ReadOnlyCollection(Of String)

    ''' <summary>
    ''' The base constructor needs the finished list, so the paths are read by a Shared function
    ''' before the object exists, and the collection cannot change afterwards.
    ''' </summary>
    Public Sub New(ByVal dataObject As ComDefs.IDataObject)
        MyBase.New(ReadPaths(dataObject))
    End Sub

    Private Shared Function ReadPaths(ByVal dataObject As ComDefs.IDataObject) As List(Of String)
        Dim paths As New List(Of String)
        Dim format As ComDefs.FORMATETC
        Dim medium As ComDefs.STGMEDIUM
        format.cfFormat = 15 ' CF_HDROP
        format.dwAspect = 1 ' DVASPECT_CONTENT
        format.lindex = -1
        format.tymed = 1 ' TYMED_HGLOBAL
        ' Any nonzero HRESULT gives an empty collection, and nothing is released because no medium
        ' was received.
        If dataObject.GetData(format, medium) <> 0 Then Return paths
        ' Index -1 asks for the count, so two selected paths loop over indices 0 and 1, and zero
        ' paths skip the loop.
        For index As Integer = 0 To Common.DragQueryFile(medium.hGlobal, -1, Nothing, 0) - 1
            ' The queried length excludes the terminating null, hence the +1.
            Dim path As New StringBuilder(Common.DragQueryFile(medium.hGlobal, index, Nothing, 0) + 1)
            Common.DragQueryFile(medium.hGlobal, index, path, path.Capacity)
            paths.Add(path.ToString)
        Next
        ' The medium is freed only after every path has been copied out of it.
        Common.ReleaseStgMedium(medium)
        Return paths
    End Function
End Class
End Namespace
