' Defines the three help-icon sizes and the contract for showing a PDF file with a search string.
Imports System.IO

Namespace VALSALOR.PdfHelpProvider

    Public Enum HelpIconSize As Integer
        Small = 0
        Medium = 1
        Large = 2
    End Enum

    Public Interface IPdfHelpPresenter
        Sub ShowPdf(pdfFile As FileInfo, searchString As String)
    End Interface

End Namespace
