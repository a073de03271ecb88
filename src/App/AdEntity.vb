''' <summary>
''' Empty abstract base class used as the type of AdDataAccessOptions.Entity.
''' </summary>
Public MustInherit Class AdEntity

    Sub New()

    End Sub

End Class
