' Builds the Explorer info tip for files this class is marked for (".fbx") from the file's header
' and its length. It reads up to the first 116 bytes as ASCII and closes the stream before any
' parsing. While the file is open, other processes can still write to it. Two two-digit codes at
' the end of that header become a cipher line and a key-strength line. The file length is then
' scaled to bytes, KB, MB or GB.
Imports System.IO
Imports System.Drawing
Imports TormeRix.FB2004ShellExtension.TormeRix

<ComClass("2A3DF8AD-8B4F-4792-9BB0-E76D31166200", "824EEA67-E331-4459-82B3-DF7BA987C36F", "7B2434F0-1DE0-470f-8D61-26458C052CC6"), ShellExtensions.ExtensionFileTypes(".fbx")> Public Class ToolTip
    Inherits ShellExtensions.InfoTipHandlerBase

    Public Overrides Function OnGetInfoTip(ByVal flags As ShellExtensions.QueryInfoFlags) As String
        Dim fs As New FileStream(Filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Dim headerBytes(115) As Byte
        Dim header As String

        Dim fsLen As Long
        Try
            ' A short file fills fewer than 116 bytes and the rest of the array stays zero, so the
            ' header is always 116 characters and neither Substring call below can go out of
            ' range.
            fs.Read(headerBytes, 0, 116)
            header = System.Text.Encoding.ASCII.GetString(headerBytes)
            fsLen = fs.Length
        Finally
            fs.Close()
        End Try

        Dim ttips As String = "Protected by FileBarricader 2004" & vbCrLf

        ' Characters 112 and 113 hold the algorithm code, and characters 114 and 115 hold the
        ' strength code read below. A code other than "01" to "04" adds no line.
        Dim Algorithm As String = header.Substring(header.Length - 4, 2)

        Select Case Algorithm
            Case "01"
                ttips &= "Algorithm: DES" & vbCrLf
            Case "02"
                ttips &= "Algorithm: RC2" & vbCrLf
            Case "03"
                ttips &= "Algorithm: Rijndael (AES)" & vbCrLf
            Case "04"
                ttips &= "Algorithm: TripleDES" & vbCrLf
        End Select

        Dim Strength As String = header.Substring(header.Length - 2, 2)

        Select Case Strength
            Case "01"
                ttips &= "Strength: 64 Bits" & vbCrLf
            Case "02"
                ttips &= "Strength: 128 Bits" & vbCrLf
            Case "03"
                ttips &= "Strength: 192 Bits" & vbCrLf
            Case "04"
                ttips &= "Strength: 256 Bits" & vbCrLf
        End Select

        ' Each branch divides by 1024 once more. For example, 1,572,864 bytes is 1536 KB, which is
        ' over 1024, so it becomes 1.5 in the MB branch. Lengths above 1024 GB add no size line.
        If fsLen <= 1024 Then
            ttips &= "File size: " & Math.Round(fsLen, 2).ToString("#,###") & " bytes"
        ElseIf (fsLen / 1024) <= 1024 Then
            ttips &= "File size: " & Math.Round((fsLen / 1024), 2).ToString("#,###.#0") & " KB"
        ElseIf (fsLen / 1024 / 1024) <= 1024 Then
            ttips &= "File size: " & Math.Round((fsLen / 1024 / 1024), 2).ToString("#,###.#0") & " MB"
        ElseIf (fsLen / 1024 / 1024 / 1024) <= 1024 Then
            ttips &= "File size: " & Math.Round((fsLen / 1024 / 1024 / 1024), 2).ToString("#,###.#0") & " GB"
        End If

        Return ttips

    End Function
End Class
