''' <summary>
''' Assembly-level attribute that carries a label, an integer priority and a required flag, set once
''' through the constructor and exposed only as read-only properties; it is hidden from COM.
''' </summary>
<AttributeUsage(AttributeTargets.Assembly)> _
<Runtime.InteropServices.ComVisible(False)> _
Public NotInheritable Class ZalrozoDTUpdateable
    Inherits Attribute

#Region "Classes"

#Region "Construction"

    ''' <summary>
    ''' Stores the arguments as given, with no checks on the label or the priority range.
    ''' </summary>
    Public Sub New(ByVal labelText As String, ByVal priorityValue As Integer, ByVal required As Boolean)
        Me._label = labelText
        Me._priority = priorityValue
        Me._isRequired = required
    End Sub

#End Region

#End Region

#Region "Attributes"

    Private _label As String
    Public ReadOnly Property Label() As String
        Get
            Return Me._label
        End Get
    End Property

    Private _isRequired As Boolean
    Public ReadOnly Property IsRequired() As Boolean
        Get
            Return Me._isRequired
        End Get
    End Property

    Private _priority As Integer
    Public ReadOnly Property Priority() As Integer
        Get
            Return Me._priority
        End Get
    End Property

#End Region

End Class
