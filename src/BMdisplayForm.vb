''' <summary>
''' Modal dialog opened from the band map's context menu to list stored watch data.
''' </summary>
Public Class BMdisplayForm

End Class
