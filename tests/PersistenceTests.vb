Imports Unity
Imports VALSALOR.Tools.Persistencer
Imports VALSALOR.Tools.Persistencer.Contract

Public Class PersistenceTests

    Public Class Settings
        <Persistence(ValueName:="PortNumber", DefaultValue:=8080)>
        Public Property Port As Integer
        <Persistence(DefaultValue:="none")>
        Public Property Host As String
        Public Property NotPersisted As String
    End Class

    Private Shared Function NewKeyUri() As Uri
        ' A fresh GUID per call keeps each test on its own registry key.
        Return New Uri("reg://HKCU/Software/ValsalorTests/" & Guid.NewGuid().ToString("N"))
    End Function

    <Fact>
    Public Sub J18_RegistryPersistencerSavesLoadsAndDefaults()
        Dim p As New RegistryPersistencer(Of Settings) With {.PersistenceURI = NewKeyUri()}
        Dim s As New Settings With {.NotPersisted = "x"}
        ' The key does not exist yet, so Load sets each marked property to its DefaultValue.
        p.Load(s)
        Assert.Equal(8080, s.Port)
        Assert.Equal("none", s.Host)

        s.Port = 1234
        s.Host = "db1"
        p.Save(s)
        ' The URI's path, without its leading slash and with slashes turned into backslashes, is
        ' the subkey under the current user. Port is stored there as PortNumber.
        Dim key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(p.PersistenceURI.LocalPath.Substring(1).Replace("/", "\"))
        Assert.NotNull(key.GetValue("PortNumber"))
        s.Port = 1
        s.Host = "other"
        p.Load(s)
        Assert.Equal(1234, s.Port)
        Assert.Equal("db1", s.Host)

        ' Defaults resets only the properties marked with Persistence, so NotPersisted keeps x.
        p.Defaults(s)
        Assert.Equal(8080, s.Port)
        Assert.Equal("none", s.Host)
        Assert.Equal("x", s.NotPersisted)

        s.Host = Nothing
        ' Saving Nothing removes the Host value stored before.
        p.Save(s)
        Assert.Null(key.GetValue("Host"))
    End Sub

    ''' <summary>
    ''' The three URIs have a wrong scheme, an unknown hive and an empty key path.
    ''' </summary>
    <Theory>
    <InlineData("http://HKCU/Software/X")>
    <InlineData("reg://HKXX/Software/X")>
    <InlineData("reg://HKCU/")>
    Public Sub J18_BadUriIsRejected(uri As String)
        Dim p As New RegistryPersistencer(Of Settings)
        Assert.Throws(Of InvalidPersistenceUriException)(Sub() p.PersistenceURI = New Uri(uri))
        ' A persistencer whose URI was never set also rejects Load with the same exception.
        Assert.Throws(Of InvalidPersistenceUriException)(Sub() p.Load(New Settings))
    End Sub

    <Fact>
    Public Sub J19_FactoryHandsTheRegisteredPersistencerItsUri()
        ' The open generic types are registered under the name reg, the URI scheme the factory
        ' looks up. The factory also hands the persistencer its URI.
        ralfw.Unity.ContainerProvider.Get().RegisterType(GetType(IPersistencer(Of )), GetType(RegistryPersistencer(Of )), "reg")
        Dim uri = NewKeyUri()
        Dim factory As New PersistencerFactory(Of Settings)
        Dim p = factory.GetPersistencer(uri)
        Assert.IsType(Of RegistryPersistencer(Of Settings))(p)
        Assert.Equal(uri, p.PersistenceURI)
        p.Save(New Settings With {.Port = 42})
        Dim s As New Settings
        ' A second persistencer for the same URI reads what the first saved.
        factory.GetPersistencer(uri).Load(s)
        Assert.Equal(42, s.Port)

        ' A scheme with no registration raises this exception.
        Assert.Throws(Of NoSuiteablePersistencerForUriSchemeFoundException)(Function() factory.GetPersistencer(New Uri("nobody://x/y")))
    End Sub

    <Fact>
    Public Sub J19_DefaultsOnlyPersistencerAndUriFromRegistryKey()
        Dim p As New DefaultsOnlyPersistencer(Of Settings)
        Dim s As New Settings With {.Port = 5, .Host = "h"}
        ' Save stores nothing, and Load sets the defaults.
        p.Save(s)
        p.Load(s)
        Assert.Equal(8080, s.Port)
        Assert.Equal("none", s.Host)

        Dim key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\X")
        ' The hive is spelled out in the URI and compared without regard to case. A subkey
        ' argument with a leading backslash is appended as a further path segment.
        Assert.Equal("reg://hkey_current_user/Software/X", PersistencerTools.UriFromRegistryKey(key).ToString(), ignoreCase:=True)
        Assert.Equal("reg://hkey_current_user/Software/X/Sub", PersistencerTools.UriFromRegistryKey(key, "\Sub").ToString(), ignoreCase:=True)
    End Sub

End Class
