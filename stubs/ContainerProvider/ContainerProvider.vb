' Stand-in for the ralfw.Unity ContainerProvider, which no package registry serves: one Unity
' container shared by the whole process. The Unity package does the real work.
Namespace ralfw.Unity
    Public NotInheritable Class ContainerProvider
        Private Shared ReadOnly container As Global.Unity.IUnityContainer = New Global.Unity.UnityContainer()

        Public Shared Function [Get]() As Global.Unity.IUnityContainer
            Return container
        End Function
    End Class
End Namespace
