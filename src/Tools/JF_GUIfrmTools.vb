' Saves and restores per-user WinForms layout and control values in the registry, and holds
' application-wide settings such as titles, version text and command-line arguments. Each
' ControlOrg/VarOrg method builds a value name from the control's name plus a fixed suffix, then
' reads from or writes to MyApplSoftwareRegKey depending on the LoadOrSave_Action passed in, so
' the same call serves both loading and closing a form. The key path comes from MyApplBase_PP,
' MyAppl_TitleLong and MyAppl_WorkInstanceNameFull, so these must be set before the first load or
' save. Some setters also publish values into the shared Unity container.
Option Compare Text

Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports VALSALOR.Tools	'Eigene ToolsKlasse für wiederkehrende Tasks innerhalb der Applikation (AnwendungsSOlution)
Imports NLog


Namespace VALSALOR.Tools
Partial Public Class JF_GUIfrmTools

    Public Enum ButtonClickedEvent_enum
        No_Button_Clicked = 0
        Ok_Button_Clicked = 1
        Cancle_Clicked = -999
    End Enum


    ''' <summary>
    ''' Walks the control tree breadth-first with a queue, so direct children come before
    ''' grandchildren. The root is yielded first only when includeRootControl is True, and a Nothing
    ''' root yields nothing at all. Being an iterator, it reads no controls until the caller
    ''' enumerates.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Iterator Function GetChildControls(rootControl As Control, Optional ByVal includeRootControl As Boolean = False) As IEnumerable(Of Control)
        If includeRootControl AndAlso (rootControl Is Nothing = False) Then
            Yield rootControl
        End If
        If (rootControl Is Nothing) = True Then
            Return
        End If
        Dim controlsQueue As New Queue(Of Control)(rootControl.Controls.Cast(Of Control))
        While controlsQueue.Count > 0
            Dim actualControl As Control = controlsQueue.Dequeue
            If actualControl Is Nothing = False Then
                Yield actualControl
                ' Children are enqueued only after their parent has been yielded, so they follow
                ' every control of the parent's level.
                For Each childCtrl As Control In actualControl.Controls
                    controlsQueue.Enqueue(childCtrl)
                Next
            End If
        End While
    End Function

    ''' <summary>
    ''' Restores or saves only the size, passing the same name extension to ControlOrg_Height and
    ''' ControlOrg_Width.
    ''' </summary>
    Public Sub ControlOrg_WidthHeight(ByVal LoadOrSave_p As LoadOrSave_Action, ByVal Control_p As Control, Optional ByVal Control_NameExtend_p As String = "")

        ControlOrg_Height(LoadOrSave_p, Control_p, Control_NameExtend_p)
        ControlOrg_Width(LoadOrSave_p, Control_p, Control_NameExtend_p)
    End Sub
    ''' <summary>
    ''' The size methods append the extension after the control name, while the position methods put
    ''' it in front, so the four values for one control follow two naming patterns.
    ''' </summary>
    Public Sub ControlOrg_WidthHeight_XYPos(ByVal LoadOrSave_p As LoadOrSave_Action, ByVal Control_p As Control, Optional ByVal Control_NameExtend_p As String = "")

        ControlOrg_Height(LoadOrSave_p, Control_p, Control_NameExtend_p)
        ControlOrg_Width(LoadOrSave_p, Control_p, Control_NameExtend_p)
        ControlOrg_PosLeft(LoadOrSave_p, Control_p, Control_NameExtend_p)
        ControlOrg_PosTop(LoadOrSave_p, Control_p, Control_NameExtend_p)
    End Sub

    ''' <summary>
    ''' The value name is '&lt;extend&gt;__&lt;name&gt;_Control_PosLeft', so extend 'Main' and
    ''' control 'grid1' give 'Main__grid1_Control_PosLeft'.
    ''' </summary>
    Public Sub ControlOrg_PosLeft(ByVal LoadOrSave_Action_p As LoadOrSave_Action, ByVal Control_p As Control, Optional ByVal Control_NameExtend_p As String = "")

        Dim VarName_lp As String
        VarName_lp = Control_p.Name.ToString
        If Control_NameExtend_p <> "" Then
            VarName_lp = Control_NameExtend_p + "__" + VarName_lp
        End If
        VarName_lp = VarName_lp + "_Control_PosLeft"

        Select Case LoadOrSave_Action_p

            Case LoadOrSave_Action.UserDefaultLoad
                Dim TempVar As Integer
                ' A missing value reads as Nothing, which CInt turns into 0, so on a first run the
                ' control goes to the left edge.
                TempVar = CInt(Me.MyApplSoftwareRegKey.GetValue(VarName_lp))
                ' Resets a position that would leave less than 100 pixels visible across the
                ' summed width of all screens. With a total width of 1920, a stored 1850 gives
                ' 1950 >= 1920, so it falls back to 0.
                If TempVar + 100 >= Me.ScreenInfoXMax Then
                    TempVar = 0
                End If
                ' Math.Max also turns a negative stored position into 0.
                Control_p.Left = Math.Max(TempVar, 0)
            Case LoadOrSave_Action.UserDefaultSave
                Me.MyApplSoftwareRegKey.SetValue(VarName_lp, Control_p.Left)
        End Select

    End Sub

    ''' <summary>
    ''' The value name is '&lt;extend&gt;__&lt;name&gt;_Control_PosTop', built in the same way as
    ''' for the left position.
    ''' </summary>
    Public Sub ControlOrg_PosTop(ByVal LoadOrSave_Action_p As LoadOrSave_Action, ByVal Control_p As Control, Optional ByVal Control_NameExtend_p As String = "")

        Dim VarName_lp As String
        VarName_lp = Control_p.Name.ToString
        If Control_NameExtend_p <> "" Then
            VarName_lp = Control_NameExtend_p + "__" + VarName_lp
        End If
        VarName_lp = VarName_lp + "_Control_PosTop"

        Select Case LoadOrSave_Action_p

            Case LoadOrSave_Action.UserDefaultLoad
                Dim TempVar As Integer
                TempVar = CInt(Me.MyApplSoftwareRegKey.GetValue(VarName_lp))
                ' The limit here is the height of the shortest screen, not a sum. With working
                ' heights 1040 and 860, a stored top of 800 gives 900 >= 860 and is reset to 0.
                If TempVar + 100 >= Me.ScreenInfoYminHeightOfallScreens Then
                    TempVar = 0
                End If
                Control_p.Top = Math.Max(TempVar, 0)
            Case LoadOrSave_Action.UserDefaultSave
                ' Unlike the left position, the top is also clamped to 0 before it is saved.
                Me.MyApplSoftwareRegKey.SetValue(VarName_lp, Math.Max(Control_p.Top, 0))
        End Select

    End Sub

    ''' <summary>
    ''' Adds up the working-area widths of all attached screens, treating them as placed side by
    ''' side, so two 1920-pixel screens give 3840.
    ''' </summary>
    Private Function ScreenInfoXMax() As Integer


        ' Set the ScreenArraySizeX
        ' Summe der Breiten aller angeschlossenen Bildschirme
        Dim ScreenArraySizeX As Integer = 0
        For screeni = 0 To System.Windows.Forms.Screen.AllScreens.GetUpperBound(0)
            ScreenArraySizeX += System.Windows.Forms.Screen.AllScreens(screeni).WorkingArea.Size.Width
        Next

        Return ScreenArraySizeX
    End Function

    ''' <summary>
    ''' Starts from the first screen's working height and keeps the minimum over all screens.
    ''' </summary>
    Private Function ScreenInfoYminHeightOfallScreens() As Integer

        Dim ScreenArraySizeY As Integer = 0
        ' Set the ScreenArraySizeY
        ' Minimale Höhe aller angeschlossenen Bildschirme
        ScreenArraySizeY = System.Windows.Forms.Screen.AllScreens(0).WorkingArea.Size.Height
        For screeni = 0 To System.Windows.Forms.Screen.AllScreens.GetUpperBound(0)
            ScreenArraySizeY = Math.Min(ScreenArraySizeY, System.Windows.Forms.Screen.AllScreens(screeni).WorkingArea.Size.Height)
        Next

        Return ScreenArraySizeY
    End Function

    ''' <summary>
    ''' Sets the values that MyApplSoftwareRegKey uses for its path; the long title and the work
    ''' instance name become path segments.
    ''' </summary>
    Public Sub New(MyAppl_TitleLong_p As String, MyAppl_TitleShort_p As String, MyAppl_WorkInstanceNameFull_p As String)
        MyAppl_TitleLong = MyAppl_TitleLong_p
        MyAppl_TitleShort = MyAppl_TitleShort_p
        MyAppl_WorkInstanceNameFull = MyAppl_WorkInstanceNameFull_p
    End Sub

    ''' <summary>
    ''' Records and restores a value in the registry.
    ''' </summary>
    ''' <param name="doLoadOrSave">Indicates whether the value should be "saved" (recorded in the registry) or "loaded" (restored from the registry).</param>
    ''' <param name="VarName">The name of the (registry-)variable to be used to archive the variable to be recorded or restore the variable to.</param>
    ''' <param name="ValueToSaveInRegestry">The value to be recorded during the save operation. In case of the load operation, this value is irrelevant.</param>
    ''' <param name="ValueDefault">The value to be used as the default value during the load operation (if nothing is recorded in the registry for 'VarName').</param>
    ''' <returns>Returns the loaded value, or the default value if none was loaded.</returns>
    ''' <remarks>Recording is done under MyApplSoftwareRegKey\VarName.</remarks>
    Public Function VarOrg_SaveRestore_Value(ByVal doLoadOrSave As LoadOrSave_Action, VarName As String, ValueToSaveInRegestry As String, ValueDefault As String) As String


        Dim VarName_lp As String
        VarName_lp = VarName
        Dim ValueToLoad_toReturn As String = ""
        ' Bei Load wird ValueToSaveInRegestry ignoriert!

        Try
            ' On load, a missing registry value makes GetValue return Nothing, and ToString on it
            ' throws. The empty Catch swallows that, leaving the result empty so the default is
            ' used.
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad  '  _LoadUserDefault Then
                    ValueToLoad_toReturn = Me.MyApplSoftwareRegKey.GetValue(VarName_lp).ToString
                Case LoadOrSave_Action.UserDefaultSave  '  _SaveUserDefault Then
                    Me.MyApplSoftwareRegKey.SetValue(VarName_lp, ValueToSaveInRegestry)
            End Select
        Catch ex As Exception
        End Try

        ' An empty stored string is treated like a missing one. On save the result is still empty
        ' at this point, so the method returns ValueDefault.
        If ValueToLoad_toReturn = "" Then
            ValueToLoad_toReturn = ValueDefault
        End If

        Return ValueToLoad_toReturn

    End Function

    ''' <summary>
    ''' Records and restores the property of a control.
    ''' </summary>
    ''' <param name="doLoadOrSave">Indicates whether the property of the control should be "saved" (recorded in the registry) or "loaded" (restored from the registry).</param>
    ''' <param name="Control_in">The control to be related to the save or load operation.</param>
    ''' <remarks>Recording is done for the Text property of the control under MyApplSoftwareRegKey\[Control_in.Name]_Control_Text.</remarks>
    Public Sub ControlOrg_SaveRestore_WinControl(ByVal doLoadOrSave As LoadOrSave_Action, Control_in As Control)

        Dim VarName_lp As String
        ' The value name is '<name>_Control_Text'. On load, a missing entry throws inside the Try,
        ' and the control's Text stays unchanged.
        VarName_lp = Control_in.Name.ToString + "_Control_Text"

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad   '_LoadUserDefault
                    Control_in.Text = Me.MyApplSoftwareRegKey.GetValue(VarName_lp).ToString
                Case LoadOrSave_Action.UserDefaultSave '    _SaveUserDefault
                    Me.MyApplSoftwareRegKey.SetValue(VarName_lp, Control_in.Text)
            End Select
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same scheme as ControlOrg_SaveRestore_WinControl. ToolStripComboBox is a ToolStripItem
    ''' rather than a Control, so it needs its own overload.
    ''' </summary>
    Public Sub ControlOrg_SaveRestore_WinControl_ToolStripComboBox(ByVal doLoadOrSave As LoadOrSave_Action, Control_in As ToolStripComboBox)

        Dim VarName_lp As String
        VarName_lp = Control_in.Name.ToString + "_Control_Text"

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad   '_LoadUserDefault
                    Control_in.Text = Me.MyApplSoftwareRegKey.GetValue(VarName_lp).ToString
                Case LoadOrSave_Action.UserDefaultSave '    _SaveUserDefault
                    Me.MyApplSoftwareRegKey.SetValue(VarName_lp, Control_in.Text)
            End Select
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ControlOrg_SaveRestore_DateTimePicker(ByVal doLoadOrSave As LoadOrSave_Action, DateTimePicker_In As DateTimePicker)

        Dim VarName1_lp As String
        Dim VarName2_lp As String
        ' Each picker uses two entries: the date under '_Control_Value' and the checkbox state
        ' under '_Control_CheckedValue'.
        VarName1_lp = DateTimePicker_In.Name.ToString + "_Control_Value"
        VarName2_lp = DateTimePicker_In.Name.ToString + "_Control_CheckedValue"

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad '    _LoadUserDefault
                    ' The stored date is restored first; a missing or unreadable entry keeps the
                    ' current value.
                    DateTimePicker_In.Value = JF_Tools.CTypeTryDefault(Of Date)(Me.MyApplSoftwareRegKey.GetValue(VarName1_lp), DateTimePicker_In.Value)
                    ' Under Option Compare Text the comparison with 'True' ignores case. Any other
                    ' value, including a missing entry, unchecks the picker.
                    If Me.MyApplSoftwareRegKey.GetValue(VarName2_lp) Is Nothing = False _
                        AndAlso Me.MyApplSoftwareRegKey.GetValue(VarName2_lp).ToString = "True" Then
                        DateTimePicker_In.Checked = True
                    Else
                        DateTimePicker_In.Checked = False
                    End If
                Case LoadOrSave_Action.UserDefaultSave '    _SaveUserDefault
                    Me.MyApplSoftwareRegKey.SetValue(VarName1_lp, DateTimePicker_In.Value)
                    Me.MyApplSoftwareRegKey.SetValue(VarName2_lp, DateTimePicker_In.Checked.ToString)
            End Select
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ControlOrg_SaveRestore_ToolStripMenuItem(ByVal doLoadOrSave As LoadOrSave_Action, Control_in As ToolStripMenuItem)

        Dim VarName_lp As String
        ' The Checked state is kept under '<name>_Control_Text'. On load, False is passed as the
        ' fallback for the conversion.
        VarName_lp = Control_in.Name.ToString + "_Control_Text"

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad '    _LoadUserDefault
                    Control_in.Checked = JF_Tools.CTypeTryDefault(Of Boolean)(Me.MyApplSoftwareRegKey.GetValue(VarName_lp), False)
                Case LoadOrSave_Action.UserDefaultSave '    _SaveUserDefault
                    Me.MyApplSoftwareRegKey.SetValue(VarName_lp, Control_in.Checked)
            End Select
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' The value name is '&lt;name&gt;_&lt;extend&gt;_Control_Height', or
    ''' '&lt;name&gt;_Control_Height' when there is no extension.
    ''' </summary>
    Public Sub ControlOrg_Height(ByVal LoadOrSave_Action_p As LoadOrSave_Action, ByVal Control_p As Control, Optional ByVal Control_NameExtend_p As String = "")

        Dim VarName_lp As String
        VarName_lp = Control_p.Name.ToString
        If Control_NameExtend_p <> "" Then
            VarName_lp = VarName_lp + "_" + Control_NameExtend_p
        End If
        VarName_lp = VarName_lp + "_Control_Height"

        Select Case LoadOrSave_Action_p

            Case LoadOrSave_Action.UserDefaultLoad
                Dim TempVar As Integer
                TempVar = CInt(Me.MyApplSoftwareRegKey.GetValue(VarName_lp))
                ' Only positive values are applied, so a missing entry, which CInt reads as 0,
                ' leaves the control's current height in place.
                If TempVar > 0 Then Control_p.Height = TempVar
            Case LoadOrSave_Action.UserDefaultSave
                Me.MyApplSoftwareRegKey.SetValue(VarName_lp, Control_p.Height)
        End Select

    End Sub

    Public Sub ControlOrg_Width(ByVal LoadOrSave_Action_p As LoadOrSave_Action, ByVal Control_p As Control, Optional ByVal Control_NameExtend_p As String = "")

        Dim VarName_lp As String
        VarName_lp = Control_p.Name.ToString
        If Control_NameExtend_p <> "" Then
            ' As for the height, the extend goes after the name: "grid1_Main_Control_Width".
            VarName_lp = VarName_lp + "_" + Control_NameExtend_p
        End If
        VarName_lp = VarName_lp + "_Control_Width"

        Select Case LoadOrSave_Action_p

            Case LoadOrSave_Action.UserDefaultLoad
                Dim TempVar As Integer
                TempVar = CInt(Me.MyApplSoftwareRegKey.GetValue(VarName_lp))
                ' As for the height, a stored value of 0 or less leaves the width unchanged.
                If TempVar > 0 Then Control_p.Width = TempVar
            Case LoadOrSave_Action.UserDefaultSave
                Me.MyApplSoftwareRegKey.SetValue(VarName_lp, Control_p.Width)
        End Select

    End Sub


    ''' <summary>
    ''' Top-level folder under Software, used while MyApplBase_PP has no value of its own.
    ''' </summary>
    Public Property MySolutionBase_PP As String = "JobManagerV2"

    Private MyApplBase_PP_lp As String
    Public Property MyApplBase_PP As String
        Get
            ' An unset field is Nothing, which VB treats as equal to String.Empty, so it also
            ' falls back.
            If MyApplBase_PP_lp <> String.Empty Then
                Return MyApplBase_PP_lp
            Else
                Return MySolutionBase_PP
            End If
        End Get
        Set(value As String)
            MyApplBase_PP_lp = value
            ' Publishes the assigned value into the Unity container under the name 'MyApplBase_TP'
            ' so it can be resolved elsewhere.
            ralfw.Unity.ContainerProvider.Get.RegisterInstance(Of String)("MyApplBase_TP", Me.MyApplBase_PP_lp)
        End Set
    End Property
    ''' <summary>
    ''' Computed once when the instance is created, from the computer name and a compact timestamp;
    ''' it is used until a non-empty MyAppl_ProcessID is assigned.
    ''' </summary>
    Private MyAppl_ProcessID_default As String = My.Computer.Name & "_" & JF_ToolsFile.DateTimeCompact(Now(), JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHMS)
    Private MyAppl_ProcessID_lp As String
    Public Property MyAppl_ProcessID As String
        Get
            If MyAppl_ProcessID_lp <> String.Empty Then
                Return MyAppl_ProcessID_lp
            Else
                Return MyAppl_ProcessID_default
            End If
        End Get
        Set(value As String)
            MyAppl_ProcessID_lp = value
        End Set
    End Property

    ''' <summary>
    ''' Formats the assembly version. For example, 2.5.1203.7 gives 'V2.05 (Build:12.03.7)', and
    ''' build 53 is padded to '0053', giving '00.53'.
    ''' </summary>
    Public ReadOnly Property MyAppl_Ver As String
        Get
            Return "V" _
                & My.Application.Info.Version.Major.ToString & "." _
                & My.Application.Info.Version.Minor.ToString("00") _
                & " (Build:" _
                & My.Application.Info.Version.Build.ToString.PadLeft(4, "0"c).Substring(0, 2) & "." _
                & My.Application.Info.Version.Build.ToString.PadLeft(4, "0"c).Substring(2, 2) & "." _
                & My.Application.Info.Version.Revision.ToString & ")"
        End Get
    End Property

    Public Property MyAppl_TitleLong As String = ""

    Public Property MyAppl_TitleShort As String = ""

    Private MyAppl_Title_lp As String
    Public Property MyAppl_Title As String
        Get
            ' Falls back to the long title while no explicit title is set.
            If MyAppl_Title_lp <> "" Then
                Return MyAppl_Title_lp
            Else
                Return MyAppl_TitleLong
            End If
        End Get
        Set(value As String)
            MyAppl_Title_lp = value
        End Set
    End Property

    Private MyAppl_WorkInstanceNameFull_lp As String
    Public Property MyAppl_WorkInstanceNameFull As String
        Get
            If MyAppl_WorkInstanceNameFull_lp <> "" Then
                Return MyAppl_WorkInstanceNameFull_lp
            Else
                ' Used when the work instance name is empty or unset; it then becomes the last
                ' segment of the registry path.
                Return "Development_WorkInst_DesignTime"
            End If
        End Get
        Set(value As String)
            MyAppl_WorkInstanceNameFull_lp = value
        End Set
    End Property

    Private MyApplSoftwareRegKey_lp As Microsoft.Win32.RegistryKey
    Public Property MyApplSoftwareRegKey As Microsoft.Win32.RegistryKey
        Get
            ' Until a key is assigned, each read calls CreateSubKey, which opens the key or
            ' creates it. The result is not stored, so changing the path properties changes which
            ' key later reads and writes use.
            If MyApplSoftwareRegKey_lp IsNot Nothing Then
                Return MyApplSoftwareRegKey_lp
            Else
                ' Get or Create the registry key "Software\$(MyApplBase_PP)\$(MyAppl_TitleLong)\$(MyAppl_WorkInstanceNameFull)"
                Return My.Computer.Registry.CurrentUser.CreateSubKey("Software\" & MyApplBase_PP & "\" & MyAppl_TitleLong & "\" & MyAppl_WorkInstanceNameFull)
            End If

        End Get
        Set(ByVal _value_in As Microsoft.Win32.RegistryKey)
            MyApplSoftwareRegKey_lp = _value_in
        End Set
    End Property

    Private MyAppl_MsgBox_lp As JF_Msgbox
    Public Property MyAppl_MsgBox As JF_Msgbox
        Get
            If MyAppl_MsgBox_lp IsNot Nothing Then
                Return MyAppl_MsgBox_lp
            End If

            ' Without an assigned message box, each read returns a new design-time instance;
            ' nothing is kept.
            Return New JF_Msgbox("DesignTime")
        End Get
        Set(ByVal _value_in As JF_Msgbox)
            MyAppl_MsgBox_lp = _value_in
        End Set
    End Property

    Private MyAppl_CommandLineArgs_lp As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

    Public Property MyAppl_CommandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Get
            If MyAppl_CommandLineArgs_lp IsNot Nothing Then
                Return MyAppl_CommandLineArgs_lp
            Else
                ' Returns an empty read-only list when no arguments were assigned, so callers can
                ' iterate without a null check.
                Return New System.Collections.ObjectModel.ReadOnlyCollection(Of String)(New List(Of String))
            End If

        End Get
        Set(ByVal _value_in As System.Collections.ObjectModel.ReadOnlyCollection(Of String))
            MyAppl_CommandLineArgs_lp = _value_in

            ' Registers the assigned collection in the Unity container under
            ' 'MyAppl_CommandLineArgs'.
            ralfw.Unity.ContainerProvider.Get.RegisterInstance(Of System.Collections.ObjectModel.ReadOnlyCollection(Of String))("MyAppl_CommandLineArgs", Me.MyAppl_CommandLineArgs_lp)
        End Set

    End Property


    Private Function GetUnityContainer() As Unity.IUnityContainer
        Return ralfw.Unity.ContainerProvider.Get()
    End Function

    ''' <summary>
    ''' All overloads end in GetFromUnity(EntryName, DefaultValue). A Nothing EntryName resolves the
    ''' unnamed registration for type t.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Function GetFromUnity(Of t)() As t
        Return GetFromUnity(Of t)(Nothing, Nothing)
    End Function
    <DebuggerStepThrough()>
    Private Function GetFromUnity(Of t)(DefaultValue As t) As t
        Return GetFromUnity(Of t)(Nothing, DefaultValue)
    End Function
    <DebuggerStepThrough()>
    Private Function GetFromUnity(Of t)(EntryName As String) As t
        Return GetFromUnity(Of t)(EntryName, Nothing)
    End Function
    <DebuggerStepThrough()>
    Private Function GetFromUnity(Of t)(EntryName As String, DefaultValue As t) As t

        Try
            If EntryName IsNot Nothing Then
                Return ralfw.Unity.ContainerProvider.Get.Resolve(Of t)(EntryName)
            Else
                Return ralfw.Unity.ContainerProvider.Get.Resolve(Of t)()
            End If

        Catch ex As Exception
            ' When resolving fails and the default is Nothing, the failure is rethrown with the
            ' entry name and type name, and the original becomes the inner exception. Otherwise
            ' the default is returned.
            If DefaultValue Is Nothing Then
                Throw New Exception("Der Unity-Eintrag [" & EntryName & "] des Typs [" & GetType(t).Name & "] konnte nicht gefunden werden, wird aber benötigt!!", ex)
            Else
                Return DefaultValue
            End If
        End Try

    End Function

    <DebuggerStepThrough()>
    Private Sub RegisterInUnity(Of t)(Instance As t)
        RegisterInUnity(Of t)(Nothing, Instance)
    End Sub
    ''' <summary>
    ''' Registers under the type alone when no name is given. Any container failure is rethrown with
    ''' the type and name in the message.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub RegisterInUnity(Of t)(EntryName As String, Instance As t)
        Try
            If EntryName IsNot Nothing Then
                ralfw.Unity.ContainerProvider.Get.RegisterInstance(Of t)(EntryName, Instance)
            Else
                ralfw.Unity.ContainerProvider.Get.RegisterInstance(Of t)(Instance)
            End If

        Catch ex As Exception
            Throw New Exception("Eine Objektinstanz des Typs [" & GetType(t).Name & "] konnt nicht unter dem Namen [" & EntryName & "] in Unity registriert werden!", ex)
        End Try
    End Sub

End Class
End Namespace
