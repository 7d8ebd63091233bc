Imports System.Globalization

''' <summary>
''' An amount of money and its currency
''' </summary>
Public Class clsAmount
    Public Property Amount As Decimal
    Public Property Currency As String

    ''' <summary>
    ''' The export writes the number with a point whatever the culture. Text that is no number
    ''' throws to the caller.
    ''' </summary>
    Public Sub SetAmount(Price As XElement)
        Amount = Decimal.Parse(Price.Value, CultureInfo.InvariantCulture)
        Currency = CType(Price.Attribute("DenominationType"), String)
    End Sub
End Class
