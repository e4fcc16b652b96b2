Namespace TormeRix.ShellExtensions
''' <summary>
''' Names the file types a handler registers for, comma separated: "*", "folder", a ProgID such
''' as "FBXFile" or an extension such as ".fbx".
''' </summary>
<AttributeUsage(AttributeTargets.Class)> Public Class ExtensionFileTypesAttribute
    Inherits Attribute

    Private m_FileTypes As String

    Public Sub New(ByVal fileTypes As String)
        m_FileTypes = fileTypes
    End Sub

    Public ReadOnly Property FileTypes() As String()
        Get
            Return m_FileTypes.Split(","c)
        End Get
    End Property
End Class
End Namespace
