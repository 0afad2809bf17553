''' <summary>
''' Holds one scheme row as plain properties: the identity Scheme_ID, the Season_ID it belongs to,
''' and the Scheme_Name. Each setter only stores its value. It raises no notice and sets no entity
''' state, so dirty tracking for this record is not driven by these setters.
''' </summary>
Public Class clsSchemeRec
    Inherits clsDirtyDog

    Private iSchemeID As Integer            'Autoidentity
    Private iSeasonID As Integer
    Private sSchemeName As String


    '//------------------------------------------------------------------------------
    Public Property Scheme_ID() As Integer
        Get
            Return iSchemeID
        End Get
        Set(ByVal value As Integer)
            iSchemeID = value
        End Set
    End Property

    '//------------------------------------------------------------------------------
    Public Property Season_ID() As Integer
        Get
            Return iSeasonID
        End Get
        Set(ByVal value As Integer)
            iSeasonID = value
        End Set
    End Property

    '//------------------------------------------------------------------------------
    Public Property Scheme_Name() As String
        Get
            Return sSchemeName
        End Get
        Set(ByVal value As String)
            sSchemeName = value
        End Set
    End Property

End Class
