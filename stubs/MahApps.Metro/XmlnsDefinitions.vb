' Stand-in for MahApps.Metro's XAML namespace: maps http://metro.mahapps.com/winfx/xaml/controls to its CLR namespaces.
Imports System.Windows.Markup

<Assembly: XmlnsPrefix("http://metro.mahapps.com/winfx/xaml/controls", "Controls")>
<Assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")>
<Assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls.Dialogs")>
