' Declares a memberless marker attribute usable once on any target.
Namespace PPSData.Attributes
<AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=True)> _
Public NotInheritable Class DoNotImport : Inherits Attribute
End Class
End Namespace
