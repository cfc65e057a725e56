' Stand-in for DevExpress (not served by any registry): DevExpress.Data.Mask (the mask kind named in MaskSettings).
Namespace DevExpress.Data.Mask

    ''' <summary>Names the numeric mask kind in MaskSettings ("MaskManagerType").</summary>
    Public Class NumericMaskManager
    End Class

End Namespace
