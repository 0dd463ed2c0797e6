''' <summary>
''' Gives the sync button its picture from the resources. The host takes the image as it is, so it is
''' not turned into an OLE picture.
''' </summary>
Public Class ConvertImage
    Public Shared Function getImage() As Image
        Return My.Resources.SAPKalOlAddin.SyncButtonImage
    End Function
End Class
