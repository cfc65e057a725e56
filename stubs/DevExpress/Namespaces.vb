' Stand-in for DevExpress (not served by any registry): placeholder types so that the namespaces the parts
' import (and nothing of which they use) exist; the C# part needs each namespace it names with `using`.

Namespace DevExpress.Accessibility.Internal
    ''' <summary>
    ''' NamespacePlaceholder has no counterpart in DevExpress, and none of the types the real
    ''' namespace holds are declared here.
    ''' </summary>
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.CodeParser
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Data.ExpressionEditor
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Data.Helpers
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.DataAccess.Excel
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.DataAccess.Native.Excel
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.DataAccess.Native.Sql
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.DataAccess.OData
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.DataAccess.Wizard.Services
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Drawing.Extensions
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Office.Utils
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Pdf.ContentGeneration.Drawing
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Utils.DirectXPaint.Svg
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Utils.Extensions
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Utils.Filtering.Internal
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.Utils.Serializing
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraBars.Rendering
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraBars.Ribbon.ViewInfo
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraBars.Utils
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraDataLayout
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Filtering
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraEditors.ViewInfo
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.BandedGrid
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Localization
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Menu
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Layout
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraLayout
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraPrinting.BarCode
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraReports.Extensions
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraReports.Native
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraReports.RichEdit
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraReports.UI.PivotGrid
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraReports.UserDesigner.ReportLoadSaveService
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraRichEdit.Commands
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace

Namespace DevExpress.XtraRichEdit.Fields
    Public NotInheritable Class NamespacePlaceholder
    End Class
End Namespace
