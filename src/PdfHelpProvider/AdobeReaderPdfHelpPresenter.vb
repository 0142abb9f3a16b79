Option Strict On
Option Explicit On

Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.Interaction

Namespace VALSALOR.PdfHelpProvider

    ''' <summary>
    ''' Abstraction layer for launching Pdf help pages in an external PDF viewer
    ''' </summary>
    ''' <remarks>
    ''' <para>Dependencies: Adobe Reader as Pdf viewer; Shell as mean to launch it with Pdf and search string as parameter</para>
    ''' <para>Implemented as a service because may easily separate these dependencies by drop-in replacement of another service
    ''' offering IPdfHelpPresenter service.</para>
    ''' </remarks>
    Public Class AdobeReaderPdfHelpPresenter
        Implements IPdfHelpPresenter

        Public Sub New()
            ' nop
        End Sub

        Public Sub ShowPdf(ByVal pdfFile As System.IO.FileInfo, ByVal searchString As String) Implements IPdfHelpPresenter.ShowPdf
            ' Failures are silent: a missing PDF or reader returns without showing anything.
            If pdfFile.Exists = False Then Exit Sub

            Dim acroRd32 As FileInfo = GetAcroRd32Exe()

            If acroRd32 Is Nothing OrElse acroRd32.Exists = False Then Exit Sub

            ' Double quotes are stripped so the term cannot close the quoted /A argument early; a
            ' Nothing term formats as empty text.
            Dim safeSearch As String = If(searchString Is Nothing, Nothing, searchString.Replace("""", ""))

            ' With term foo this gives "<reader path>" /A"search=foo" "<pdf path>".
            Dim cmd As String = String.Format("""{0}"" /A""search={1}"" ""{2}""", acroRd32.FullName, safeSearch, pdfFile)

            Shell(cmd, AppWinStyle.MinimizedFocus)
        End Sub

        Private Function GetAcroRd32Exe() As FileInfo
            ' A missing key yields Nothing and a missing default value yields ""; both return
            ' Nothing below.
            Dim registryValue As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe", "", "")
            If registryValue Is Nothing Then Return Nothing
            Dim InstallationPath As String = registryValue.ToString()
            If InstallationPath.Length = 0 Then Return Nothing
            Return New FileInfo(InstallationPath)
        End Function
    End Class


End Namespace
