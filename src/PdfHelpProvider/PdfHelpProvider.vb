' Extender component that adds a PDF document name and a search string to every WinForms control,
' and opens the matching PDF when help is requested at run time. The per-control values are kept
' in a dictionary, which the designer fills through the Get/Set accessor pairs. At EndInit,
' outside design mode, each control in that dictionary gets a HelpRequested handler. On a request,
' the values are resolved up the parent chain down to the provider's own defaults. The file is
' then looked up as given or under the documentation root, and either handed to the presenter or
' reported missing. The designer and action list expose the provider's defaults as smart-tag items
' and write them through property descriptors.
Imports System.ComponentModel.Design
Imports System.ComponentModel
Imports System.Reflection
Imports System.Drawing
Imports System.Windows.Forms

Namespace VALSALOR.PdfHelpProvider

#Region "PdfHelpProvider"
''' <summary>
''' The ProvideProperty attributes make the designer show PdfDocument and SearchString on each
''' control, and it reads and writes them through the matching Get/Set methods with that control as
''' argument.
''' </summary>
<System.ComponentModel.Designer(GetType(VALSALOR.PdfHelpProvider.PdfHelpProviderDesigner)), _
	ProvideProperty("PdfDocument", GetType(System.Windows.Forms.Control)), _
	ProvideProperty("SearchString", GetType(System.Windows.Forms.Control))> _
Public Class PdfHelpProvider
	Inherits System.ComponentModel.Component
	Implements IExtenderProvider, System.ComponentModel.ISupportInitialize

	''' <summary>
	''' Keyed by control. An entry exists for any control whose accessor was called, even only the
	''' getter, and these keys decide which controls EndInit wires for help.
	''' </summary>
	Private ReadOnly propertiesStore As New System.Collections.Generic.Dictionary(Of System.Windows.Forms.Control, Properties)
	''' <summary>
	''' Receives the resolved file and search text. The constructor sets the Adobe Reader presenter,
	''' and Initialize can replace it.
	''' </summary>
	Private _pdfHelpPresenter As IPdfHelpPresenter


	Private Class Properties
		Public PdfDocument As String
		Public SearchString As String
	End Class

#Region " components own public methods (initialization required when designMode = false) "
	Public Sub New()
		MyBase.New()
		_pdfHelpPresenter = New AdobeReaderPdfHelpPresenter
	End Sub
	''' <summary>
	''' Run-time setup. It has to happen before help is requested, because ShowHelpForControl reads
	''' DocumentationRootPath and the presenter at that moment.
	''' </summary>
	Public Sub Initialize(documentationRootPath As String)
		Me.DocumentationRootPath = documentationRootPath
	End Sub
	Public Sub Initialize(documentationRootPath As String, pdfHelpPresenter As IPdfHelpPresenter)
		Initialize(documentationRootPath)
		Initialize(pdfHelpPresenter)
	End Sub
	''' <summary>
	''' Passing Nothing means an existing PDF is neither shown nor reported; only a missing file
	''' still produces the message.
	''' </summary>
	Public Sub Initialize(pdfHelpPresenter As IPdfHelpPresenter)
		_pdfHelpPresenter = pdfHelpPresenter
	End Sub
#End Region

	Public Function CanExtend(extendee As Object) As Boolean _
		Implements System.ComponentModel.IExtenderProvider.CanExtend

		' Every Control qualifies, so the two properties appear on all controls, the form
		' included.
		Return (TypeOf (extendee) Is System.Windows.Forms.Control)
	End Function
	''' <summary>
	''' The first access creates and stores an empty entry, so even a read registers the control for
	''' EndInit.
	''' </summary>
	Private Function GetPropertiesOf(control As System.Windows.Forms.Control) As Properties
		Dim props As Properties = Nothing
		If Not propertiesStore.TryGetValue(control, props) Then
			props = New Properties()
			propertiesStore.Add(control, props)
		End If
		Return props
	End Function
	<Category("PdfHelp")> _
	<Description("When set, the forms help button is shows and registered for displaying context sensitive help.")> _
	Public Property UseFormHelpButton() As Boolean
		Get
			' False while no form is known, since ContainerControl is only filled by Site or by
			' code.
			Return ((Not ContainerControl Is Nothing) AndAlso ContainerControl.HelpButton)
		End Get
		Set(value As Boolean)
			' Without a form, the value is dropped and not remembered.
			If Not (ContainerControl Is Nothing) Then
				ContainerControl.HelpButton = value
			End If
		End Set
	End Property
	<Category("PdfHelp")> _
	<Description("Defines the folder where all PDF documents will be found within. Can be a relative path to the processes executable. If empty the path of the processes executable will be used.")> _
	Public Property DocumentationRootPath() As String
	<Category("PdfHelp")> _
	<Description("Defines the main PDF document name for all controls on this form. Should be relative to the DocumentationRootPath.")> _
	Public Property PdfDocument() As String
	<Category("PdfHelp")> _
	<Description("Defines the string which will be searched within the PDF document if the control does not specify an individual SearchString.")> _
	Public Property SearchString() As String
	<Category("PdfHelp")> _
	<Description("Specifies the full path and name of a file which will be opened from the designer when the documentation source is requested.")> _
	Public Property DocumentationSourceDocument() As String

	<Category("PdfHelp")> _
	<Description("Set this property to an alternative PDF document name to override the forms main PDF document. Can be a relative path.")> _
	Public Function GetPdfDocument(control As System.Windows.Forms.Control) As String
		Return GetPropertiesOf(control).PdfDocument
	End Function
	Public Sub SetPdfDocument(control As System.Windows.Forms.Control, pdfDocument As String)
		GetPropertiesOf(control).PdfDocument = pdfDocument
	End Sub
	<Category("PdfHelp")> _
	<Description("Defines the string which will be searched within the PDF document.")> _
	Public Function GetSearchString(control As System.Windows.Forms.Control) As String
		Return GetPropertiesOf(control).SearchString
	End Function
	Public Sub SetSearchString(control As System.Windows.Forms.Control, searchString As String)
		GetPropertiesOf(control).SearchString = searchString
	End Sub
	Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
	End Sub
	Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
		' Handlers are attached only at run time and only to controls already in the store. A
		' control first touched after EndInit gets no handler.
		If Not Me.DesignMode Then
			For Each control As System.Windows.Forms.Control In propertiesStore.Keys
				AddHandler control.HelpRequested, AddressOf Me.ControlHelpRequestedHandler
			Next
		End If
	End Sub

	Private Sub ControlHelpRequestedHandler(sender As Object, hlpevent As System.Windows.Forms.HelpEventArgs)
		' The handler is attached only in EndInit to stored controls, so the sender is always a
		' Control here.
		Dim control As Control = DirectCast(sender, Control)
		ShowHelpForControl(control)
		' Handled, so the request does not bubble to a registered parent and show help again.
		hlpevent.Handled = True
	End Sub
	Private Function GetYoungestChildAtDesktopPoint(topControl As Control, desktopPoint As Point) As Control

		Dim youngestChild As Control = topControl.GetChildAtPoint(topControl.PointToClient(desktopPoint))
		If youngestChild IsNot Nothing AndAlso youngestChild.HasChildren Then
			Return GetYoungestChildAtDesktopPoint(youngestChild, desktopPoint)
		End If
		Return youngestChild
	End Function

	''' <summary>
	''' The form whose HelpButton UseFormHelpButton reads and writes. The designer fills it through
	''' Site; at run time it can be set in code.
	''' </summary>
	Public Property ContainerControl() As System.Windows.Forms.Form

	Public Overrides Property Site() As System.ComponentModel.ISite
		Get
			Return MyBase.Site
		End Get
		Set(value As System.ComponentModel.ISite)
			MyBase.Site = value

			If value Is Nothing Then
				Return
			End If

			' In the designer, the host's root component is the form being designed, so the
			' provider binds itself to that form. Other root types leave ContainerControl
			' untouched.
			Dim host As IDesignerHost = DirectCast(value.GetService(GetType(IDesignerHost)), IDesignerHost)
			If host IsNot Nothing Then
				Dim comp As IComponent = host.RootComponent
				If TypeOf (comp) Is System.Windows.Forms.Form Then
					Me.ContainerControl = DirectCast(comp, System.Windows.Forms.Form)
				End If
			End If
		End Set
	End Property


	''' <summary>
	''' Walks up the parent chain. An empty or Nothing value is taken from the nearest ancestor that
	''' has one, ending at the provider's own PdfDocument and SearchString. Example: form
	''' PdfDocument "Manual", a GroupBox with "Setup", and a TextBox inside it with nothing set: the
	''' TextBox resolves to "Setup". A stored entry is copied, so the inherited values never
	''' replace the control's own.
	''' </summary>
	Private Function GetRecursivePropertiesOf(control As Control) As Properties
		Dim props As Properties = Nothing
		If Not propertiesStore.TryGetValue(control, props) Then
			props = New Properties
		Else
			props = New Properties With {.PdfDocument = props.PdfDocument, .SearchString = props.SearchString}
		End If
		Dim parentProps As Properties
		' At the top of the chain, usually the form, the provider's own PdfDocument and
		' SearchString are the last fallback.
		If control.Parent IsNot Nothing Then
			parentProps = GetRecursivePropertiesOf(control.Parent)
		Else
			parentProps = New Properties()
			parentProps.PdfDocument = PdfDocument
			parentProps.SearchString = Me.SearchString
		End If
		' Nothing and "" are treated alike, so clearing a control's value restores inheritance
		' instead of blocking it.
		If (props.PdfDocument Is Nothing) OrElse (props.PdfDocument = String.Empty) Then
			props.PdfDocument = parentProps.PdfDocument
		End If
		If (props.SearchString Is Nothing) OrElse (props.SearchString = String.Empty) Then
			props.SearchString = parentProps.SearchString
		End If
		Return props
	End Function
	Private Sub PreviewKeyDownHandler(sender As Object, e As PreviewKeyDownEventArgs)
		If e.KeyCode = Keys.F1 Then
			Dim control As Control = DirectCast(sender, Control)
			ShowHelpForControl(control)
		End If
	End Sub
	Private Sub ShowHelpForControl(control As Control)
		Dim props As Properties = GetRecursivePropertiesOf(control)
		Dim pdfFileName As String = props.PdfDocument
		Dim searchText As String = props.SearchString
		' With no document set anywhere, the name is empty and the missing ".pdf" is reported.
		If pdfFileName Is Nothing Then pdfFileName = String.Empty
		' The check is case-insensitive: "Manual" becomes "Manual.pdf", while "Guide.PDF" is left
		' as it is.
		If Not pdfFileName.ToLower.EndsWith(".pdf") Then pdfFileName &= ".pdf"

		Dim documentationRoot As String = DocumentationRootPath
		If (documentationRoot Is Nothing OrElse documentationRoot = String.Empty) Then
			' An empty root falls back to the folder of the entry executable.
			documentationRoot = IO.Path.GetDirectoryName(Assembly.GetEntryAssembly.Location)
		End If

		Dim pdfFullPath As String = pdfFileName
		' A name that already resolves as a path is used as is. Otherwise it is joined to the
		' root. Example: root "C:\Docs" and name "Setup" give "Setup.pdf", which is not found
		' relative to the current directory, so the result is "C:\Docs\Setup.pdf".
		If Not IO.File.Exists(pdfFullPath) Then
			pdfFullPath = IO.Path.Combine(documentationRoot, pdfFileName)
		End If

		' The file's existence is checked again here. A missing file always produces the message,
		' while an existing file with no presenter produces nothing.
		If (_pdfHelpPresenter IsNot Nothing) AndAlso IO.File.Exists(pdfFullPath) Then
			_pdfHelpPresenter.ShowPdf(New System.IO.FileInfo(pdfFullPath), searchText)
		ElseIf Not IO.File.Exists(pdfFullPath) Then
			MsgBox("Hilfedatei [" & pdfFullPath & "] nicht gefunden.")
		End If
	End Sub

	Protected Overrides Sub Dispose(disposing As Boolean)
		' Mirrors EndInit: the same controls lose the handler, so they stop calling into a
		' disposed provider.
		If Not Me.DesignMode Then
			For Each control As System.Windows.Forms.Control In propertiesStore.Keys
				RemoveHandler control.HelpRequested, AddressOf Me.ControlHelpRequestedHandler
			Next
		End If
		MyBase.Dispose(disposing)
	End Sub
End Class
#End Region

#Region "PdfHelpProviderDesigner, nested Classes"
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public Class PdfHelpProviderDesigner
	Inherits System.ComponentModel.Design.ComponentDesigner

	Public Sub New()
		MyBase.New()
	End Sub

	Private _actionLists As DesignerActionListCollection
	''' <summary>
	''' Adds the PdfHelpProviderActionList to the design action lists.
	''' </summary>
	Public Overrides ReadOnly Property ActionLists() As DesignerActionListCollection
		Get
			' Built once on first request and cached, so every call returns the same collection
			' and action list.
			If (_actionLists Is Nothing) Then
				_actionLists = New DesignerActionListCollection()
				_actionLists.Add(New PdfHelpProviderActionList(Me.Component))
			End If

			Return _actionLists
		End Get
	End Property
End Class

Public Class PdfHelpProviderActionList
	Inherits DesignerActionList
	Private _pdfHelpProvider As PdfHelpProvider
	Private _designerActionUiService As DesignerActionUIService = Nothing
	Public Sub New(ByVal component As IComponent)
		MyBase.New(component)

		' Save a strongly typed reference to the component directly because the
		' base class already stores it as a less specific type.
		_pdfHelpProvider = CType(component, PdfHelpProvider)

		' Save a reference to the DesignerActionUIService.
		_designerActionUiService = CType(GetService(GetType(DesignerActionUIService)), DesignerActionUIService)
	End Sub

	''' <summary>
	''' Gets the PropertyDescriptor of the PdfHelpProvider object by name.
	''' </summary>
	''' <param name="propertyName">The name of the property to get.</param>
	''' <returns>The PropertyDescriptor of PdfHelpProvider object.</returns>
	Private Function GetPropertyByName(ByVal propertyName As String) As PropertyDescriptor
		' Throws for a name the provider does not expose, so the strings passed by the setters
		' below must match its property names exactly.
		Dim descriptor As PropertyDescriptor = TypeDescriptor.GetProperties(_pdfHelpProvider)(propertyName)
		If (descriptor Is Nothing) Then
			Throw New ArgumentException("Matching PdfHelpProvider property [" & propertyName & "] not found.", "propertyName")
		End If

		Return descriptor
	End Function

	' The following properties are backed by the PdfHelpProvider object.

	Public Property DocumentationRootPath() As String
		Get
			Return _pdfHelpProvider.DocumentationRootPath
		End Get
		Set(value As String)
			' Writing through the PropertyDescriptor, not the field, raises the designer's
			' component-change notifications, so the value is serialized and undoable. Refresh
			' then redraws the smart-tag panel.
			GetPropertyByName("DocumentationRootPath").SetValue(_pdfHelpProvider, value)
			_designerActionUiService.Refresh(Me.Component)
		End Set
	End Property
	Public Property PdfDocument() As String
		Get
			Return _pdfHelpProvider.PdfDocument
		End Get
		Set(value As String)
			GetPropertyByName("PdfDocument").SetValue(_pdfHelpProvider, value)
			_designerActionUiService.Refresh(Me.Component)
		End Set
	End Property
	Public Property SearchString() As String
		Get
			Return _pdfHelpProvider.SearchString
		End Get
		Set(value As String)
			GetPropertyByName("SearchString").SetValue(_pdfHelpProvider, value)
			_designerActionUiService.Refresh(Me.Component)
		End Set
	End Property
	Public Property DocumentationSourceDocument() As String
		Get
			Return _pdfHelpProvider.DocumentationSourceDocument
		End Get
		Set(value As String)
			GetPropertyByName("DocumentationSourceDocument").SetValue(_pdfHelpProvider, value)
			_designerActionUiService.Refresh(Me.Component)
		End Set
	End Property

	Public Sub OpenDocumentationSourceDocument()
		' Process.Start hands the path to the shell, which opens it with its associated
		' application. An empty or missing path makes it throw.
		Process.Start(DocumentationSourceDocument)
	End Sub
	' This method returns the DesignerActionItemCollection.
	Public Overrides Function GetSortedActionItems() As DesignerActionItemCollection

		' Property item names must match this list's own properties, which are bound by name. Each
		' item carries the "PdfHelp" category, so all of them group under the header item.
		Dim items As New DesignerActionItemCollection()
		items.Add(New DesignerActionHeaderItem("PDF HelpProvider Settings",
															  "PdfHelp"))
		items.Add(New DesignerActionPropertyItem("DocumentationRootPath",
																"DocumentationRootPath",
																"PdfHelp",
																"Defines the folder where all PDF documents will be found within. Can be a relative path to the processes executable. If empty the path of the processes executable will be used."))
		items.Add(New DesignerActionPropertyItem("PdfDocument",
																"PdfDocument",
																"PdfHelp",
																"Defines the main PDF document name for all controls on this form. Should be relative to the DocumentationRootPath."))
		items.Add(New DesignerActionPropertyItem("SearchString",
																 "SearchString",
																 "PdfHelp",
																 "Defines the string which will be searched within the PDF document if the control does not specify an individual SearchString."))
		items.Add(New DesignerActionPropertyItem("DocumentationSourceDocument",
																 "DocumentationSourceDocument",
																 "PdfHelp",
																 "Specifies the full path and name of a file which will be opened from the designer when the documentation source is requested."))
		' The method is invoked by name. The final False keeps it in the smart-tag panel only, not
		' among the designer verbs.
		items.Add(New DesignerActionMethodItem(Me,
															"OpenDocumentationSourceDocument",
															"Open the documentations SourceDocument",
															"PdfHelp",
															False))

		Return items
	End Function
End Class
#End Region
End Namespace
