' Event data carrying one string that is set in the constructor and can only be read afterwards.
Imports System
''' 本類別提供當使用者於文字框中鍵入 Enter 與 Escape 鍵之事
''' 件處理。
Partial Public Class ViewClickEventArgs : Inherits EventArgs
    Private _Sender As String
    Public Sub New(ByVal Sender As String)
        _Sender = Sender
    End Sub
    ''' <summary>
    ''' This is a String, separate from the Object sender argument that events receive.
    ''' </summary>
    Public ReadOnly Property Sender() As String
        Get
            Return _Sender
        End Get
    End Property

End Class
