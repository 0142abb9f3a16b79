' Obsolete with error True, so any reference to this empty class fails to compile.
Namespace VALSALOR.Tools
<Obsolete("^Stillgelegt 27.01.2014 evtl. ueberarbeiten und durch xceed methoden ersetzen", True)> _
Public Class JF_Compression

End Class
End Namespace
