' Stand-in for the maker's commons library: the UI angle box (a NumericUpDown that shows a unit,
' an "unset" text at Minimum and a "various" text at Maximum).
Imports System.Windows.Forms

Namespace SelteRenCommons_UI

''' <summary>
''' Minimum means unset and Maximum means various; both give Angle = NaN. Only the user's edits
''' raise ValueChangedByUser, not SetValue or SetStatus_*.
''' </summary>
Public Class Tk_AngleUDWithMinMax
    Inherits NumericUpDown

    Private _DisplayUnitText As String = ""
    Private _MinValueText As String = ""
    Private _MaxValueText As String = ""
    Private _SettingValue As Boolean = False

    Public Event ValueChangedByUser(sender As Object, e As EventArgs)

    Public Property DisplayUnitText As String
        Get
            Return _DisplayUnitText
        End Get
        Set(value As String)
            _DisplayUnitText = value
            UpdateEditText()
        End Set
    End Property

    Public Property MinValueText As String
        Get
            Return _MinValueText
        End Get
        Set(value As String)
            _MinValueText = value
            UpdateEditText()
        End Set
    End Property

    Public Property MaxValueText As String
        Get
            Return _MaxValueText
        End Get
        Set(value As String)
            _MaxValueText = value
            UpdateEditText()
        End Set
    End Property

    ''' <summary>
    ''' NaN when unset or various; an angle in -360..0 is given as its positive equivalent.
    ''' </summary>
    Public ReadOnly Property Angle As Double
        Get
            If Value = Minimum OrElse Value = Maximum Then Return Double.NaN
            Return If(Value < 0, CDbl(Value) + 360, CDbl(Value))
        End Get
    End Property

    Public Sub SetValue(angle As Double)
        SetValueByCode(CDec(angle))
    End Sub

    Public Sub SetStatus_Unset()
        SetValueByCode(Minimum)
    End Sub

    Public Sub SetStatus_Various()
        SetValueByCode(Maximum)
    End Sub

    Private Sub SetValueByCode(newValue As Decimal)
        _SettingValue = True
        Try
            Value = newValue
        Finally
            _SettingValue = False
        End Try
    End Sub

    Protected Overrides Sub OnValueChanged(e As EventArgs)
        MyBase.OnValueChanged(e)
        If Not _SettingValue Then RaiseEvent ValueChangedByUser(Me, e)
    End Sub

    Public Overrides Sub UpButton()
        ParseUserText()
        MyBase.UpButton()
    End Sub

    Public Overrides Sub DownButton()
        ParseUserText()
        MyBase.DownButton()
    End Sub

    Protected Overrides Sub ValidateEditText()
        UpdateEditText()
    End Sub

    Protected Overrides Sub UpdateEditText()
        ParseUserText()
        Dim newText As String
        If Value = Minimum Then
            newText = _MinValueText
        ElseIf Value = Maximum Then
            newText = _MaxValueText
        Else
            newText = Value.ToString("F" & DecimalPlaces) & _DisplayUnitText
        End If
        If Text <> newText Then
            ChangingText = True
            Text = newText
        End If
    End Sub

    ''' <summary>
    ''' Reads the text the user typed, which may keep the unit text shown after the number.
    ''' </summary>
    Private Sub ParseUserText()
        If Not UserEdit Then Exit Sub
        If _DisplayUnitText <> "" AndAlso Text.EndsWith(_DisplayUnitText) Then
            ChangingText = True
            Text = Text.Substring(0, Text.Length - _DisplayUnitText.Length)
        End If
        ParseEditText()
    End Sub

End Class

End Namespace
