''' <summary>
''' Holds one Boolean flag per disc feature plus a free-text OtherFeatures string, filled from XML
''' by SetFeatures. SetFeatures walks the direct child elements of the given element and matches
''' each one to a property by its local name, converting the text with CBool. Names that match no
''' case are skipped. Properties with no matching element keep their previous values, so a fresh
''' instance leaves them False or Nothing.
''' </summary>
Public Class clsFeatures

    Public Property FeatureBDLive As Boolean
    Public Property FeatureBonusTrailers As Boolean
    Public Property FeatureClosedCaptioned As Boolean
    Public Property FeatureCommentary As Boolean
    Public Property FeatureDeletedScenes As Boolean
    Public Property FeatureDigitalCopy As Boolean
    Public Property FeatureDVDROMContent As Boolean
    Public Property FeatureGame As Boolean
    Public Property FeatureInterviews As Boolean
    Public Property FeatureMakingOf As Boolean
    Public Property FeatureMultiAngle As Boolean
    Public Property FeatureMusicVideos As Boolean
    Public Property FeatureOuttakes As Boolean
    Public Property FeaturePhotoGallery As Boolean
    Public Property FeaturePIP As Boolean
    Public Property FeatureProductionNotes As Boolean
    Public Property FeatureSceneAccess As Boolean
    Public Property FeatureStoryboardComparisons As Boolean
    Public Property FeatureTHXCertified As Boolean
    Public Property FeatureTrailer As Boolean
    Public Property FeatureDBOX As Boolean
    Public Property FeatureCineChat As Boolean
    Public Property FeaturePlayAll As Boolean
    Public Property FeatureMovieIQ As Boolean

    Public Property OtherFeatures As String

    ''' <summary>
    ''' If Features is Nothing, the resulting exception is caught below like any other error, so the
    ''' method returns normally with nothing assigned.
    ''' </summary>
    Public Sub SetFeatures(ByVal Features As XElement)
        Try
            For Each X As XElement In Features.Elements
                ' LocalName drops any namespace, so prefixed elements still match. Matching is
                ' case-sensitive, and a repeated element overwrites the earlier value.
                Select Case X.Name.LocalName
                    Case "FeatureSceneAccess"
                        ' CBool on text accepts "True" or "False" in any case, and numeric text
                        ' such as "1" gives True while "0" gives False. Empty or other text throws
                        ' InvalidCastException.
                        FeatureSceneAccess = CBool(X.Value)
                    Case "FeatureCommentary"
                        FeatureCommentary = CBool(X.Value)
                    Case "FeatureTrailer"
                        FeatureTrailer = CBool(X.Value)
                    Case "FeaturePhotoGallery"
                        FeaturePhotoGallery = CBool(X.Value)
                    Case "FeatureDeletedScenes"
                        FeatureDeletedScenes = CBool(X.Value)
                    Case "FeatureMakingOf"
                        FeatureMakingOf = CBool(X.Value)
                    Case "FeatureProductionNotes"
                        FeatureProductionNotes = CBool(X.Value)
                    Case "FeatureGame"
                        FeatureGame = CBool(X.Value)
                    Case "FeatureDVDROMContent"
                        FeatureDVDROMContent = CBool(X.Value)
                    Case "FeatureMultiAngle"
                        FeatureMultiAngle = CBool(X.Value)
                    Case "FeatureMusicVideos"
                        FeatureMusicVideos = CBool(X.Value)
                    Case "FeatureInterviews"
                        FeatureInterviews = CBool(X.Value)
                    Case "FeatureStoryboardComparisons"
                        FeatureStoryboardComparisons = CBool(X.Value)
                    Case "FeatureOuttakes"
                        FeatureOuttakes = CBool(X.Value)
                    Case "FeatureClosedCaptioned"
                        FeatureClosedCaptioned = CBool(X.Value)
                    Case "FeatureTHXCertified"
                        FeatureTHXCertified = CBool(X.Value)
                    Case "FeaturePIP"
                        FeaturePIP = CBool(X.Value)
                    Case "FeatureBDLive"
                        FeatureBDLive = CBool(X.Value)
                    Case "FeatureBonusTrailers"
                        FeatureBonusTrailers = CBool(X.Value)
                    Case "FeatureDigitalCopy"
                        FeatureDigitalCopy = CBool(X.Value)
                    Case "FeatureDBOX"
                        FeatureDBOX = CBool(X.Value)
                    Case "FeatureCineChat"
                        FeatureCineChat = CBool(X.Value)
                    Case "FeaturePlayAll"
                        FeaturePlayAll = CBool(X.Value)
                    Case "FeatureMovieIQ"
                        FeatureMovieIQ = CBool(X.Value)
                    Case "OtherFeatures"
                        ' Stored as the element's raw concatenated text with no trimming, so an
                        ' empty element gives an empty string.
                        OtherFeatures = X.Value
                End Select
            Next
        Catch ex As Exception
            ' The first bad element stops the loop, but properties assigned before it keep their
            ' new values, leaving the object partly updated.
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
