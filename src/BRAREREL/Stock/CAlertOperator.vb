' Wraps the AlertOperator enum with a text form. ToString yields a lower-case phrase that CAlert
' inserts into its alert description, and Parse maps the same phrases back, ignoring case.
Namespace BRAREREL.Stock
Public Class CAlertOperator
    Private m_Value As AlertOperator

    Public Sub New(ByVal Value As AlertOperator)
        MyBase.New()
        m_Value = Value
    End Sub

    Public Property Value() As AlertOperator
        Get
            Return m_Value
        End Get
        Set(ByVal Value As AlertOperator)
            m_Value = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim str As String = String.Empty
        Select Case m_Value
            Case AlertOperator.ValueLower
                str = "lower"
            Case AlertOperator.ValueLowerOrEquals
                str = "lower or equal"
            Case AlertOperator.ValueEquals
                str = "equal"
            Case AlertOperator.ValueGreaterOrEquals
                str = "greater or equal"
            Case AlertOperator.ValueGreater
                str = "greater"
        End Select
        Return str
    End Function

    ''' <summary>
    ''' Accepts exactly the strings that ToString produces, so ToString followed by Parse restores
    ''' the value; any other text leaves it unchanged.
    ''' </summary>
    Public Sub Parse(ByVal Value As String)
        Dim s As String = Value.ToLower
        If s = "lower" Then m_Value = AlertOperator.ValueLower
        If s = "lower or equal" Then m_Value = AlertOperator.ValueLowerOrEquals
        If s = "equal" Then m_Value = AlertOperator.ValueEquals
        If s = "greater or equal" Then m_Value = AlertOperator.ValueGreaterOrEquals
        If s = "greater" Then m_Value = AlertOperator.ValueGreater
    End Sub
End Class

''' <summary>
''' Ordinal values run from 0 to 4 in this order, and the codes that CAlert assigns explicitly when
''' storing match them.
''' </summary>
Public Enum AlertOperator
    ValueLower
    ValueLowerOrEquals
    ValueEquals
    ValueGreaterOrEquals
    ValueGreater
End Enum
End Namespace
