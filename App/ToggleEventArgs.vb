''' <summary>
''' Event data carrying one public Enabled flag, set by the constructor.
''' </summary>
Public Class ToggleEventArgs
  Inherits EventArgs


  Public Sub New(ByVal enabled As Boolean)
    MyBase.New()
    Me.Enabled = enabled
  End Sub


  Public Enabled As Boolean


End Class
