// Stands in for DevExpress: namespaces the project imports without using any of their types.
namespace DevExpress.Data.Parsing { static class NamespaceMarker { } }
namespace DevExpress.XtraGrid.Selection { static class NamespaceMarker { } }
namespace DevExpress.Utils.Behaviors { static class NamespaceMarker { } }
namespace DevExpress.XtraGrid.Skins { static class NamespaceMarker { } }
