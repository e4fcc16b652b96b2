Imports System.IO

''' <summary>
''' Shared state for the self-decrypting program.
''' </summary>
Module modVars

    ''' <summary>
    ''' Where the appended .fbx begins in the running file: the length of FB2004SD.exe itself, read
    ''' from the running file as the end of its last section in the PE headers, so a rebuilt head
    ''' needs no constant changed.
    ''' </summary>
    Friend ReadOnly Property exeLength() As Long
        Get
            Dim reader As New BinaryReader(New FileStream(Application.ExecutablePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Try
                reader.BaseStream.Position = &H3C
                Dim peHeader As Integer = reader.ReadInt32
                reader.BaseStream.Position = peHeader + 6
                Dim sections As Integer = reader.ReadUInt16
                reader.BaseStream.Position = peHeader + 20
                Dim optionalHeaderSize As Integer = reader.ReadUInt16
                Dim imageEnd As Long = 0
                For section As Integer = 0 To sections - 1
                    ' Each 40-byte section header holds SizeOfRawData at 16 and PointerToRawData at 20.
                    reader.BaseStream.Position = peHeader + 24 + optionalHeaderSize + section * 40 + 16
                    Dim rawSize As Long = reader.ReadUInt32
                    Dim rawPointer As Long = reader.ReadUInt32
                    imageEnd = Math.Max(imageEnd, rawPointer + rawSize)
                Next
                Return imageEnd
            Finally
                reader.Close()
            End Try
        End Get
    End Property

End Module
