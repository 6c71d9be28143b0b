' Holds one alert rule on a stock: which quote field to watch, how to compare it, whether to
' measure in points or as percent change from a reference value, and the threshold. GetAlert reads
' the field from a CStock, converts it to the chosen measure, and latches AlertSet when the
' comparison holds. It also returns a readable description of the rule. The flag stays set until
' ClearAlert or the global gEditAlerts flag resets it. Load and Store read and write the same
' 22-byte binary record through IStorable.
Imports System.IO

Namespace BRAREREL.Stock
Public Class CAlert
    Implements IStorable

    Private m_PropertyName As CAlertPropertyName
    Private m_Operator As CAlertOperator
    Private m_Measure As CAlertMeasure

    Private m_Value As Double
    Private m_PercentValue As Double

    ''' <summary>
    ''' Latched result of the comparison; once True, GetAlert does not recheck until the flag is
    ''' cleared.
    ''' </summary>
    Private m_AlertSet As Boolean = False

    ''' <summary>
    ''' aPercentValue is the reference that the Percents measure compares against; GetAlert reads it
    ''' only for that measure, and it defaults to 1.
    ''' </summary>
    Public Sub New(ByVal aPropertyName As PropertyName, ByVal aOperator As AlertOperator, ByVal aMeasure As Measure, ByVal aValue As Double, Optional ByVal aPercentValue As Double = 1)
        MyBase.New()
        m_PropertyName = New CAlertPropertyName(aPropertyName)
        m_Operator = New CAlertOperator(aOperator)
        m_Measure = New CAlertMeasure(aMeasure)
        m_Value = aValue
        m_PercentValue = aPercentValue
    End Sub

    Public Sub ClearAlert()
        m_AlertSet = False
    End Sub

    Public ReadOnly Property AlertSet() As Boolean
        Get
            Return m_AlertSet
        End Get
    End Property

#Region "Properties"


    Public ReadOnly Property PropName() As CAlertPropertyName
        Get
            Return m_PropertyName
        End Get
    End Property

    Public ReadOnly Property [Operator]() As CAlertOperator
        Get
            Return m_Operator
        End Get
    End Property

    Public ReadOnly Property Measure() As CAlertMeasure
        Get
            Return m_Measure
        End Get
    End Property

    Public Property Value() As Double
        Get
            Return m_Value
        End Get
        Set(ByVal Value As Double)
            m_Value = Value
        End Set
    End Property

    Public Property PercentValue() As Double
        Get
            Return m_PercentValue
        End Get
        Set(ByVal Value As Double)
            m_PercentValue = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns the description whether or not the alert fired; callers read AlertSet for the
    ''' outcome. Example: Price, ValueGreater, Points, 10 gives "Price is greater than 10 Points".
    ''' </summary>
    Public Function GetAlert(ByVal Stock As CStock) As String
        Dim val As Double
        ' While alerts are being edited, the flag is forced off and neither a comparison nor any
        ' text is produced.
        If gEditAlerts Then
            m_AlertSet = False
            Return String.Empty
        End If

        Select Case m_PropertyName.Value
            Case PropertyName.PropertyHigh
                val = Stock.High
            Case PropertyName.PropertyLow
                val = Stock.Low
            Case PropertyName.PropertyPrice
                val = Stock.Price
            Case PropertyName.PropertyVolume
                val = Stock.Volume
        End Select
        Select Case m_Measure.Value
            Case SQ4SMP.BRAREREL.Stock.Measure.Percents
                ' Percent change is the absolute distance from PercentValue, so direction is lost:
                ' with PercentValue 100, prices 110 and 90 both give 10.
                val = Math.Abs(val - m_PercentValue) / m_PercentValue * 100.0
            Case SQ4SMP.BRAREREL.Stock.Measure.Points
                val = val
        End Select
        ' Skipping the check once the flag is set keeps the alert fired even if the value moves
        ' back across the threshold.
        If Not m_AlertSet Then
            Select Case m_Operator.Value
                Case AlertOperator.ValueLower
                    m_AlertSet = val < m_Value
                Case AlertOperator.ValueLowerOrEquals
                    m_AlertSet = val <= m_Value
                Case AlertOperator.ValueEquals
                    m_AlertSet = val = m_Value
                Case AlertOperator.ValueGreaterOrEquals
                    m_AlertSet = val >= m_Value
                Case AlertOperator.ValueGreater
                    m_AlertSet = val > m_Value
            End Select
        End If

        Dim str As String
        str = m_PropertyName.ToString
        ' Percents inserts "change", e.g. "Price change is lower than 5 Percents".
        If m_Measure.Value = SQ4SMP.BRAREREL.Stock.Measure.Percents Then
            str = str & " change"
        End If

        str = str & " is "
        Select Case m_Operator.Value
            Case AlertOperator.ValueEquals
                str = str & "equals to " & m_Value.ToString("g") & " " & m_Measure.ToString
            Case AlertOperator.ValueLower, AlertOperator.ValueGreater
                str = str & m_Operator.ToString & " than " & m_Value.ToString("g") & " " & m_Measure.ToString
            ' The or-equal operators are spelled out instead of using the operator's own text,
            ' giving for example "Price is greater than 10 Points or is equal to it".
            Case AlertOperator.ValueGreaterOrEquals
                str = str & "greater than " & m_Value.ToString("g") & " " & m_Measure.ToString & " or"
                str = str & " is "
                str = str & "equal to it"
            Case AlertOperator.ValueLowerOrEquals
                str = str & "lower than " & m_Value.ToString("g") & " " & m_Measure.ToString & " or"
                str = str & " is "
                str = str & "equal to it"
        End Select
        GetAlert = str

    End Function

    ''' <summary>
    ''' Reads three Int16 codes (property, operator, measure) and then Value and PercentValue as
    ''' Doubles. Property codes are Price 0, Volume 2, High 3, Low 4; an unknown code leaves the
    ''' current setting. Exceptions are caught without rethrowing, so fields read before a failure
    ''' keep their new values.
    ''' </summary>
    Public Sub Load(ByVal s As Stream) Implements IStorable.Load
        Dim br As BinaryReader
        Try
            br = New BinaryReader(s)
            Select Case br.ReadInt16()
                Case 0
                    m_PropertyName.Value = PropertyName.PropertyPrice
                Case 2
                    m_PropertyName.Value = PropertyName.PropertyVolume
                Case 3
                    m_PropertyName.Value = PropertyName.PropertyHigh
                Case 4
                    m_PropertyName.Value = PropertyName.PropertyLow
            End Select
            Select Case br.ReadInt16()
                Case 0
                    m_Operator.Value = AlertOperator.ValueLower
                Case 1
                    m_Operator.Value = AlertOperator.ValueLowerOrEquals
                Case 2
                    m_Operator.Value = AlertOperator.ValueEquals
                Case 3
                    m_Operator.Value = AlertOperator.ValueGreaterOrEquals
                Case 4
                    m_Operator.Value = AlertOperator.ValueGreater
            End Select
            Select Case br.ReadInt16()
                Case 0
                    m_Measure.Value = SQ4SMP.BRAREREL.Stock.Measure.Points
                Case 1
                    m_Measure.Value = SQ4SMP.BRAREREL.Stock.Measure.Percents
            End Select
            m_Value = br.ReadDouble()
            m_PercentValue = br.ReadDouble()
        Catch ex As Exception
        Finally
            br = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes the record that Load reads: the same codes in the same order, then Value and
    ''' PercentValue, 3 × 2 + 2 × 8 = 22 bytes. Unlike Load, it rethrows exceptions.
    ''' </summary>
    Public Sub Store(ByVal s As Stream) Implements IStorable.Store
        Dim bw As BinaryWriter
        Try
            bw = New BinaryWriter(s)
            ' Declaring Value as Short makes each Write of an enum code emit exactly two bytes,
            ' matching Load's ReadInt16.
            Dim Value As Short
            Select Case m_PropertyName.Value
                Case PropertyName.PropertyPrice
                    Value = 0
                Case PropertyName.PropertyVolume
                    Value = 2
                Case PropertyName.PropertyHigh
                    Value = 3
                Case PropertyName.PropertyLow
                    Value = 4
            End Select
            bw.Write(Value)
            Select Case m_Operator.Value
                Case AlertOperator.ValueLower
                    Value = 0
                Case AlertOperator.ValueLowerOrEquals
                    Value = 1
                Case AlertOperator.ValueEquals
                    Value = 2
                Case AlertOperator.ValueGreaterOrEquals
                    Value = 3
                Case AlertOperator.ValueGreater
                    Value = 4
            End Select
            bw.Write(Value)
            Select Case m_Measure.Value
                Case SQ4SMP.BRAREREL.Stock.Measure.Points
                    Value = 0
                Case SQ4SMP.BRAREREL.Stock.Measure.Percents
                    Value = 1
            End Select
            bw.Write(Value)
            bw.Write(m_Value)
            bw.Write(m_PercentValue)
        Catch ex As Exception
            Throw
        Finally
            bw = Nothing
        End Try
    End Sub
End Class
End Namespace
