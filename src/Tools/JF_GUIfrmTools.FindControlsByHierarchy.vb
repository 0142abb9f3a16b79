Option Compare Text

Namespace VALSALOR.Tools
Partial Public Class JF_GUIfrmTools

#Region "Methods"

    ' Finds all children of a parent control using an iterator/enumerator method. This is not recursive, and is efficient.
    Public Shared Iterator Function FindControlsByHierarchy(parent As Control, Optional returnParent As Boolean = False) As IEnumerable(Of Control)
        ' An explicit stack instead of recursion keeps deep hierarchies off the call stack.
        ' Traversal is depth-first, with the last child in Controls visited first.
        Dim cntls As New Stack(Of Control)
        cntls.Push(parent)

        While cntls.Count > 0
            Dim currentControl = cntls.Pop
            ' Only return the parent if we've explicitly specified ReturnParent as True (default false), or if the control encountered is not the parent.
            If (returnParent OrElse Not currentControl Is parent) Then Yield currentControl

            For Each child In currentControl.Controls
                ' Controls yields Object, so anything that is not a Control is skipped.
                Dim ctrl = TryCast(child, Control)
                If Not ctrl Is Nothing Then cntls.Push(ctrl)
            Next
        End While
    End Function

#End Region 'Methods

End Class
End Namespace
