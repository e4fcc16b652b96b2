Namespace TormeRix.ShellExtensions
Namespace ComDefs

End Namespace
End Namespace
