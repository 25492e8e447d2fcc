' Stand-in for the outside XP-style control library that the forms use, which no package registry
' serves: a panel that paints its background as a gradient, and a plain text box.

''' <summary>
''' A panel whose background runs from StartColor at the top to EndColor at the bottom.
''' </summary>
Public Class XPGradientPanel
    Inherits Panel

    Private _startColor As Color = Color.White
    Private _endColor As Color = Color.White

    Public Property StartColor As Color
        Get
            Return _startColor
        End Get
        Set(ByVal value As Color)
            _startColor = value
            Invalidate()
        End Set
    End Property

    Public Property EndColor As Color
        Get
            Return _endColor
        End Get
        Set(ByVal value As Color)
            _endColor = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        If ClientRectangle.Width = 0 OrElse ClientRectangle.Height = 0 Then Return
        Using brush As New LinearGradientBrush(ClientRectangle, _startColor, _endColor, LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(brush, ClientRectangle)
        End Using
    End Sub
End Class

''' <summary>
''' A plain text box.
''' </summary>
Public Class XPTextBox
    Inherits TextBox
End Class
