''' <summary>
''' Declares an empty attribute, visible only inside its own assembly, that carries no data.
''' </summary>
Friend Class ContractDeclarativeAssemblyAttribute
    Inherits Attribute
End Class
