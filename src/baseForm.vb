''' <summary>
''' A Windows Forms form that adds no members of its own.
''' </summary>
Public Class baseForm
    Inherits Form
End Class
