' Stand-in for MindFusion.Diagramming.Wpf: maps the vendor's XAML namespace URI to the stand-in namespaces.
Imports System.Windows.Markup
<Assembly: XmlnsDefinition("http://mindfusion.eu/diagramming/wpf", "MindFusion.Diagramming.Wpf")>
<Assembly: XmlnsDefinition("http://mindfusion.eu/diagramming/wpf", "MindFusion.Diagramming.Wpf.Layout")>
