Imports System.ComponentModel

''' <summary>
''' The check box of the option pages. With a Binding it shows that setting and, while AutoSave is
''' on, saves each change to it; Reload reads the setting again. Properties carries the caption and
''' the background colour.
''' </summary>
Public Class AlertCheckBox
    Inherits CheckBox

    Private ReadOnly _properties As CheckProperties
    Private _binding As SettingBinding
    Private _highlighted As Boolean

    Public AutoSave As Boolean = True
    Public IsAlert As Boolean

    Public Sub New()
        _properties = New CheckProperties(Me)
    End Sub

    Public ReadOnly Property Properties() As CheckProperties
        Get
            Return _properties
        End Get
    End Property

    Public Property EditValue() As Object
        Get
            Return Checked
        End Get
        Set(ByVal value As Object)
            Checked = CBool(value)
        End Set
    End Property

    ''' <summary>
    ''' A highlighted box shows its caption in bold.
    ''' </summary>
    Public Property Highlighted() As Boolean
        Get
            Return _highlighted
        End Get
        Set(ByVal value As Boolean)
            _highlighted = value
            Font = New Font(Font, If(value, FontStyle.Bold, FontStyle.Regular))
        End Set
    End Property

    Public Property Binding() As SettingBinding
        Get
            Return _binding
        End Get
        Set(ByVal value As SettingBinding)
            _binding = value
            Reload()
        End Set
    End Property

    Public Sub Reload()
        If _binding IsNot Nothing Then Checked = _binding.Load()
    End Sub

    Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
        If AutoSave AndAlso _binding IsNot Nothing AndAlso _binding.Load() <> Checked Then
            _binding.Save(Checked)
        End If
        MyBase.OnCheckedChanged(e)
    End Sub

    ''' <summary>
    ''' The box's settings as the designer sets them.
    ''' </summary>
    Public Class CheckProperties
        Implements ISupportInitialize

        Private ReadOnly owner As AlertCheckBox
        Public ReadOnly Appearance As New CheckAppearance()
        Public ReadOnly LookAndFeel As New CheckLookAndFeel()

        Public Sub New(ByVal owner As AlertCheckBox)
            Me.owner = owner
        End Sub

        Public Property Caption() As String
            Get
                Return owner.Text
            End Get
            Set(ByVal value As String)
                owner.Text = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>
        ''' Applies the appearance's background colour when it is to be used.
        ''' </summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If Appearance.Options.UseBackColor Then owner.BackColor = Appearance.BackColor
        End Sub
    End Class

    Public Class CheckAppearance
        Public BackColor As Color
        Public ReadOnly Options As New CheckAppearanceOptions()
    End Class

    Public Class CheckAppearanceOptions
        Public UseBackColor As Boolean
    End Class

    Public Class CheckLookAndFeel
        Public UseDefaultLookAndFeel As Boolean = True
        Public SkinName As String
    End Class
End Class
