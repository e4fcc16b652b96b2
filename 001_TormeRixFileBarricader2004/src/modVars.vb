Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography

''' <summary>
''' Shared state for all forms. Each field has one copy for the whole process, so every form
''' sees the same values.
''' </summary>
Module modVars

#Region "Constants"

    ''' <summary>
    ''' Holds 2147483647.
    ''' </summary>
    Friend Const int32Max As Integer = Int32.MaxValue

#End Region

#Region " General Variables "

    ''' <summary>
    ''' Icon used for deleting.
    ''' </summary>
    Friend deleteIcon As System.Drawing.Icon

    ''' <summary>
    ''' Icon used for encrypting.
    ''' </summary>
    Friend encryptIcon As System.Drawing.Icon

    ''' <summary>
    ''' Icon used for decrypting.
    ''' </summary>
    Friend decryptIcon As System.Drawing.Icon

    ''' <summary>
    ''' Icon used for files, encoded icon.
    ''' </summary>
    Friend filesIcon As System.Drawing.Icon

    ''' <summary>
    ''' Icon used for processes.
    ''' </summary>
    Friend processIcon As System.Drawing.Icon

    ''' <summary>
    ''' Icon used for information.
    ''' </summary>
    Friend infoIcon As System.Drawing.Icon

    ''' <summary>
    ''' Icon for files displayed in the Settings form.
    ''' </summary>
    Friend fileIcon As System.Drawing.Icon

    ''' <summary>
    ''' Specifies whether or not to cancel the main class.
    ''' </summary>
    Friend cancel As Boolean

    ''' <summary>
    ''' Gradient Brush used for a majority of form drawing.
    ''' </summary>
    Friend linearGradient As Drawing2D.LinearGradientBrush

    ''' <summary>
    ''' ColorBlend used for encoding banner text.
    ''' </summary>
    Friend blend As ColorBlend

    ''' <summary>
    ''' Font used for the banner on the control box.
    ''' </summary>
    Friend bannerFont As Font

    ''' <summary>
    ''' Text used for the banner.
    ''' </summary>
    Friend bannerText As String

    ''' <summary>
    ''' Specifies the current step in the decryption or encryption process.
    ''' </summary>
    Friend currentStep As Integer = 1
    ''' <summary>
    ''' The first command-line argument, with its case as typed. Main sets it before frmMain
    ''' runs.
    ''' </summary>
    Friend action As String
    Friend running As Boolean
    Friend success As Boolean
    Friend overwriteAll As Boolean
    Friend overwriteNone As Boolean
    ''' <summary>
    ''' Set only when three arguments are given and the second is exactly "temp".
    ''' </summary>
    Friend tempDecrypt As Boolean

    ''' <summary>
    ''' Specifies the arguments used.
    ''' </summary>
    Friend arguments() As String

    ''' <summary>
    ''' Specifies the total number of directories.
    ''' </summary>
    Friend totalDirectories As Integer

    ''' <summary>
    ''' Specifies the total number of files.
    ''' </summary>
    Friend totalFiles As Integer

    ''' <summary>
    ''' Specifies whether or not to load the program.
    ''' </summary>
    Friend canLoad As Boolean

#End Region

#Region " Time & Progress Variables "

    Friend fileStartTime As DateTime
    Friend fileEndTime As DateTime
    Friend processStartTime As DateTime
    Friend processEndTime As DateTime
    Friend timeLeft As TimeSpan
    Friend kiloBytesPerSecond As Double
    Friend statusItem As ListViewItem
    Friend statusSubItem As ListViewItem.ListViewSubItem

#End Region

#Region " Crypto Variables "

    ''' <summary>
    ''' The password, key and IV are kept as raw bytes and shared by all four cipher providers
    ''' below.
    ''' </summary>
    Friend password() As Byte
    Friend key() As Byte
    Friend IV() As Byte
    Friend des As System.Security.Cryptography.DESCryptoServiceProvider
    Friend rc2 As System.Security.Cryptography.RC2CryptoServiceProvider
    Friend rijndael As System.Security.Cryptography.RijndaelManaged
    Friend tdes As System.Security.Cryptography.TripleDESCryptoServiceProvider
    Friend randomNumberGenerator As System.Security.Cryptography.RandomNumberGenerator
    Friend cryptUsed As String
    Friend strengthUsed As String
    Friend fileName As String
    ''' <summary>
    ''' VB array bounds are inclusive, so this declares 262144 bytes (256 KB).
    ''' </summary>
    Friend storage(262143) As Byte
    Friend inStream As System.IO.FileStream
    Friend outStream As System.IO.FileStream
    Friend encStream As System.Security.Cryptography.CryptoStream
    ''' <summary>
    ''' Byte totals are Long because they can pass int32Max, for example with files over 2 GB.
    ''' </summary>
    Friend allFilesLength As Long
    Friend allBytesWritten As Long
    Friend totalFileLength As Long
    Friend totalBytesWritten As Long
    Friend packageSize As Integer

#End Region

End Module
