''' <summary>
''' Converts lengths between units whose vp_Viewport.eLongMeasure values index the 3×3 factor table
''' m_CLM, after rounding the value to three decimals. A target of e_Scale uses Free_Scale instead
''' of the table. The two public unit fields fix source and target for the one-argument methods, and
''' Obj is a shared instance.
''' </summary>
Public Class MeasureConvert

    Public BasisMeasure_L As vp_Viewport.eLongMeasure
    Public Measure_L As vp_Viewport.eLongMeasure
    Public Free_Scale As Double = 1
    ''' <summary>
    ''' m_CLM(from, to) holds the factor: 10 between entries 0 and 1, 100 between 1 and 2. For
    ''' example, 2.5 in unit 2 becomes 2500 in unit 0.
    ''' </summary>
    Private m_CLM(2, 2) As Double

    Public Shared Obj As New MeasureConvert

    Public Sub New()
        m_CLM(0, 0) = 1
        m_CLM(0, 1) = 0.1
        m_CLM(0, 2) = 0.001

        m_CLM(1, 0) = 10
        m_CLM(1, 1) = 1
        m_CLM(1, 2) = 0.01

        m_CLM(2, 0) = 1000
        m_CLM(2, 1) = 100
        m_CLM(2, 2) = 1
    End Sub

    Public Function ConvL_M_T_BM(ByVal Wert As Double) As Double
        If BasisMeasure_L <> Measure_L Then
            ConvL_M_T_BM = (Math.Round(Wert * 1000) / 1000) * m_CLM(Measure_L, BasisMeasure_L)
        Else
            ConvL_M_T_BM = (Math.Round(Wert * 1000) / 1000)
        End If
    End Function

    Public Function ConvL_BM_T_M(ByVal Wert As Double) As Double
        If BasisMeasure_L <> Measure_L Then
            ConvL_BM_T_M = (Math.Round(Wert * 1000) / 1000) * m_CLM(BasisMeasure_L, Measure_L)
        Else
            ConvL_BM_T_M = (Math.Round(Wert * 1000) / 1000)
        End If
    End Function

    Public Function ConvL(ByVal Wert As Double, ByVal FromMeasure_L As vp_Viewport.eLongMeasure, _
                          ByVal ToMeasure_L As vp_Viewport.eLongMeasure) As Double

        If ToMeasure_L <> vp_Viewport.eLongMeasure.e_Scale Then
            If FromMeasure_L <> ToMeasure_L Then
                ConvL = (Math.Round(Wert * 1000) / 1000) * m_CLM(FromMeasure_L, ToMeasure_L)
            Else
                ConvL = (Math.Round(Wert * 1000) / 1000)
            End If
        Else
            ConvL = (Math.Round(Wert * 1000) / 1000) * Free_Scale
        End If
    End Function
End Class
