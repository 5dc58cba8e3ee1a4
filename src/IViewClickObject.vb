Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
''' <summary>
''' 此 Interface 定義當任一類（或結構）別實作
''' IViewClickObject 介面後，必需實作下列各 Method
''' 才能讓 MouseEvent 處理，於事件發生時，任一類
''' （或結構）別即能處理其隸屬之處理程式。
''' </summary>
Public Interface IViewClickObject

    ''' Set by ViewClickObjectList.Add and Insert; the viewport hands it to IViewClickHandle.DoHandle.
    Property ID() As String

    ''' 新增 ID 至 ClickList.
    Sub AddClickList(ByVal ID As String)

    ''' <summary>
    ''' 檢查滑鼠是否依個人興趣而點集滑鼠執行相對應之處理程式。
    ''' 若滑鼠點集該物件，則執行該物件所屬類（或結構）別之處理程序。
    ''' </summary>
    ''' <param name="e">
    ''' 包含滑鼠事件之相關資訊。
    ''' </param>
    ''' <returns>
    ''' 若為 false，則表示滑鼠未點集此物件也未執行任何程式。
    ''' 若為 true，則表示滑鼠已點集此物件，且已執行相對應之處理程式。
    ''' </returns>
    Function CheckClick(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

    ''' <summary>
    ''' 顯示出滑鼠游標停留在該物件所屬之  Bound 上時所顯示之處理程式。
    ''' </summary>
    ''' <param name="objG">
    ''' 已載入該類（或結構）別所屬之繪圖 Grahphic 控制項。
    ''' </param>
    Sub ShowMouseHover(ByVal objG As Graphics)
End Interface
