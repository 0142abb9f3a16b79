' Defines contracts for loading, saving and defaulting an instance of t at a URI, and a factory
' that picks a persistencer for each target URI.
Namespace VALSALOR.Tools.Persistencer.Contract

    Public Interface IPersistencerFactory(Of t)
        Function GetPersistencer(ForThisSaveTarget As Uri) As IPersistencer(Of t)
    End Interface

    Public Interface IPersistencer(Of t)
        Property PersistenceURI As Uri
        Sub Load(instance As t)
        Sub Save(instance As t)
        Sub Defaults(instance As t)
    End Interface

End Namespace
