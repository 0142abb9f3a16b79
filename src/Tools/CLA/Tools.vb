' Maps command-line arguments onto the properties of any object by reflection, driven by
' ParamAttribute on properties and HelpIntroductionAttribute on the object's class. ApplCLAs_Parse
' first calls ParamProperties_Get with SetDefault True, which resets each marked property to its
' attribute default. It then walks the arguments: a Boolean property is set by its switch alone,
' and any other property takes the following token, converted by
' ConvertParamStringToPropertyTypeValue. Finally it replaces #name# placeholders in String
' properties with the tokens given after matching switches. HelpAutoDocu_Get builds help text from
' the same attributes, and Option Compare Text makes the string `=` comparisons here
' case-insensitive.
Option Compare Text
Imports System.Text
Imports System.Reflection
Imports VALSALOR.Tools

Namespace VALSALOR.Tools.CLA
''' <summary>
''' Holds shared helpers only, so callers use it without creating an instance.
''' </summary>
Public Class Tools
    ''' <summary>
    ''' Supports only Integer, Long, Double and String properties; any other property type returns
    ''' Nothing, so ApplCLAs_Parse leaves such a property at its default.
    ''' </summary>
    Public Shared Function ConvertParamStringToPropertyTypeValue(ParamStr_p As String, pInfo As PropertyInfo) As Object
        'Returns Nothing if Conversion is not possible.
        Dim ret As Object = Nothing
        ' Types are matched by full name, e.g. "System.Int32", so a Nullable(Of Integer) property
        ' ("System.Nullable`1[System.Int32]") matches no branch.
        Dim pType As String = pInfo.PropertyType.ToString
        If pType = GetType(Integer).ToString Then
            Dim pv As Integer
            ' ret is filled only when CTypeTry reports success, so a failed conversion keeps ret
            ' as Nothing.
            If JF_Tools.CTypeTry(Of Integer)(ParamStr_p, pv) Then ret = pv
        ElseIf pType = GetType(Long).ToString Then
            Dim pv As Long
            If JF_Tools.CTypeTry(Of Long)(ParamStr_p, pv) Then ret = pv
        ElseIf pType = GetType(Double).ToString Then
            Dim pv As Double
            If JF_Tools.CTypeTry(Of Double)(ParamStr_p, pv) Then ret = pv
        ElseIf pType = GetType(String).ToString Then
            ' String values pass through unchanged, including an empty token.
            ret = ParamStr_p
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Gets the help text.
    ''' </summary>
    ''' <value>The help auto docu.</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property HelpAutoDocu_Get(ByVal CLA_Class_p As Object) As String
        Get
            'HelpText Aufbauen
            Dim HelpString As New StringBuilder
            'HelpHaeder mit Infotext
            For Each HelpIntroduction In HelpIntroductions_Get(CLA_Class_p)
                ' One block per HelpIntroductionAttribute, since the attribute allows several on
                ' one class.
                HelpString.AppendLine(HelpIntroduction.Header)
                ' VB string literals have no escape sequences, so the two characters backslash-n
                ' in attribute text are turned into real line breaks here.
                HelpString.AppendLine(HelpIntroduction.Body.Replace("\n", vbCrLf))
                HelpString.AppendLine()
            Next
            'Helpanzeigen liste der Parameter
            For Each CLAIA In ParamProperties_Get(CLA_Class_p, False).Values
                ' Passes False to ParamProperties_Get, so building help never resets the object's
                ' property values.
                HelpString.AppendLine(" " & StrDup(45, "-"))
                HelpString.AppendLine(" Parameter..: -" & CLAIA.PropertyInfo.Name)
                ' Continuation lines are indented by 14 spaces, the width of " Description: ", so
                ' wrapped text lines up under the first line.
                HelpString.AppendLine(" Description: " & CLAIA.CLIParam.UsageDescription.Replace("\n", vbCrLf).Replace(vbCrLf, vbCrLf & StrDup(14, " ")))
                HelpString.AppendLine(" Example....: -" & CLAIA.PropertyInfo.Name & " " & CLAIA.CLIParam.Usage)
            Next
            Return HelpString.ToString
        End Get
    End Property

    ''' <summary>
    ''' Gibt die übergebenen CommandLineArgs als lesbaren Text zurück.
    ''' </summary>
    ''' <param name="CLAs_p">CommandLineArgs</param>
    ''' <value>Returns readablestring of a CLA Collection</value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TransmittedCLAs_Get(CLAs_p As Collections.ObjectModel.ReadOnlyCollection(Of String)) As String
        Get
            ' Tokens are paired: odd-positioned ones are appended bare and even-positioned ones
            ' are prefixed with a space and end the line. For example, "-a 1 -b 2" gives "-a 1"
            ' and "-b 2" on two lines; a switch without a value shifts all later pairs.
            With New StringBuilder("CommandLineArgs transmitted:")
                .AppendLine()
                Dim iCount As Integer
                For Each sCurrent As String In CLAs_p
                    iCount += 1
                    If iCount Mod 2 = 0 Then
                        .AppendLine(" " & sCurrent)
                    Else
                        .Append(sCurrent)
                    End If
                Next
                Return .ToString
            End With
        End Get
    End Property

    ''' <summary>
    ''' Liest die Helpeinleitungen aus dem CLA Object aus.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function HelpIntroductions_Get(ByVal Class_p As Object) As IEnumerable(Of HelpIntroductionAttribute)
        'List
        Dim ret As New List(Of HelpIntroductionAttribute)
        ' Inherit is False, so only attributes declared on the object's own type are read, not
        ' those on its base classes.
        For Each Param As Object In Class_p.GetType.GetCustomAttributes(GetType(HelpIntroductionAttribute), False)
            ret.Add(CType(Param, HelpIntroductionAttribute))
        Next
        'Return
        Return ret
    End Function

    ''' <summary>
    ''' Gets the CLA parameters from given CLA-Object-Class
    ''' </summary>
    ''' <param name="Class_p">The CLA class.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParamProperties_Get(ByVal Class_p As Object, SetDefault As Boolean) As Dictionary(Of String, ParamProperty_Info)
        ' Keys are upper-cased property names, which lets ApplCLAs_Parse match switches without
        ' regard to case. Each property can carry only one ParamAttribute, because a second one
        ' would make Add throw on the duplicate key.
        Dim ret As New Dictionary(Of String, ParamProperty_Info)
        'Retrieve Param-propertys
        For Each pI As PropertyInfo In Class_p.GetType.GetProperties
            For Each Param As Object In pI.GetCustomAttributes(GetType(ParamAttribute), False)
                With CType(Param, ParamAttribute)
                    ret.Add(pI.Name.ToUpper, New ParamProperty_Info(CType(Param, ParamAttribute), pI))
                    If SetDefault = True Then
                        ' DefaultValue must be assignable to the property's type, or SetValue
                        ' throws.
                        pI.SetValue(Class_p, .DefaultValue, Nothing)
                    End If
                End With
            Next
        Next
        'Return
        Return ret
    End Function

    ''' <summary>
    ''' Mappt die Parameter vom Applicationsstart.
    ''' </summary>
    ''' <param name="CLAs_p">CLAs</param>
    ''' <param name="CLA_Obj_p">Parameterclass (musz inheriret sein from CLA_Base_cls)</param>
    ''' <returns>True wenn Parameter erkannt</returns>
    ''' <remarks></remarks>
    Public Shared Function ApplCLAs_Parse(ByVal CLAs_p As Collections.ObjectModel.ReadOnlyCollection(Of String), ByRef CLA_Obj_p As Object) As Boolean
        'Get Param-Objects of CLA_Obj_P
        Dim CLAProperty_Infos As Dictionary(Of String, ParamProperty_Info) = ParamProperties_Get(CLA_Obj_p, True)
        'Parsen der einzelnen Parameter inklusive DefFehler auswerten
        Dim ParamValue_UpperI As New Dictionary(Of String, ParamValue_struc)
        ' Becomes True once any switch names a marked property; arguments that only name unknown
        ' switches return False.
        Dim KnownCLA_Entered As Boolean
        'ParseTrough_CLAs
        For i As Integer = 0 To CLAs_p.Count - 1
            ' Any token starting with "-" counts as a switch, so a negative number such as "-5" is
            ' read as a switch named "5" and not as a value.
            If CLAs_p(i).StartsWith("-") Then
                ' For example, "-cC01" becomes the key "CC01".
                Dim CLA_Name As String = CLAs_p(i).Substring(1).ToUpper 'ex; splitede paramerter; default col0 ,-cC01 "value"-> cC01, Value
                If CLAProperty_Infos.ContainsKey( _
                    CLA_Name) Then 'PrüfenObn
                    'Param by propertyname
                    KnownCLA_Entered = True
                    With CLAProperty_Infos.Item(CLA_Name)
                        'Behandeln von Property vom Type Boolean
                        If .PropertyInfo.PropertyType Is GetType(Boolean) Then
                            ' Boolean switches take no value; a following non-switch token is
                            ' skipped by the loop but is still stored below for placeholders.
                            .PropertyInfo.SetValue(CLA_Obj_p, True, Nothing)
                            'ÜbrigenParamsabfühlenUndzuodnen.
                        ElseIf i + 1 < CLAs_p.Count AndAlso _
                               CLAs_p(i + 1).StartsWith("-") = False Then
                            ' If the conversion fails, the property keeps the default set by
                            ' ParamProperties_Get.
                            Dim ConvertObj As Object = ConvertParamStringToPropertyTypeValue( _
                                CLAs_p(i + 1), .PropertyInfo)
                            If ConvertObj IsNot Nothing Then
                                .PropertyInfo.SetValue(CLA_Obj_p, ConvertObj, Nothing)
                                'Property Value
                            End If
                        End If
                    End With
                End If
                ' Runs for unknown switches too, so placeholders can refer to switch names that
                ' are not properties. The first occurrence of a name that has a value wins.
                If ParamValue_UpperI.ContainsKey(CLA_Name) = False Then
                    'Save Parameter-/fields with value
                    Dim CLA_Value As New ParamValue_struc
                    CLA_Value.Value = ""
                    ' Same test as i + 1 < Count: a value is recorded only when a non-switch token
                    ' follows, so a bare switch stores nothing.
                    If i + 2 <= CLAs_p.Count AndAlso _
                               CLAs_p(i + 1).StartsWith("-") = False Then
                        CLA_Value.Value = CLAs_p(i + 1)
                        'Save Parameter-/fields with value
                        ParamValue_UpperI.Add(CLA_Name, CLA_Value)
                    End If
                End If
            End If
        Next

        'RekursiverumAttributvariablen aufzulösen 
        For Each CLA_Property As ParamProperty_Info In CLAProperty_Infos.Values
            ' Only String properties get placeholder substitution, and the value read is the one
            ' after parsing, so both defaults and given values can hold placeholders.
            If CLA_Property.PropertyInfo.PropertyType Is GetType(String) Then
                Dim PropValue As String = CLA_Property.PropertyInfo.GetValue(CLA_Obj_p, Nothing).ToString
                ' Names are collected once from the current value, so placeholders that appear
                ' inside substituted text are not expanded again. For example, "C:\#Env#\x" with
                ' "-env Prod" becomes "C:\Prod\x".
                For Each GitterVarName As String In GetAllUsedGitterVarNames(PropValue)
                    If ParamValue_UpperI.ContainsKey(GitterVarName.ToUpper) Then
                        ' The lookup ignores case through ToUpper, but Replace matches the
                        ' placeholder exactly as it is written in the text.
                        PropValue = PropValue.Replace("#" & GitterVarName & "#", ParamValue_UpperI.Item(GitterVarName.ToUpper).Value)
                        CLA_Property.PropertyInfo.SetValue(CLA_Obj_p, PropValue, Nothing)
                    End If
                Next
            End If
        Next
        'Rückgabe True zurückgeben wenn Parameter erfasset
        Return KnownCLA_Entered
    End Function

    ''' <summary>
    ''' Paramteter für die AufbereitungVorrübergehned
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure ParamValue_struc
        ''' <summary>
        ''' Holds the raw token that followed a switch.
        ''' </summary>
        Public Value As Object
        Public Sub New(ByVal Value_p As Object)
            Value = Value_p
        End Sub
    End Structure

    ''' <summary>
    ''' Parameterinformationen nach Gitterparamter Property
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure ParamProperty_Info
        ''' <summary>
        ''' Attribute supplying default, usage example and description for this property.
        ''' </summary>
        Public CLIParam As ParamAttribute
        ''' <summary>
        ''' Reflection handle used for reading, setting and naming the property.
        ''' </summary>
        Public PropertyInfo As PropertyInfo
        Public Sub New(ByVal CLIParam As ParamAttribute, ByVal PropertyInfo As PropertyInfo)
            Me.CLIParam = CLIParam
            Me.PropertyInfo = PropertyInfo
        End Sub
    End Structure


    ''' <summary>
    ''' Class of Helpattribute base.
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)> _
    Public Class HelpIntroductionAttribute
        Inherits Attribute
        Private _Header As String
        Private _Body As String
        ''' <summary>
        ''' Read by HelpAutoDocu_Get, which prints the header and then the body.
        ''' </summary>
        Public Sub New(header As String, body As String)
            Me.Header = header
            Me.Body = body
        End Sub
        ''' <summary>
        ''' The Header
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Header() As String
            Get
                Return _Header
            End Get
            Set(ByVal value As String)
                _Header = value
            End Set
        End Property
        ''' <summary>
        ''' Body of Help
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Body() As String
            Get
                Return _Body
            End Get
            Set(ByVal value As String)
                _Body = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Class of Parameterattribute base
    ''' </summary>
    ''' <remarks></remarks>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True)> _
    Public Class ParamAttribute
        Inherits Attribute
        ''' <summary>
        ''' Written into the property by ParamProperties_Get when SetDefault is True.
        ''' </summary>
        Private _DefaultValue As Object
        ''' <summary>
        ''' Printed after "-Name " as the help example.
        ''' </summary>
        Private _Usage As String
        ''' <summary>
        ''' Printed as the help description, where the two characters backslash-n mark line breaks.
        ''' </summary>
        Private _UsageDescription As String
        Public Sub New(ByVal DefaultValue_p As Object, ByVal Usage_p As String, ByVal UsageDescription_p As String)
            Me.DefaultValue = DefaultValue_p
            Me.Usage = Usage_p
            Me.UsageDescription = UsageDescription_p
        End Sub
        Public Property DefaultValue() As Object
            Get
                Return _DefaultValue
            End Get
            Set(ByVal value As Object)
                _DefaultValue = value
            End Set
        End Property
        Public Property Usage() As String
            Get
                Return _Usage
            End Get
            Set(ByVal value As String)
                _Usage = value
            End Set
        End Property
        Public Property UsageDescription() As String
            Get
                Return _UsageDescription
            End Get
            Set(ByVal value As String)
                _UsageDescription = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Gets all usedGitterVariables.
    ''' eg variables from AppGitterVariables or for programCall
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function GetAllUsedGitterVarNames(ByVal text As String) As IEnumerable(Of String)
        ' Scans the text again and again, each time continuing from the remainder after the last
        ' closing marker. For example, "a#X#b#Y#c" yields X and then Y, and ends when the
        ' remainder "c" has no marker. Closing markers are consumed, so "#X#Y#" yields only X.
        Dim ret As New List(Of String)
        Dim GitterVarName As String = ""
        Do
            text = GetNextUsedGitterVarName(text, GitterVarName)
            ' GitterVarName is not cleared between calls, so it may still hold the previous name;
            ' the Contains check keeps such a repeat out.
            If String.IsNullOrEmpty(GitterVarName) = False AndAlso _
               ret.Contains(GitterVarName) = False Then
                ret.Add(GitterVarName)
            End If
        Loop Until String.IsNullOrEmpty(text)
        Return ret
    End Function

    ''' <summary>
    ''' Gets the next used Gitter variabe name.
    ''' eg Variable from AppGitterVariables or for programCall
    ''' </summary>    
    ''' <returns>retruns remain of text</returns>
    ''' <remarks></remarks>
    Friend Shared Function GetNextUsedGitterVarName(ByVal text As String, ByRef foundGitterVarName As String) As String
        'nothing = stopp
        'irgendwas = Resttext
        If String.IsNullOrEmpty(text) Then Return Nothing
        'erstes anzeichen
        Dim startIndex1 As Integer = text.IndexOf("#"c)
        ' Returning Nothing ends the caller's loop.
        If startIndex1 = -1 Then Return Nothing
        'ist nicht am ende
        If startIndex1 = text.Length - 1 Then Return Nothing
        'zweites anzeichen
        Dim startIndex2 As Integer = text.IndexOf("#"c, startIndex1 + 2)
        ' IndexOf returns -1 when there is no closing marker, which is less than startIndex1.
        If startIndex2 < startIndex1 Then Return Nothing
        'Gitternamen (Position, Länge) filtern
        Dim GitterNameStartIndex As Integer = startIndex1 + 1
        Dim GitterNameEndIndex As Integer = startIndex2 - 1
        'Indexes prüfen
        If GitterNameEndIndex < GitterNameStartIndex Then Return Nothing
        Dim GitterNameLength As Integer = GitterNameEndIndex - GitterNameStartIndex + 1

        ' For "#AB#": the markers are at 0 and 3, so the name starts at 1 with length 2, giving
        ' "AB".
        foundGitterVarName = text.Substring(GitterNameStartIndex, GitterNameLength)
        'ist nicht am ende
        If text.Length <= startIndex2 + 1 Then Return Nothing
        Return text.Substring(startIndex2 + 1)
    End Function
End Class

''' <summary>
''' Derived parameter classes inherit hasAnyValideArguments, which has no ParamAttribute and is
''' therefore ignored by ParamProperties_Get and never set by ApplCLAs_Parse.
''' </summary>
Public Class CLA_Base_cls
    'PropertyHasValideArguments
    ''' <summary>
    ''' True = ValideArguments
    ''' </summary>
    ''' <remarks></remarks>
    Public Property hasAnyValideArguments As Boolean
End Class
End Namespace
