' Wraps the Measure enum so an alert's unit can be shown and parsed as text. ToString gives
' "Points" or "Percents", which CAlert appends to its description, and Parse accepts either word
' in any case.
Namespace BRAREREL.Stock
Public Class CAlertMeasure
    Private m_Value As Measure

    Public Sub New(ByVal Value As Measure)
        MyBase.New()
        m_Value = Value
    End Sub

    Public Property Value() As Measure
        Get
            Return m_Value
        End Get
        Set(ByVal Value As Measure)
            m_Value = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim str As String = String.Empty
        Select Case m_Value
            Case Measure.Percents
                str = "Percents"
            Case Measure.Points
                str = "Points"
        End Select
        Return str
    End Function

    ''' <summary>
    ''' Input that matches neither word leaves the current value unchanged.
    ''' </summary>
    Public Sub Parse(ByVal Value As String)
        Dim s As String = Value.ToLower
        If s = "percents" Then m_Value = Measure.Percents
        If s = "points" Then m_Value = Measure.Points
    End Sub

End Class

Public Enum Measure
    Points
    Percents
End Enum
End Namespace
