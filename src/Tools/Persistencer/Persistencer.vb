Imports VALSALOR.Tools.Persistencer.Contract
Imports ralfw.Unity
Imports Unity

Namespace VALSALOR.Tools.Persistencer
Public Module PersistencerTools
	Public Function UriFromRegistryKey(RegKey As Microsoft.Win32.RegistryKey) As Uri
		' An empty sub path yields the URI of the key itself, because the trailing separator is
		' trimmed again below.
		Return UriFromRegistryKey(RegKey, "")
	End Function

	Public Function UriFromRegistryKey(RegKey As Microsoft.Win32.RegistryKey, SubKeyPath As String) As Uri
		Dim tmp As String = RegKey.Name
		tmp = tmp.TrimEnd("\"c)
		tmp = tmp & "\" & SubKeyPath
		' A SubKeyPath starting with "\" would leave a doubled separator after the join; this
		' collapses it.
		tmp = tmp.Replace("\\", "\")
		tmp = tmp.Replace("\", "/")
		tmp = tmp.Trim("/"c)
		Return New Uri("reg://" & tmp)
	End Function
End Module

Public MustInherit Class Persistencer(Of t)
	Implements IPersistencer(Of t)

    ''' <summary>
    ''' Set only by a subclass's PersistenceURI setter, after its storage has been opened.
    ''' </summary>
    Protected _persistenceURI As Uri

    Public MustOverride Property PersistenceURI As Uri Implements IPersistencer(Of t).PersistenceURI

    ''' <summary>
    ''' Load treats a Nothing result as "nothing stored" and falls back to the attribute's
    ''' DefaultValue.
    ''' </summary>
    Public MustOverride Function LoadValue(valueName As String) As Byte()

    Public MustOverride Sub SaveValue(valueName As String, value As Byte())

    Public Overridable Sub Load(instance As t) Implements IPersistencer(Of t).Load
        LoadSaveDefaultValues(LoadSaveDefaultActions.Load, instance)
    End Sub

    Public Overridable Sub Save(instance As t) Implements IPersistencer(Of t).Save
        LoadSaveDefaultValues(LoadSaveDefaultActions.Save, instance)
    End Sub

    Public Overridable Sub Defaults(instance As t) Implements IPersistencer(Of t).Defaults
        LoadSaveDefaultValues(LoadSaveDefaultActions.Defaults, instance)
    End Sub

    Private Enum LoadSaveDefaultActions
        Load
        Save
        Defaults
    End Enum

    ''' <summary>
    ''' Only the first PersistenceAttribute declared directly on a property counts; properties
    ''' without one are skipped for all three actions.
    ''' </summary>
    Private Sub LoadSaveDefaultValues(action As LoadSaveDefaultActions, instance As t)
        Dim myAttrib As PersistenceAttribute = Nothing
        For Each myPropInfo As System.Reflection.PropertyInfo In instance.[GetType]().GetProperties()
            Try
                'Zuerst versuchen wir die PersistenceAttribute für die Property zu bekommen.
                Dim myAttribs As Object() = myPropInfo.GetCustomAttributes(GetType(PersistenceAttribute), False)
                If myAttribs.Length > 0 Then
                    myAttrib = DirectCast(myAttribs(0), PersistenceAttribute)

                    'Wenn der Attribut-ValueName leer ist, wird der PropertyName als ValueName benutzt
                    Dim myValueName As String
                    ' An empty ValueName falls back to the property name as the stored value name.
                    If myAttrib.ValueName = "" Then
                        myValueName = myPropInfo.Name
                    Else
                        myValueName = myAttrib.ValueName
                    End If
                    Select Case action
                        Case LoadSaveDefaultActions.Load
                            Dim oVal As Object = JF_Tools.ObjectFromBytes(Of Object)(LoadValue(myValueName))
                            ' A missing stored value falls back to the default, which may itself
                            ' be Nothing.
                            If oVal Is Nothing Then
                                oVal = myAttrib.DefaultValue
                            End If
                            ' A failed assignment, such as a type mismatch or a read-only
                            ' property, is ignored so the remaining properties still load.
                            Try
                                myPropInfo.SetValue(instance, oVal, Nothing)
                            Catch e As Exception
                            End Try

                        Case LoadSaveDefaultActions.Save
                            Dim oVal As Object = myPropInfo.GetValue(instance, Nothing)
                            SaveValue(myValueName, JF_Tools.ObjectToBytes(Of Object)(oVal))

                        Case LoadSaveDefaultActions.Defaults
                            ' Defaults leaves properties that declare no DefaultValue unchanged.
                            If Not myAttrib.DefaultValue Is Nothing Then
                                myPropInfo.SetValue(instance, myAttrib.DefaultValue, Nothing)
                            End If

                    End Select
                End If

            Catch e As Exception
                ' Every other exception is swallowed per property; only these two exact types, not
                ' subclasses, abort the whole loop.
                If e.[GetType]() Is GetType(VALSALOR.Tools.Persistencer.Contract.InvalidPersistenceUriException) Or e.[GetType]() Is GetType(VALSALOR.Tools.Persistencer.Contract.PersistenceWriteErrorException) Then
                    Throw e
                End If
            End Try
        Next
    End Sub

End Class

Public Class PersistencerFactory(Of t)
    Implements IPersistencerFactory(Of t)

    Public Function GetPersistencer(ForThisSaveTarget As Uri) As Contract.IPersistencer(Of t) Implements Contract.IPersistencerFactory(Of t).GetPersistencer
        Try
            Dim persistencer As IPersistencer(Of t) = DirectCast(ContainerProvider.Get(), IUnityContainer).Resolve(Of IPersistencer(Of t))(ForThisSaveTarget.Scheme)
            persistencer.PersistenceURI = ForThisSaveTarget
            Return persistencer

        Catch unityex As Unity.ResolutionFailedException
            Throw New NoSuiteablePersistencerForUriSchemeFoundException("Für den Typ [" & GetType(t).Name & "] wurde keine IPersistencer-Klasse in Unity gefunden", unityex)

        Catch ex As Exception
            Throw New NoSuiteablePersistencerForUriSchemeFoundException("Unbekannter Fehler, see inner exception", ex)

        End Try
    End Function

End Class

Public Class RegistryPersistencer(Of t)
	Inherits Persistencer(Of t)
    Private regKey As Microsoft.Win32.RegistryKey

    Public Sub ThrowNoUriException()
        Throw New InvalidPersistenceUriException("Für den RegistryPersistencer muss eine URI mit dem Schema reg:// übergeben werden!")
    End Sub

    Public Overrides Property PersistenceURI As Uri

        Get
            Return _persistenceURI
        End Get

        Set(value As Uri)
            Try
                ' Any scheme beginning with "reg" is accepted, in any letter case.
                If value.Scheme.ToLower.StartsWith("reg") Then
                    ' The host selects the hive; short and long names are both matched
                    ' case-insensitively through ToUpper.
                    Dim rootKey As String = value.Host.ToUpper

                    Dim regRoot As Microsoft.Win32.RegistryKey

                    If rootKey = "HKCU" OrElse rootKey = "HKEY_CURRENT_USER" Then
                        regRoot = My.Computer.Registry.CurrentUser
                    ElseIf rootKey = "HKLM" OrElse rootKey = "HKEY_LOCAL_MACHINE" Then
                        regRoot = My.Computer.Registry.LocalMachine
                    ElseIf rootKey = "HKCR" OrElse rootKey = "HKEY_CLASSES_ROOT" Then
                        regRoot = My.Computer.Registry.ClassesRoot
                    Else
                        Throw New InvalidPersistenceUriException("Für den RegistryPersistencer muss eine URI mit dem Host als RegistryRootKey übergeben werden, z.B. reg://HKEY_LOCAL_MACHINE/xxx, [" & value.ToString & "] ist nicht gültig")

                    End If

                    'this MUST NOT begin with the '/' character
                    Dim subKeyName As String = value.LocalPath.Replace("/", "\").Substring(1)

                    ' LocalPath "/Software/App" becomes "Software\App" once slashes are swapped
                    ' and the leading separator dropped; a URI without a path yields "" and is
                    ' rejected here.
                    If subKeyName.Length = 0 Then
                        Throw New InvalidPersistenceUriException("Für den RegistryPersistencer muss eine URI mit dem Pfad in dem Registry-Key übergeben werden, z.B. reg://ROOT_KEY/Pfad/SubPfad, [" & value.ToString & "] ist nicht gültig")
                    End If

                    Try
                        ' CreateSubKey opens the key writable, creating it and any missing parents
                        ' if needed.
                        regKey = regRoot.CreateSubKey(subKeyName)
                        If regKey Is Nothing Then
                            Throw New InvalidPersistenceUriException("Für den RegistryPersistencer muss eine URI mit dem Pfad in dem Registry-Key übergeben werden, z.B. reg://ROOT_KEY/Pfad/SubPfad, [" & value.ToString & "] ist nicht gültig")
                        End If

                    Catch ex As Exception
                        Throw New InvalidPersistenceUriException("Für den RegistryPersistencer muss eine URI mit dem Pfad in dem Registry-Key übergeben werden, z.B. reg://ROOT_KEY/Pfad/SubPfad, [" & value.ToString & "] ist nicht gültig", ex)

                    End Try

                    ' The URI is stored only after the key opened, so a failed set never records
                    ' the new URI.
                    _persistenceURI = value

                Else
                    Throw New InvalidPersistenceUriException("Für den RegistryPersistencer muss eine URI mit dem Schema reg:// übergeben werden, [" & value.ToString & "] ist nicht gültig")
                End If

            Catch ex As Exception
                ' Every failure in the setter, including the InvalidPersistenceUriException thrown
                ' above, is wrapped once more with the original as inner exception.
                Throw New InvalidPersistenceUriException("Ungültige URI [" & value.ToString & "]", ex)
            End Try


        End Set
    End Property


    Public Overrides Function LoadValue(valueName As String) As Byte()
        Dim Bytes() As Byte = Nothing

        ' Without a successful PersistenceURI set there is no key, and the resulting
        ' InvalidPersistenceUriException is rethrown by LoadSaveDefaultValues.
        If Not regKey Is Nothing Then
            Try
                ' An absent value gives Nothing, so Load uses the default; a non-binary value
                ' fails the cast, which Load then ignores for that property.
                Bytes = DirectCast(regKey.GetValue(valueName), Byte())
            Catch e As Exception
                Throw e
            End Try
        Else
            ThrowNoUriException()
        End If

        Return Bytes
    End Function

    Public Overrides Sub SaveValue(valueName As String, value As Byte())
        If Not regKey Is Nothing Then
            Try
                ' Saving Nothing removes the value instead; passing False means an already absent
                ' value is not an error.
                If Not value Is Nothing Then
                    regKey.SetValue(valueName, value, Microsoft.Win32.RegistryValueKind.Binary)
                Else
                    regKey.DeleteValue(valueName, False)
                End If
            Catch e As Exception
                ' This exception type is one of the two that LoadSaveDefaultValues rethrows, so a
                ' write failure stops Save.
                Throw New VALSALOR.Tools.Persistencer.Contract.PersistenceWriteErrorException("Schreiben des Wertes für [" & valueName & "] in den RegistryKey [" & regKey.Name & "] fehlgeschlagen, see inner exception", e)
            End Try
        Else
            ThrowNoUriException()
        End If
    End Sub

End Class
End Namespace
