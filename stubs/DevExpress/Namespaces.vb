' Stand-in for DevExpress (not served by any registry): placeholder types so that the namespaces the parts
' import (and nothing of which they use) exist; the C# part needs each namespace it names with `using`.

Namespace DevExpress.Accessibility.Internal
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.CodeParser
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Data.ExpressionEditor
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Data.Helpers
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.DataAccess.Excel
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.DataAccess.Native.Excel
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.DataAccess.Native.Sql
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.DataAccess.OData
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.DataAccess.Wizard.Services
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Drawing.Extensions
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Office.Utils
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Pdf.ContentGeneration.Drawing
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.DirectXPaint.Svg
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Extensions
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Filtering.Internal
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Utils.Serializing
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars.Rendering
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars.Ribbon.ViewInfo
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars.Utils
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraDataLayout
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Filtering
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.ViewInfo
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.BandedGrid
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Localization
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Menu
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Layout
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraLayout
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraPrinting.BarCode
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraReports.Extensions
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraReports.Native
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraReports.RichEdit
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraReports.UI.PivotGrid
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraReports.UserDesigner.ReportLoadSaveService
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraRichEdit.Commands
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraRichEdit.Fields
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public NotInheritable Class NamespacePlaceholder
        Private Sub New()
        End Sub
    End Class
End Namespace
