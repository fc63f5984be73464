Namespace Pelvera.EVRENO
''' <summary>
''' The choices of the uninstall wizard. CleanupOptionsView fills it, CleanupProcessView does the
''' cleanup it asks for, and the wizard ends with UninstallProduct as its answer to the installer.
''' </summary>
Public Class CleanupSettings

   Private m_CleanupScheduleTasks As Boolean
   Private m_CleanupStoredProfiles As Boolean
   Private m_CleanupWorkerFiles As Boolean
   Private m_UninstallProduct As Boolean

   Public Property CleanupScheduleTasks() As Boolean
      Get
         Return m_CleanupScheduleTasks
      End Get
      Set(ByVal value As Boolean)
         m_CleanupScheduleTasks = value
      End Set
   End Property

   Public Property CleanupStoredProfiles() As Boolean
      Get
         Return m_CleanupStoredProfiles
      End Get
      Set(ByVal value As Boolean)
         m_CleanupStoredProfiles = value
      End Set
   End Property

   Public Property CleanupWorkerFiles() As Boolean
      Get
         Return m_CleanupWorkerFiles
      End Get
      Set(ByVal value As Boolean)
         m_CleanupWorkerFiles = value
      End Set
   End Property

   Public Property UninstallProduct() As Boolean
      Get
         Return m_UninstallProduct
      End Get
      Set(ByVal value As Boolean)
         m_UninstallProduct = value
      End Set
   End Property

End Class
End Namespace
