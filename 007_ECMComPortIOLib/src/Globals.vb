''' <summary>
''' Holds the "Initialization" configuration section, read once at construction as a Hashtable. The
''' default indexer returns an entry as text. Each assignment stores the value and then writes the
''' whole table back through the configuration manager.
''' </summary>
Public Class Globals
    Protected InitializationConfig As Hashtable

    Public Sub New()
        InitializationConfig = CType(Motors.ApplicationBlocks.ConfigurationManagement.ConfigurationManager.Read("Initialization"), Hashtable)
    End Sub     ' Sub New()

    Default Public Property Config(ByVal strParameter As String) As String
        Get
            Return InitializationConfig(strParameter).ToString()
        End Get
        Set(ByVal value As String)
            InitializationConfig(strParameter) = value
            Motors.ApplicationBlocks.ConfigurationManagement.ConfigurationManager.Write(InitializationConfig)
        End Set
    End Property     ' Default Public Property Config(ByVal strParameter As String) As String

End Class     ' Public Class Globals
