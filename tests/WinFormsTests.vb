Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports VALSALOR.PdfHelpProvider
Imports VALSALOR.Tools.OrderedPropertyGrid

Public Class WinFormsTests

    Private Class RecordingPresenter
        Implements IPdfHelpPresenter
        Public Shown As New List(Of String)
        Public Sub ShowPdf(pdfFile As FileInfo, searchString As String) Implements IPdfHelpPresenter.ShowPdf
            Shown.Add(pdfFile.FullName & "|" & searchString)
        End Sub
    End Class

    ''' Raises HelpRequested on a control, as WinForms does on F1.
    Private Class HelpTextBox
        Inherits TextBox
        ''' <summary>
        ''' Hands the args back so the caller can read Handled after the provider's F1 handler has
        ''' run. Inside the body, PressF1 names the return value, so the same instance is both
        ''' raised and returned.
        ''' </summary>
        Public Function PressF1() As HelpEventArgs
            PressF1 = New HelpEventArgs(Point.Empty)
            OnHelpRequested(PressF1)
        End Function
    End Class

    ''' Closes the next message box through its first button and returns its title and texts.
    Private Shared Function AnswerNextMessageBox(show As Func(Of MsgBoxResult), ByRef result As MsgBoxResult) As String
        ' Set only by the timer tick; it stays Nothing if no message box showed up while show was
        ' running.
        Dim seen As String = Nothing
        ' A WinForms timer ticks through the message loop, which a modal message box keeps
        ' pumping, so the tick can run while show() is still blocked.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       ' The box's form is matched by its runtime type name,
                                       ' compared as a plain string.
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           ' Stopped before closing the box so a later tick cannot
                                           ' act on the same form again.
                                           timer.Stop()
                                           ' Reads every non-public instance string field of the
                                           ' box form. They are joined after the window title, so
                                           ' seen is "title|text|..." and callers can match the
                                           ' title as the leading part.
                                           Dim texts = f.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                                               Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) CStr(fi.GetValue(f)))
                                           seen = f.Text & "|" & String.Join("|", texts)
                                           ' Clicking the first button closes the modal box. For
                                           ' an OK-only box that is OK, which J27 checks through
                                           ' answer.
                                           f.Controls.OfType(Of Button)().First().PerformClick()
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        ' Blocks until the box is closed; if no box opens, show returns on its own and the timer
        ' is disposed below.
        result = show()
        timer.Dispose()
        Return seen
    End Function

    <Fact>
    Public Sub J20_F1ShowsTheNearestPdfAtItsSearchString()
        ' A fresh folder per run keeps files from earlier runs out of the lookup.
        Dim root = Path.Combine(Path.GetTempPath(), "pdf_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        ' The recording presenter never opens these files, so a stub body is enough.
        File.WriteAllText(Path.Combine(root, "Setup.pdf"), "%PDF")
        File.WriteAllText(Path.Combine(root, "Manual.pdf"), "%PDF")

        ' inGroup sits in a GroupBox that gets its own document, while onForm sits directly on the
        ' form and falls back to the provider's defaults.
        Dim form As New Form
        Dim group As New GroupBox
        Dim inGroup As New HelpTextBox
        Dim onForm As New HelpTextBox
        group.Controls.Add(inGroup)
        form.Controls.Add(group)
        form.Controls.Add(onForm)
        Dim presenter As New RecordingPresenter
        ' Provider-level values are used when neither the control nor its parents set one.
        Dim provider As New PdfHelpProvider With {.PdfDocument = "Manual", .SearchString = "Intro"}
        provider.BeginInit()
        provider.SetPdfDocument(group, "Setup")
        provider.SetSearchString(inGroup, "Port")
        ' A Nothing search string on onForm: the second expected entry shows the provider's
        ' "Intro" is used instead.
        provider.SetSearchString(onForm, Nothing)
        ' The expected paths show document names getting ".pdf" and being combined with root, e.g.
        ' "Setup" -> root\Setup.pdf.
        provider.Initialize(root, presenter)
        provider.EndInit()

        ' inGroup takes "Setup" from its parent group over the provider's "Manual" and its own
        ' "Port" over "Intro". Handled shows the provider consumed the F1.
        Assert.True(inGroup.PressF1().Handled)
        onForm.PressF1()
        ' One entry per key press, in press order.
        Assert.Equal({Path.Combine(root, "Setup.pdf") & "|Port", Path.Combine(root, "Manual.pdf") & "|Intro"}, presenter.Shown)

        ' A name already ending in ".PDF" is expected to be used as is (root\Missing.PDF, not
        ' Missing.PDF.pdf). The file does not exist, so a message box is expected instead of a
        ' presenter call.
        provider.SetPdfDocument(onForm, "Missing.PDF")
        Dim answer As MsgBoxResult
        ' F1 is pressed inside show so the timer can answer the modal box it raises; the returned
        ' Ok only fills the result.
        Dim seen = AnswerNextMessageBox(Function()
                                            onForm.PressF1()
                                            Return MsgBoxResult.Ok
                                        End Function, answer)
        Assert.Contains("Hilfedatei [" & Path.Combine(root, "Missing.PDF") & "] nicht gefunden.", seen)
        ' Still two: the missing file added no presenter entry.
        Assert.Equal(2, presenter.Shown.Count)

        ' No document on the control, its parents or the provider: the missing ".pdf" is reported.
        Dim bare As New PdfHelpProvider
        Dim lone As New HelpTextBox
        bare.SetSearchString(lone, "Port")
        bare.Initialize(root, presenter)
        bare.EndInit()
        seen = AnswerNextMessageBox(Function()
                                        lone.PressF1()
                                        Return MsgBoxResult.Ok
                                    End Function, answer)
        ' With no name anywhere, only the extension remains, giving root\.pdf.
        Assert.Contains("Hilfedatei [" & Path.Combine(root, ".pdf") & "] nicht gefunden.", seen)

        ' Adding to a Container sites the provider. Component.Dispose then removes it from that
        ' container and raises Disposed, which the two asserts check.
        Dim components As New Container
        components.Add(provider)
        Dim disposedRaised = False
        AddHandler provider.Disposed, Sub(s, e) disposedRaised = True
        form.Dispose()
        provider.Dispose()
        Assert.True(disposedRaised)
        Assert.Equal(0, components.Components.Count)
    End Sub

    <Fact>
    Public Sub J21_AdobeReaderPresenterStartsTheReaderWithTheSearch()
        Dim dir = Path.Combine(Path.GetTempPath(), "acro_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The copied script is registered below as the reader executable. The test reads the
        ' arguments it was started with from args.txt, one per line.
        Dim reader = Path.Combine(dir, "AcroRd32.sh")
        File.Copy(Path.Combine(AppContext.BaseDirectory, "AcroRd32.sh"), reader)
        ' chmod makes the copy executable so the process start can launch it.
        Process.Start("chmod", "+x " & reader).WaitForExit()
        Dim pdf As New FileInfo(Path.Combine(dir, "Manual.pdf"))
        File.WriteAllText(pdf.FullName, "%PDF")
        Dim argsFile = Path.Combine(dir, "args.txt")
        Const AppPaths = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe"
        Dim presenter As New AdobeReaderPdfHelpPresenter

        ' With no App Paths entry the first ShowPdf must start nothing. The False argument keeps
        ' the delete from throwing when the key is absent.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe", False)
        presenter.ShowPdf(pdf, "x")
        ' The script path becomes the key's default value; the test expects the presenter to find
        ' the reader there.
        Microsoft.Win32.Registry.SetValue(AppPaths, "", reader)
        ' A missing PDF must also start nothing. After a short wait args.txt must still be absent,
        ' which covers both this call and the unregistered one before it.
        presenter.ShowPdf(New FileInfo(Path.Combine(dir, "none.pdf")), "x")
        Threading.Thread.Sleep(500)
        Assert.False(File.Exists(argsFile))

        ' The search text contains quotes, and the expected first argument "/Asearch=Setup x"
        ' shows they are removed.
        presenter.ShowPdf(pdf, "Setup ""x""")
        ' Polls up to 10 seconds for the started process to create the file, then waits a little
        ' more so the write can finish before reading.
        Dim until = DateTime.Now.AddSeconds(10)
        While Not File.Exists(argsFile) AndAlso DateTime.Now < until
            Threading.Thread.Sleep(50)
        End While
        Threading.Thread.Sleep(200)
        Assert.Equal({"/Asearch=Setup x", pdf.FullName}, File.ReadAllLines(argsFile))
    End Sub

    ''' The designer host's part: Visual Studio supplies the DesignerActionUIService, Mono's surface does not.
    Private Class HostSurface
        Inherits DesignSurface
        Public Sub AddActionService()
            ' Invokes the first constructor found, passing the surface for every parameter; this
            ' works only while each parameter accepts the surface, which is an IServiceProvider.
            Dim ctor = GetType(DesignerActionUIService).GetConstructors(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).First()
            ' Registered in the surface's own service container so components sited on this
            ' surface can reach it through their site, as J22 does.
            ServiceContainer.AddService(GetType(DesignerActionUIService), ctor.Invoke(ctor.GetParameters().Select(Function(x) CObj(Me)).ToArray()))
        End Sub
    End Class

    <Fact>
    Public Sub J22_DesignerOffersTheSmartTagItems()
        Using surface As New HostSurface
            surface.BeginLoad(GetType(Form))
            surface.AddActionService()
            Dim host = DirectCast(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim provider = DirectCast(host.CreateComponent(GetType(PdfHelpProvider)), PdfHelpProvider)
            ' A provider created on a loaded surface is expected to take the root form as its
            ' ContainerControl.
            Assert.Same(host.RootComponent, provider.ContainerControl)

            Dim designer = DirectCast(host.GetDesigner(provider), PdfHelpProviderDesigner)
            Dim list = DirectCast(designer.ActionLists(0), PdfHelpProviderActionList)
            ' Mono's DesignerActionList.GetService answers Nothing where Visual Studio's asks the component's
            ' site, so the list gets the service that the site holds.
            GetType(PdfHelpProviderActionList).GetField("_designerActionUiService", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                SetValue(list, provider.Site.GetService(GetType(DesignerActionUIService)))
            ' Expected order: the header text first, then the four property items, then the action
            ' that opens the source document.
            Dim names = list.GetSortedActionItems().Cast(Of DesignerActionItem)().Select(Function(i) i.DisplayName)
            Assert.Equal({"PDF HelpProvider Settings", "DocumentationRootPath", "PdfDocument", "SearchString", "DocumentationSourceDocument", "Open the documentations SourceDocument"}, names)
            ' Mono's DesignerActionUIService.Refresh is not implemented; the value is set before it is called.
            Dim refresh = Record.Exception(Sub() list.PdfDocument = "Manual")
            If refresh IsNot Nothing Then Assert.IsType(Of NotImplementedException)(refresh)
            Assert.Equal("Manual", provider.PdfDocument)
        End Using
    End Sub

    <Fact>
    Public Sub J23_FormStateIsSavedAndRestoredPerUser()
        ' The expected key path shows the first and third arguments becoming subkeys under
        ' HKCU\Software\<base>.
        Dim tools As New JF_GUIfrmTools("Long", "Short", "Inst")
        Dim box As New TextBox With {.Name = "box", .Text = "hello", .Width = 120, .Height = 30, .Left = 30, .Top = 20, .Multiline = True}
        Dim picker As New DateTimePicker With {.Name = "picker", .ShowCheckBox = True, .Checked = True, .Value = #3/4/2026 5:06:07 AM#}
        Dim item As New ToolStripMenuItem With {.Name = "item", .Checked = True}
        tools.ControlOrg_SaveRestore_WinControl(LoadOrSave_Action.UserDefaultSave, box)
        tools.ControlOrg_WidthHeight_XYPos(LoadOrSave_Action.UserDefaultSave, box)
        tools.ControlOrg_SaveRestore_DateTimePicker(LoadOrSave_Action.UserDefaultSave, picker)
        tools.ControlOrg_SaveRestore_ToolStripMenuItem(LoadOrSave_Action.UserDefaultSave, item)
        ' Saves "stored" under "named"; the last argument is a default, used only when loading.
        tools.VarOrg_SaveRestore_Value(LoadOrSave_Action.UserDefaultSave, "named", "stored", "")

        ' Every saved value is overwritten so a load that restored nothing would fail the asserts.
        box.Text = "" : box.Width = 50 : box.Height = 50 : box.Left = 0 : box.Top = 0
        picker.Checked = False
        picker.Value = #1/1/2020#
        item.Checked = False
        tools.ControlOrg_SaveRestore_WinControl(LoadOrSave_Action.UserDefaultLoad, box)
        tools.ControlOrg_WidthHeight_XYPos(LoadOrSave_Action.UserDefaultLoad, box)
        tools.ControlOrg_SaveRestore_DateTimePicker(LoadOrSave_Action.UserDefaultLoad, picker)
        tools.ControlOrg_SaveRestore_ToolStripMenuItem(LoadOrSave_Action.UserDefaultLoad, item)

        Assert.Equal({"hello", "120", "30", "30", "20"}, {box.Text, CStr(box.Width), CStr(box.Height), CStr(box.Left), CStr(box.Top)})
        Assert.True(picker.Checked)
        Assert.Equal(#3/4/2026 5:06:07 AM#, picker.Value)
        Assert.True(item.Checked)
        Assert.Equal("stored", tools.VarOrg_SaveRestore_Value(LoadOrSave_Action.UserDefaultLoad, "named", "", "dflt"))
        ' A random, never-saved name returns the default "dflt".
        Assert.Equal("dflt", tools.VarOrg_SaveRestore_Value(LoadOrSave_Action.UserDefaultLoad, "never_" & Guid.NewGuid().ToString("N"), "", "dflt"))
        Assert.Equal("HKEY_CURRENT_USER\Software\JobManagerV2\Long\Inst", tools.MyApplSoftwareRegKey.Name, ignoreCase:=True)
        ' The key name follows the new base at once, so it is built from MyApplBase_PP when read.
        tools.MyApplBase_PP = "OtherBase"
        Assert.Equal("HKEY_CURRENT_USER\Software\OtherBase\Long\Inst", tools.MyApplSoftwareRegKey.Name, ignoreCase:=True)
    End Sub

    <Fact>
    Public Sub J24_ApplicationIdentityAndContainerEntries()
        Dim tools As New JF_GUIfrmTools("Long", "Short", "")
        ' The version must look like "V1.02 (Build:12.34.5)": a two-digit minor version and a
        ' build part of two, two and then any number of digits.
        Assert.Matches("^V\d+\.\d\d \(Build:\d\d\.\d\d\.\d+\)$", tools.MyAppl_Ver)
        Assert.StartsWith(My.Computer.Name & "_", tools.MyAppl_ProcessID)
        Assert.Equal("Long", tools.MyAppl_Title)
        tools.MyAppl_Title = "Own"
        Assert.Equal("Own", tools.MyAppl_Title)
        Assert.Equal("Development_WorkInst_DesignTime", tools.MyAppl_WorkInstanceNameFull)
        Assert.Empty(tools.MyAppl_CommandLineArgs)
        ' The expected title keeps its trailing space.
        Assert.Equal("DesignTime ", tools.MyAppl_MsgBox.MsgBoxTitel)

        tools.MyApplBase_PP = "BaseX"
        Dim args As New ObjectModel.ReadOnlyCollection(Of String)({"-a", "1"})
        tools.MyAppl_CommandLineArgs = args
        ' Setting the two properties is expected to register them in the shared container under
        ' these names; Assert.Same shows the collection instance itself is registered.
        Dim container = ralfw.Unity.ContainerProvider.Get()
        Assert.Equal("BaseX", Unity.UnityContainerExtensions.Resolve(Of String)(container, "MyApplBase_TP"))
        Assert.Same(args, Unity.UnityContainerExtensions.Resolve(Of ObjectModel.ReadOnlyCollection(Of String))(container, "MyAppl_CommandLineArgs"))
    End Sub

    <Fact>
    Public Sub J25_ChildControlsAreWalked()
        Dim form As New Form
        Dim outer As New Panel With {.Name = "outer"}
        Dim inner As New Panel With {.Name = "inner"}
        Dim leaf As New Label With {.Name = "leaf"}
        Dim side As New Label With {.Name = "side"}
        inner.Controls.Add(leaf)
        outer.Controls.Add(inner)
        form.Controls.Add(outer)
        form.Controls.Add(side)

        ' Breadth-first: the form's direct children come before the grandchildren, and the form
        ' itself is left out by default.
        Assert.Equal({"outer", "side", "inner", "leaf"}, JF_GUIfrmTools.GetChildControls(form).Select(Function(c) c.Name))
        ' True includes the start control and yields it first.
        Assert.Same(form, JF_GUIfrmTools.GetChildControls(form, True).First())
        ' Nothing yields an empty sequence rather than an exception.
        Assert.Empty(JF_GUIfrmTools.GetChildControls(Nothing))
        ' Sorted before comparing, so only the set of controls is checked, not the order.
        Assert.Equal({"inner", "leaf", "outer", "side"}, JF_GUIfrmTools.FindControlsByHierarchy(form).Select(Function(c) c.Name).OrderBy(Function(n) n))
        Assert.Contains(form, JF_GUIfrmTools.FindControlsByHierarchy(form, True))
    End Sub

    ''' <summary>
    ''' The converter decides the order in which GetProperties returns the properties.
    ''' </summary>
    <TypeConverter(GetType(PropertySorter))>
    Public Class Ordered
        <PropertyOrder(3)> Public Property C As Integer
        <PropertyOrder(1)> Public Property A As Integer
        <PropertyOrder(2)> Public Property B As Integer
        Public Property Unmarked As Integer
        <PropertyOrder(2)> Public Property AlsoTwo As Integer
    End Class

    <Fact>
    Public Sub J26_PropertySorterListsByOrder()
        Dim props = TypeDescriptor.GetConverter(GetType(Ordered)).GetProperties(New Ordered)
        ' Unmarked comes first, before order 1. The two order-2 properties give AlsoTwo before B,
        ' which is name order, not declaration order.
        Assert.Equal({"Unmarked", "A", "AlsoTwo", "B", "C"}, props.Cast(Of PropertyDescriptor)().Select(Function(p) p.Name))
    End Sub

    <Fact>
    Public Sub J27_MessageBoxTitleComesFromPrefixAndText()
        Dim box As New JF_Msgbox("App")
        Dim answer As MsgBoxResult
        ' The title is the prefix, a space, then the text with each line break replaced by "..
        ' ->". The "|" in seen ends the title.
        Dim seen = AnswerNextMessageBox(Function() box.show("line1" & vbNewLine & "line2"), answer)
        Assert.StartsWith("App line1.. ->line2|", seen)
        Assert.Equal(MsgBoxResult.Ok, answer)

        Dim longText = New String("x"c, 70)
        AnswerNextMessageBox(Function() box.show(longText, MsgBoxStyle.OkOnly, "Given"), answer)
        ' After clearing, the title is rebuilt from the prefix and the first 60 of the last text's
        ' 70 characters. The explicit "Given" title is not kept.
        box.MsgBoxTitel = ""
        Assert.Equal("App " & New String("x"c, 60), box.MsgBoxTitel)
    End Sub

End Class
