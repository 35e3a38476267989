Namespace pRoMiSeLanguage
    ''' <summary>
    ''' Declares no members, so an instance carries no data.
    ''' </summary>
    Public Class Language_Data
    End Class
End Namespace
