global using System.Runtime.Versioning;
global using Autodesk.Revit.Attributes;
global using Autodesk.Revit.DB;
global using Autodesk.Revit.UI;
