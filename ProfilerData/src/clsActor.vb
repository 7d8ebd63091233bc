''' <summary>
''' One Actor, or one Divider, of a profile's Actors
''' </summary>
Public Class clsActor
    ''' <summary>
    ''' Parsed from the Divider's Type attribute. Enum.Parse matches the names case-sensitively, so
    ''' any other value throws and is only reported.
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
    Public Property Role As String

    Public Sub SetActor(Actor As XElement)
        Try
            ' A Divider leaves FullName, BirthYear and Role unset. A named actor keeps DividerType
            ' at its default, Name.
            If Actor.Name.LocalName = "Divider" Then
                DividerType = [Enum].Parse(GetType(eDividerType), Actor.Attribute("Type").Value)
            Else
                ' An absent attribute casts to Nothing rather than throwing, and the join drops
                ' empty parts: Harry, Dean, Stanton gives "Harry Dean Stanton"; FirstName Bolaji
                ' alone gives "Bolaji".
                Dim R() As String = {CType(Actor.Attribute("FirstName"), String), CType(Actor.Attribute("MiddleName"), String), CType(Actor.Attribute("LastName"), String)}
                FullName = String.Join(" ", R.Where(Function(s) Not String.IsNullOrEmpty(s)))
                ' An empty or absent year gives 0.
                Integer.TryParse(CType(Actor.Attribute("BirthYear"), String), BirthYear)
                Role = CType(Actor.Attribute("Role"), String)
            End If
        Catch ex As Exception
            ' The error is only written out; BuildProfile still adds this half-filled actor to its
            ' list.
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
