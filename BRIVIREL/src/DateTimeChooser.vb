Imports System.Windows.Forms

''' <summary>
''' Each button click steps Value by one unit of TimeMode, and the label shows the value in the
''' format that belongs to that mode.
''' </summary>
Public Class DateTimeChooser
    Public Event TimeValueChanged(ValueIndateFormat As Date, ValueInMyFormat As String)
    ''' <summary>
    ''' This default must match the default of _timeMode (month); change the two together.
    ''' </summary>
    Dim _timeFormat As String = "MMMM.yyyy"
    Dim _timeMode As Mode = DateTimeChooser.Mode.month

    ''' <summary>  Diese Auflistung enthält die Zeit-Modis, die für das Chooser-Control 
    ''' ausgewählt werden können.</summary>
    Public Enum Mode
        day
        month
        year
    End Enum

    ''' <summary>Der TimeMode für den Monate, Tage oder Jahre weitergestellt werden.   
    ''' <para></para>
    ''' Die Voreinstellung ist Monate ändern!</summary>
    Public Property TimeMode As Mode
        Get
            Return _timeMode
        End Get
        Set(modus As Mode)
            ' Only the format changes here; the label keeps its old text until Value is set again.
            _timeMode = modus
            Select Case modus
                Case Mode.day
                    _timeFormat = "dd.MM.yyyy"
                Case Mode.month
                    _timeFormat = "MMMM.yyyy"
                Case Mode.year
                    _timeFormat = "yyyy"
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The label keeps its designer text until Value is first set, even though this field already
    ''' holds the creation time.
    ''' </summary>
    Dim _timeValue As Date = Now

    ''' <summary> Wert für die alleinstehende Benutzung des Steuerelementes.  
    ''' Der in den Wert welcher Tag geschrieben werden soll.</summary>
    ''' <remarks>Achtung Datumwert und Text wird in verschienden Formaten zurückgegeben</remarks>
    Public Property Value As Date
        Get
            Return _timeValue
        End Get
        Set(value As Date)
            _timeValue = value
            ' With a German culture, 15 December 2019 in month mode gives "Dezember.2019", and in
            ' day mode "15.12.2019".
            ValueLabel.Text = Format(value, _timeFormat)
        End Set
    End Property

    Private Sub ForeButton_Click(sender As Object, e As EventArgs) Handles ForeButton.Click
        Select Case _timeMode
            Case Mode.day
                Value = _timeValue.AddDays(+1)
            Case Mode.month
                ' AddMonths clamps to the month's last day. 31 January plus one month gives 28 or
                ' 29 February, and stepping back gives 28 or 29 January, not 31.
                Value = _timeValue.AddMonths(+1)
            Case Mode.year
                ' A 29 February steps to 28 February of the next year.
                Value = _timeValue.AddYears(+1)
        End Select
        ' The event fires only from the buttons, never when Value is set in code, and it passes
        ' both the date and the formatted text.
        RaiseEvent TimeValueChanged(Value, ValueLabel.Text)
    End Sub

    Private Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click
        Select Case _timeMode
            Case Mode.day
                Value = _timeValue.AddDays(-1)
            Case Mode.month
                Value = _timeValue.AddMonths(-1)
            Case Mode.year
                Value = _timeValue.AddYears(-1)
        End Select
        RaiseEvent TimeValueChanged(Value, ValueLabel.Text)

    End Sub

    Private Sub DateTimeChooser_FontChanged(sender As Object, e As EventArgs) Handles Me.FontChanged
        ' The designer gives the label its own font, so it would not follow the control's font
        ' without this handler.
        ValueLabel.Font = Font
    End Sub

    Private Sub DateTimeChooser_ForeColorChanged(sender As Object, e As EventArgs) Handles Me.ForeColorChanged
        ValueLabel.ForeColor = ForeColor
    End Sub
End Class
