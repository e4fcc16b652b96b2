' Starts the program and picks a form from the command line: one argument runs either the
' self-decryptor or frmMain with that action, three arguments also set tempDecrypt and one path in
' arguments, and any other count exits without a form.
Imports System.Windows.Forms
Imports Microsoft.Win32

Module modMain

#Region " Main Method "

    <STAThread()> _
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        Application.DoEvents()

        ' Write ico file registration so we can hopefully rip the icon
        ' directly from the file instead of using the ugly 'shortcut'
        ' default icon from Windows!
        Try
            ' A failure to write HKEY_CLASSES_ROOT is ignored, and startup goes on.
            WriteClassesRegValue(".ico\DefaultIcon", "", "%1")
        Catch
        End Try

        If args.Length = 1 Then
            Select Case args(0).ToLower
                Case "sd"
                    Dim regKey As RegistryKey = Registry.CurrentUser. _
                        OpenSubKey(AppRegKey & "\Files")
                    If regKey Is Nothing Then Exit Sub
                    Dim regValues() As String = regKey.GetValueNames
                    regKey.Close()
                    ' Exactly one stored value name is required; zero or several end the program
                    ' without a form.
                    If regValues.Length <> 1 Then Exit Sub
                    Dim selfDecryptor As New frmSelfDecryptor(regValues(0))
                    Application.Run(selfDecryptor)
                Case Else
                    action = args(0)
                    Dim MainForm As New frmMain
                    Application.Run(MainForm)
            End Select

        ElseIf args.Length = 3 Then
            action = args(0)
            ' This check is case-sensitive, unlike the lowercased one-argument check.
            If args(1) = "temp" Then tempDecrypt = True
            ReDim arguments(0)
            arguments(0) = args(2)
            Dim MainForm As New frmMain
            Application.Run(MainForm)
        End If
    End Sub

#End Region

End Module
