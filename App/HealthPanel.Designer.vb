Imports System.ComponentModel

Partial Public Class HealthPanel
    Inherits PerformanceIndicator

    Private components As IContainer

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso Not Me.components Is Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New Container
    End Sub
End Class
