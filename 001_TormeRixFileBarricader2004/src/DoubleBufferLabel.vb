''' <summary>
''' A Label that paints double-buffered, so the file information panel does not flicker while it
''' is refreshed during processing.
''' </summary>
Public Class DoubleBufferLabel
    Inherits System.Windows.Forms.Label

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
    End Sub

End Class
