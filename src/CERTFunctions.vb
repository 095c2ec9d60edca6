' Defines image alignment and place-format choices, and a CertState holder for certificate options
' whose Clear sets their defaults.
Imports System.Collections.Generic

Public Module CERTFunctions
    Public Enum ImageHoriz
        Left
        Centre
        Right
    End Enum
    Public Enum ImageVert
        Top
        Middle
        Bottom
    End Enum
    Public Enum PlaceFormat
        Numeric
        Textual
    End Enum
    Public Class CertState
        Public ImgH As ImageHoriz
        Public ImgV As ImageVert
        Public Places as PlaceFormat
        Public AwardMapping As Dictionary (Of Integer, String)
        Public ExtraFields as Dictionary(Of String, String)

        ''' <summary>
        ''' Fields start as Nothing, so Clear must run before the dictionaries are used; each call
        ''' swaps in new empty ones.
        ''' </summary>
        Public Sub Clear()
            ImgH = ImageHoriz.Centre
            ImgV = ImageVert.Middle
            Places = PlaceFormat.Numeric
            AwardMapping = New Dictionary(Of Integer, String)
            ExtraFields = New Dictionary(Of string, string)

        End Sub
    End Class
End Module
