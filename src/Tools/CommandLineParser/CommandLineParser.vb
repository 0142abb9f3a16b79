Namespace VALSALOR.Tools.CommandLineParser

    ''' <summary>
    ''' Command line paramter as a property can be marked 
    ''' as a mandatory command line switch with this attribute.
    ''' </summary>
    ''' <remarks>
    ''' Honestly didn't know what to call this.  Don't like it.
    ''' </remarks>
    <AttributeUsage(AttributeTargets.Property)> _
    Public Class CommandLineSwitchAttribute
        Inherits System.Attribute

        ''' <summary>
        ''' Values are stored as given, so passing Nothing replaces the "" default and Name or
        ''' Description can return Nothing.
        ''' </summary>
        Sub New(ByVal name As String, ByVal description As String)
            m_name = name
            m_description = description
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_description
            End Get
        End Property

        Private m_name As String = ""
        Private m_description As String = ""
    End Class


    ''' <summary>
    ''' Allows an alias for a command line switch
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)> _
    Public Class CommandLineAliasAttribute
        Inherits System.Attribute

        Sub New(ByVal [alias] As String)
            m_Alias = [alias]
        End Sub

        Public ReadOnly Property [Alias]() As String
            Get
                Return m_Alias
            End Get
        End Property

        ''' <summary>
        ''' The "" default is always overwritten by the only constructor; being Protected, derived
        ''' attributes can change it.
        ''' </summary>
        Protected m_Alias As String = ""
    End Class

End Namespace
