Namespace VALSALOR.Tools
    ''' <summary>
    ''' Chooses between loading and saving the user default.
    ''' </summary>
    Public Enum LoadOrSave_Action
        UserDefaultLoad
        UserDefaultSave
    End Enum
End Namespace
