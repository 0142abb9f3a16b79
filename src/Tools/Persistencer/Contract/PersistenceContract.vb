Namespace VALSALOR.Tools.Persistencer.Contract

    ''' Markiert eine Property, die ein Persistencer lädt und speichert
    <AttributeUsage(AttributeTargets.Property)>
    Public Class PersistenceAttribute
        Inherits Attribute

        ''' <summary>
        ''' This is the name the value is stored under. PersistenceTests stores Port as PortNumber,
        ''' and stores Host, which has no ValueName, under its property name.
        ''' </summary>
        Public Property ValueName As String
        ''' <summary>
        ''' This is the value Load uses when nothing is stored, and the value Defaults restores.
        ''' </summary>
        Public Property DefaultValue As Object
    End Class

    ''' <summary>
    ''' Raised for a URI with a wrong scheme, an unknown hive or an empty key path, and by Load when
    ''' no valid URI was set.
    ''' </summary>
    Public Class InvalidPersistenceUriException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class PersistenceWriteErrorException
        Inherits Exception
        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>
    ''' The factory raises this when no persistencer is registered for the URI's scheme.
    ''' </summary>
    Public Class NoSuiteablePersistencerForUriSchemeFoundException
        Inherits Exception
        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
