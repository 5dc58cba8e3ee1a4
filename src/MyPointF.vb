''' <summary>
''' A point of Single coordinates. It is a class, so a view can share the viewport's own Min, Max
''' and Margin objects.
''' </summary>
<Serializable()> _
Public Class MyPointF
    Public X As Single
    Public Y As Single
End Class
