Namespace POSInventoryPOROModule
    ''' <summary>
    ''' These three classes declare no members and hold nothing.
    ''' </summary>
    Public Class Document_Data
    End Class

    Public Class PropertyValue_Data
    End Class

    Public Class POSInventoryPOROModule
    End Class
End Namespace
