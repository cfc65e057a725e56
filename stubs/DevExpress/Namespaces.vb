' Stand-in for DevExpress (not served by any registry): placeholder types so that the namespaces the parts import exist.
Namespace DevExpress.Utils.Serializing
    Friend Class NamespacePlaceholder
    End Class
End Namespace
