' Base class of the viewport shapes. It links each one to its vp_Viewport, keeps visibility, a
' free Tag and the Bounds rectangle, and declares Move, Drive, Mirror and Reset for the subclasses
' to provide. Subclasses keep Bounds current through SetMinMax, which in the shown subclasses
' reports the points to the viewport and then calls SetBounds. Clone makes a deep copy by binary
' serialization while the viewport link is taken off, and Dispose hands on to the overridable
' FreeObject.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Runtime.Serialization

<Serializable()> _
Public MustInherit Class vp_ViewBase
    Implements IDisposable

#Region "Dim --------------------------------------------------------------------------------------"
    ' Dim --------------------------------------------------------------------------------------

    Private mViewPort As vp_Viewport

    Private _Visible As Boolean = True
    ''' <summary>
    ''' Clone serializes Tag along with the object, so anything stored here must be serializable or
    ''' Clone throws.
    ''' </summary>
    Private _Tag As Object = Nothing

    ''' <summary>
    ''' Written by the subclasses' SetBounds. Bounds returns a copy because RectangleF is a
    ''' structure, so callers cannot change it through the property.
    ''' </summary>
    Protected _Bounds As New RectangleF

#End Region    ' Dim --------------------------------------------------------------------------------------

#Region "Property --------------------------------------------------------------------------------------"
    ' Property --------------------------------------------------------------------------------------

    Public Overridable Property Viewport() As vp_Viewport
        Get
            ' Overridable so subclasses can act when the viewport changes; vp_Text moves its font
            ' event handlers there.
            Return mViewPort
        End Get
        Set(ByVal Value As vp_Viewport)
            mViewPort = Value
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal Value As Boolean)
            _Visible = Value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return _Tag
        End Get
        Set(ByVal Value As Object)
            _Tag = Value
        End Set
    End Property

    Public ReadOnly Property Bounds() As RectangleF
        Get
            Return _Bounds
        End Get
    End Property


#End Region    ' Property --------------------------------------------------------------------------------------

#Region "Public Function ------------------------------------------------------------------------------"
    ' Public Function --------------------------------------------------------------------------------

    Public MustOverride Sub Move(ByVal dx As Double, ByVal dy As Double)

    ''' <summary>
    ''' In vp_Line and vp_Text, Drive turns about DrivePoint by Angle in degrees and Mirror goes
    ''' through Geo.Mirror; both end with SetMinMax.
    ''' </summary>
    Public MustOverride Sub Drive(ByVal DrivePoint As vp_Point, _
                                  ByVal Angle As Double)

    Public MustOverride Sub Mirror(ByVal BasisPoint As vp_Point, _
                                   ByVal Angle As Double)

    Public Overridable Sub Clear()
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

    ''' <summary>
    ''' In the shown subclasses, Reset recomputes extents and Bounds only for visible objects.
    ''' </summary>
    Public MustOverride Sub Reset()

    Public Overridable Sub Draw(ByRef objG As System.Drawing.Graphics)
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

    Public Overridable Sub DXF()
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

    Public Overridable Sub SVG()
        MsgBox(Me.GetType.ToString & ": Funktion noch nicht implementiert")
    End Sub

#End Region

#Region "Friend Function ------------------------------------------------------------------------------"
    ' Friend Function --------------------------------------------------------------------------------

#End Region    ' Friend Function --------------------------------------------------------------------------------

#Region "Private Function -----------------------------------------------------------------------------"
    ' Private Function -------------------------------------------------------------------------------

    Protected MustOverride Sub SetBounds()

    Protected MustOverride Sub SetMinMax()

#End Region    ' Private Function -------------------------------------------------------------------------------

#Region "Protected Function ---------------------------------------------------------------------------"
    ' Protected Function -----------------------------------------------------------------------------

#End Region    ' Protected Function -----------------------------------------------------------------------------

#Region "Interface Function ---------------------------------------------------------------------------"
    ' Interface Function -----------------------------------------------------------------------------

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' FreeObject is empty here, so Dispose does nothing unless a subclass overrides it.
        FreeObject()
    End Sub

#End Region    ' Interface Function ----------------------------------------------------------------------------

#Region "Overridable Function -------------------------------------------------------------------------"
    ' Overridable Function --------------------------------------------------------------------------

    Public Overridable Function IsMouseOver(ByRef e As System.Windows.Forms.MouseEventArgs) As Boolean
        ' Shapes without their own hit test are never hit.
        Return False
    End Function

    Public Overridable Function Clone() As vp_ViewBase
        Dim VP As vp_Viewport = Me.Viewport

        ' The viewport reference is taken off before serializing, so the viewport itself is not
        ' copied into the clone. It is set through the overridable property, so subclass setters
        ' run as well.
        Me.Viewport = Nothing
        Dim Stream As New MemoryStream
        Dim Formatter As New BinaryFormatter
        Try
            Formatter.Serialize(Stream, Me)
        Finally
            ' Finally puts the viewport back even if serialization throws, so a failed Clone
            ' leaves the original attached.
            Me.Viewport = VP
        End Try
        Stream.Seek(0, SeekOrigin.Begin)
        ' Deserializing gives a deep copy of all serialized fields, points included, so clone and
        ' original share no vp_Point objects. The clone is then attached to the same viewport.
        Clone = CType(Formatter.Deserialize(Stream), vp_ViewBase)
        Clone.Viewport = VP

        Stream.Close()
    End Function

#End Region    ' Overridable Function ---------------------------------------------------------------------------------

#Region "Overridable Sub ------------------------------------------------------------------------------"
    ' Overridable Sub --------------------------------------------------------------------------------
    Public Overridable Sub FreeObject()

    End Sub
#End Region    ' Overridable Sub -----------------------------------------------------------------------------

End Class
