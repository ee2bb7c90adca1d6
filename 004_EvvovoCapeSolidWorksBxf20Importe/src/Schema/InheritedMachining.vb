Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinings
Imports SolidWorks.Interop.sldworks

Namespace Schema
''' <summary>
''' A machining that the catalogue article already carries: it is named in the file, and applying
''' it adds nothing to the part.
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class InheritedMachining
    Inherits Machining

    Public Overrides Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform)
        ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Debug, String.Format(Globalization.CultureInfo.CurrentCulture,
            "Machining '{0}' is part of the article already.", DisplayName))
    End Sub
End Class
End Namespace
