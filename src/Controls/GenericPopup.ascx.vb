' A message box, shown by ShowPopup for one request; the icon is the panel's CSS class.
Public Class GenericPopup
    Inherits UserControl

    Public Enum PopUpButton
        OK
    End Enum

    Public Enum PopUpIcon
        Information
    End Enum

    Public Enum PopUpWidth
        Width400px
    End Enum

    Protected WithEvents pnlPopup As Panel
    Protected WithEvents lblTitle As Label
    Protected WithEvents lblBody As Label
    Protected WithEvents btnPopup As Button

    ''' <summary>
    ''' The enum member names are used as text: for the button's caption, for the panel's CSS class
    ''' and for the width.
    ''' </summary>
    Public Sub ShowPopup(ByVal button As PopUpButton, ByVal popupIcon As PopUpIcon, ByVal popupTitle As String, ByVal popupBody As String, ByVal modalPopupWidth As PopUpWidth)
        btnPopup.Text = button.ToString()
        pnlPopup.CssClass = popupIcon.ToString()
        ' Substring(5) drops "Width", so Width400px becomes "400px" for Unit.Parse. Any new width
        ' member needs that prefix followed by a unit that Unit.Parse can read.
        pnlPopup.Width = Unit.Parse(modalPopupWidth.ToString().Substring(5))
        lblTitle.Text = popupTitle
        lblBody.Text = popupBody
        pnlPopup.Visible = True
    End Sub
End Class
