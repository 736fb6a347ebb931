''' <summary>
''' The group whose node was chosen in a GroupPage.
''' </summary>
Public Class NodeSelectedArgs
    Inherits EventArgs

    Public ReadOnly Group As NavigationGroup

    Public Sub New(ByVal group As NavigationGroup)
        Me.Group = group
    End Sub
End Class
