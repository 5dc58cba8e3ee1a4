Namespace Zoom
    ''' <summary>
    ''' Plane transformation built from single steps. Each step is prepended, so the step given
    ''' last acts on the point first.
    ''' </summary>
    Public Class Transformation
        Private mMatrix As New Drawing2D.Matrix

        Public Sub Move(ByVal dx As Double, ByVal dy As Double)
            mMatrix.Translate(CSng(dx), CSng(dy))
        End Sub

        ''' <summary>
        ''' Turns counter-clockwise by Angle degrees, with Y pointing up.
        ''' </summary>
        Public Sub RotZ(ByVal Angle As Double)
            mMatrix.Rotate(CSng(Angle))
        End Sub

        ''' <summary>
        ''' Scales each axis; -1 mirrors it. A plane point has no Z, so sz does not act on it.
        ''' </summary>
        Public Sub Mirror(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double)
            mMatrix.Scale(CSng(sx), CSng(sy))
        End Sub

        Public Sub SetPoint(ByVal ptIn As PointF, ByRef ptOut As PointF)
            Dim Pts() As PointF = {ptIn}
            mMatrix.TransformPoints(Pts)
            ptOut = Pts(0)
        End Sub
    End Class
End Namespace
