''' <summary>
''' One Credit, or one Divider, of a profile's Credits
''' </summary>
Public Class clsCredit
    ''' <summary>
    ''' Parsed from the Divider's Type attribute by case-sensitive Enum.Parse. Any other text
    ''' throws, and SetCredit only reports it.
    ''' </summary>
    Public Enum eDividerType
        Name
        Episode
        Group
        EndDiv
    End Enum

    Public Property DividerType As eDividerType
    Public Property FullName As String          'First Middle Last
    Public Property BirthYear As Integer        '0 when unknown
    Public Property CreditSubtype As String

    Public Sub SetCredit(Credit As XElement)
        Try
            ' A Divider sets only DividerType. A named credit keeps the default, Name, and leaves
            ' the divider fields unused.
            If Credit.Name.LocalName = "Divider" Then
                DividerType = [Enum].Parse(GetType(eDividerType), Credit.Attribute("Type").Value)
            Else
                ' Casting an absent attribute gives Nothing, and the join skips it, so "Ridley"
                ' and "Scott" with no middle name give "Ridley Scott".
                Dim R() As String = {CType(Credit.Attribute("FirstName"), String), CType(Credit.Attribute("MiddleName"), String), CType(Credit.Attribute("LastName"), String)}
                FullName = String.Join(" ", R.Where(Function(s) Not String.IsNullOrEmpty(s)))
                ' An empty or absent year gives 0.
                Integer.TryParse(CType(Credit.Attribute("BirthYear"), String), BirthYear)
                CreditSubtype = CType(Credit.Attribute("CreditSubtype"), String)
            End If
        Catch ex As Exception
            ' The credit is only reported, not dropped; BuildProfile adds it to Credits as far as
            ' it was filled.
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
