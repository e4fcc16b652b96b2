''' <summary>
''' Asks the user to pick Yes, No, All or None for a caption and message passed in by the caller.
''' Each button stores its choice in Result and closes the form, so the caller reads Result after
''' the form closes.
''' </summary>
Public Class frmDialog

    Public Sub New(ByVal Message As String, ByVal Caption As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = Caption
        lblMessage.Text = Message

    End Sub

    Friend Enum TheDialogResult As Integer
        Yes = 0
        No = 1
        All = 3
        None = 4
    End Enum

    ''' <summary>
    ''' Starts as None, so closing the form without a button click also reads as None.
    ''' </summary>
    Friend Result As TheDialogResult = TheDialogResult.None

    'Yes
    Private Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click
        Result = TheDialogResult.Yes
        Me.Close()
    End Sub

    'No
    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        Result = TheDialogResult.No
        Me.Close()
    End Sub

    'All
    Private Sub btnAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAll.Click
        Result = TheDialogResult.All
        Me.Close()
    End Sub

    'None
    Private Sub btnNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNone.Click
        ' Callers cannot tell this click apart from closing the form any other way.
        Result = TheDialogResult.None
        Me.Close()
    End Sub

End Class
