''' <summary>
''' Stand-in for HDFrame's NumEdit, an outside framework that can't be had: only the enum that
''' IViewClickEdit.DoEdit's signature names.
''' </summary>
Public Class NumEdit
    Public Enum RangeValue
        MinToMax
    End Enum
End Class
