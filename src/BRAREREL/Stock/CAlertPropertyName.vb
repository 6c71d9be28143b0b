' Wraps the PropertyName enum, which selects the CStock quote field an alert watches. ToString
' supplies a display name and Parse reads one back, ignoring case.
Namespace BRAREREL.Stock
Public Class CAlertPropertyName
    Private m_Value As PropertyName

    Public Sub New(ByVal Value As PropertyName)
        MyBase.New()
        m_Value = Value
    End Sub

    Public Property Value() As PropertyName
        Get
            Return m_Value
        End Get
        Set(ByVal Value As PropertyName)
            m_Value = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim str As String = String.Empty
        Select Case m_Value
            Case PropertyName.PropertyHigh
                str = "High"
            Case PropertyName.PropertyLow
                str = "Low"
            Case PropertyName.PropertyPrice
                str = "Price"
            Case PropertyName.PropertyVolume
                str = "Volume"
        End Select
        Return str
    End Function

    ''' <summary>
    ''' Unlike the other wrappers, this Parse also returns the resulting value, which is the
    ''' previous one when the text is not a known name.
    ''' </summary>
    Public Function Parse(ByVal Value As String) As PropertyName
        Dim s As String = Value.ToLower
        If s = "high" Then m_Value = PropertyName.PropertyHigh
        If s = "low" Then m_Value = PropertyName.PropertyLow
        If s = "price" Then m_Value = PropertyName.PropertyPrice
        If s = "volume" Then m_Value = PropertyName.PropertyVolume
        Return m_Value
    End Function
End Class

''' <summary>
''' CAlert stores these with explicit codes Price 0, Volume 2, High 3, Low 4, so the file format
''' does not follow these ordinals (Volume is 1 here).
''' </summary>
Public Enum PropertyName
    PropertyPrice
    PropertyVolume
    PropertyHigh
    PropertyLow
End Enum
End Namespace
