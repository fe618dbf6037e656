' Configures log4net from an XML file embedded in the given assembly under the name namespace +
' "." + file name, then closes the stream if one was found.
Imports System.Reflection.Assembly


Namespace IO

   Public Class LoggingHelper

   Friend Sub New()
   End Sub

   Public Shared Sub LoadEmbeddedConfig(assemblyNamespace As System.String, configFileName As System.String, asm As System.Reflection.Assembly)

      'loading configFile
      Dim configStream As System.IO.Stream = asm.GetManifestResourceStream(Convert.ToString(assemblyNamespace + Convert.ToString(".")) + configFileName)
      log4net.Config.XmlConfigurator.Configure(configStream)
      If configStream IsNot Nothing Then configStream.Close()

   End Sub


End Class
End Namespace
