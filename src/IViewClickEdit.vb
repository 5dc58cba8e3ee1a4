' Contract for a numeric editor: callers start editing with DoEdit, end it with CancelEdit, and
' handle ValidatedEdit, which passes a ViewClickEventArgs.
Imports System

Public Interface IViewClickEdit
    ''' 定義一個事件，當使用者按下Enter鍵後會被觸發
    Event ValidatedEdit(ByVal sender As Object, ByVal e As ViewClickEventArgs)
    ''' 設計一輸入視窗作輸入數字
    ''' NumEdit.RangeValue RangeOfValue 設定所能允許之數值範圍。
    Sub DoEdit(ByVal Caption As String, ByVal Text As String, ByVal Min As Double,
               ByVal Max As Double, ByVal RangeOfValue As HDFrame.NumEdit.RangeValue)
    ''' 取消輸入值模式
    Sub CancelEdit()
End Interface
