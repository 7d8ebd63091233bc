' Holds front and back media-banner settings taken from attributes of an XML element, each
' defaulting to "Automatic".
Imports System.Xml.Linq

Public Class clsMediaBanners
    Public Property Front As String = "Automatic"
    Public Property Back As String = "Automatic"

    Public Sub SetMediaBanners(MediaBanners As XElement)
        Try
            Dim AFront As XAttribute = MediaBanners.Attribute("Front")
            Dim ABack As XAttribute = MediaBanners.Attribute("Back")
            ' A missing attribute leaves that side unchanged, keeping the default or an earlier
            ' call's value.
            If AFront IsNot Nothing Then Front = AFront.Value
            If ABack IsNot Nothing Then Back = ABack.Value
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
